/* Stand-in for the VISA C library (visa32): the vi* functions that Plugin's VisaNS module
 * declares (Lib "visa32.dll"), doing real reads and writes over TCP.
 * Mono finds it as libvisa32.so beside Plugin.dll (built by visa32.csproj into bin/WM9500/).
 *
 * Resources: "TCPIP[n]::host::port::SOCKET" connects to host:port. Any other name (GPIB0::17::INSTR,
 * ASRL3::INSTR, TCPIP0::host::INSTR, USB...) is looked up in the setting VISA32_MAP, an environment
 * variable "NAME=host:port;NAME2=host:port;*=host:port" ("*" = all other names; names compare
 * without case and without a trailing "::INSTR").
 * Reads end, as a message END would, at a line feed with nothing more following it; an IEEE 488.2
 * definite-length block ("#<n><len>...") is read whole before that.
 */
#define _GNU_SOURCE
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <poll.h>
#include <netdb.h>
#include <sys/socket.h>
#include <netinet/in.h>
#include <netinet/tcp.h>

#define VI_SUCCESS 0
#define VI_SUCCESS_MAX_CNT 0x3FFF0006
#define VI_ERROR_INV_OBJECT ((int)0xBFFF000E)
#define VI_ERROR_RSRC_NFOUND ((int)0xBFFF0011)
#define VI_ERROR_INV_RSRC_NAME ((int)0xBFFF0012)
#define VI_ERROR_TMO ((int)0xBFFF0015)
#define VI_ERROR_IO ((int)0xBFFF003E)
#define VI_ERROR_INV_FMT ((int)0xBFFF003F)
#define VI_ERROR_CONN_LOST ((int)0xBFFF00A6)
#define VI_ATTR_TMO_VALUE 0x3FFF001A
#define RM 1
#define MAXS 64

typedef struct {
  int fd, tmo;        /* socket (0 = free slot), timeout in ms */
  int start;          /* 1 at the start of a message */
  long skip;          /* bytes still inside a binary block (no END there) */
  int back, backend;  /* a byte put back by viScanf (-1 none) and whether it ended the message */
  int pos, len;       /* unread bytes are buf[pos .. pos+len) */
  unsigned char buf[65536];
} Sess;
static Sess ss[MAXS];

static Sess *get(int vi) { return (vi > RM && vi < MAXS && ss[vi].fd > 0) ? &ss[vi] : NULL; }

/* Waits up to ms for bytes and appends them to the buffer: 1 read, 0 none in time, -1 closed. */
static int fill(Sess *s, int ms) {
  struct pollfd p = { s->fd, POLLIN, 0 };
  if (poll(&p, 1, ms) <= 0) return 0;
  if (s->pos + s->len == (int)sizeof s->buf) { memmove(s->buf, s->buf + s->pos, s->len); s->pos = 0; }
  ssize_t n = recv(s->fd, s->buf + s->pos + s->len, sizeof s->buf - s->pos - s->len, 0);
  if (n <= 0) return -1;
  s->len += (int)n;
  return 1;
}

/* Next byte of the message, or -1 (timeout) / -2 (connection lost). *end is set when the byte
 * closes the message. */
static int next(Sess *s, int *end) {
  int r;
  if (s->back >= 0) { r = s->back; s->back = -1; *end = s->backend; return r; }
  while (s->len == 0) if ((r = fill(s, s->tmo)) <= 0) return r == 0 ? -1 : -2;
  if (s->start && s->buf[s->pos] == '#') {               /* definite-length block header */
    while (s->len < 2 && fill(s, s->tmo) > 0) ;
    int d = s->len >= 2 ? s->buf[s->pos + 1] - '0' : 0;
    while (d > 0 && d <= 9 && s->len < 2 + d && fill(s, s->tmo) > 0) ;
    if (d > 0 && d <= 9 && s->len >= 2 + d) {
      long n = 0;
      for (int i = 0; i < d; i++) n = n * 10 + (s->buf[s->pos + 2 + i] - '0');
      s->skip = 2 + d + n;
    }
  }
  s->start = 0;
  int c = s->buf[s->pos++];
  s->len--;
  *end = 0;
  if (s->skip > 0) s->skip--;
  else if (c == '\n' && s->len == 0 && fill(s, 2) == 0) *end = s->start = 1;
  return c;
}

static void unget(Sess *s, int c, int end) { s->back = c; s->backend = end; }

static void discard(Sess *s) {
  s->pos = s->len = 0;
  s->back = -1;
  s->start = 1;
  s->skip = 0;
}

/* "NAME=host:port;..." lookup for names that are not SOCKET resources. */
static int mapped(const char *name, char *host, int *port) {
  const char *m = getenv("VISA32_MAP");
  char want[256], item[256];
  snprintf(want, sizeof want, "%s", name);
  size_t wl = strlen(want);
  if (wl > 7 && strcasecmp(want + wl - 7, "::INSTR") == 0) want[wl - 7] = 0;
  for (int pass = 0; m && pass < 2; pass++) {
    const char *p = m;
    while (*p) {
      size_t n = strcspn(p, ";");
      snprintf(item, sizeof item, "%.*s", (int)(n < 255 ? n : 255), p);
      p += n + (p[n] == ';');
      char *eq = strchr(item, '='), *colon;
      if (!eq || !(colon = strrchr(eq, ':'))) continue;
      *eq = *colon = 0;
      size_t kl = strlen(item);
      if (kl > 7 && strcasecmp(item + kl - 7, "::INSTR") == 0) item[kl - 7] = 0;
      if (pass == 0 ? strcasecmp(item, want) == 0 : strcmp(item, "*") == 0) {
        snprintf(host, 128, "%s", eq + 1);
        *port = atoi(colon + 1);
        return 1;
      }
    }
  }
  return 0;
}

int viOpenDefaultRM(int *rm) { *rm = RM; return VI_SUCCESS; }

int viOpen(int rm, const char *desc, int mode, int tmo, int *vi) {
  char host[128] = "", parts[4][128] = { "", "", "", "" };
  int port = 0, np = 0;
  const char *p = desc;
  (void)rm; (void)mode; (void)tmo;
  *vi = 0;
  while (np < 4) {                                       /* split on "::" */
    const char *q = strstr(p, "::");
    size_t n = q ? (size_t)(q - p) : strlen(p);
    snprintf(parts[np++], 128, "%.*s", (int)(n < 127 ? n : 127), p);
    if (!q) break;
    p = q + 2;
  }
  if (np == 4 && strncasecmp(parts[0], "TCPIP", 5) == 0 && strcasecmp(parts[3], "SOCKET") == 0) {
    snprintf(host, sizeof host, "%s", parts[1]);
    port = atoi(parts[2]);
  } else if (!mapped(desc, host, &port)) {
    return VI_ERROR_INV_RSRC_NAME;
  }
  int i = RM + 1;
  while (i < MAXS && ss[i].fd > 0) i++;
  if (i == MAXS) return VI_ERROR_RSRC_NFOUND;
  char ps[16];
  snprintf(ps, sizeof ps, "%d", port);
  struct addrinfo hints = { 0 }, *ai;
  hints.ai_socktype = SOCK_STREAM;
  if (port <= 0 || getaddrinfo(host, ps, &hints, &ai) != 0) return VI_ERROR_RSRC_NFOUND;
  int fd = socket(ai->ai_family, SOCK_STREAM, 0);
  if (fd < 0 || connect(fd, ai->ai_addr, ai->ai_addrlen) != 0) {
    if (fd >= 0) close(fd);
    freeaddrinfo(ai);
    return VI_ERROR_RSRC_NFOUND;
  }
  freeaddrinfo(ai);
  int one = 1;
  setsockopt(fd, IPPROTO_TCP, TCP_NODELAY, &one, sizeof one);
  memset(&ss[i], 0, sizeof ss[i]);
  ss[i].fd = fd;
  ss[i].tmo = 2000;
  discard(&ss[i]);
  *vi = i;
  return VI_SUCCESS;
}

int viClose(int vi) {
  Sess *s = get(vi);
  if (vi == RM) return VI_SUCCESS;
  if (!s) return VI_ERROR_INV_OBJECT;
  close(s->fd);
  s->fd = 0;
  return VI_SUCCESS;
}

int viWrite(int vi, const void *buf, int cnt, int *ret) {
  Sess *s = get(vi);
  int n = 0;
  if (ret) *ret = 0;
  if (!s) return VI_ERROR_INV_OBJECT;
  discard(s);                                            /* a new command: old replies are gone */
  while (n < cnt) {
    ssize_t w = send(s->fd, (const char *)buf + n, cnt - n, MSG_NOSIGNAL);
    if (w <= 0) return VI_ERROR_CONN_LOST;
    n += (int)w;
  }
  if (ret) *ret = n;
  return VI_SUCCESS;
}

int viRead(int vi, unsigned char *buf, int cnt, int *ret) {
  Sess *s = get(vi);
  int n = 0, end = 0;
  if (ret) *ret = 0;
  if (!s) return VI_ERROR_INV_OBJECT;
  while (n < cnt && !end) {
    int c = next(s, &end);
    if (c < 0) { if (ret) *ret = n; return c == -1 ? VI_ERROR_TMO : VI_ERROR_CONN_LOST; }
    buf[n++] = (unsigned char)c;
  }
  if (ret) *ret = n;
  return end ? VI_SUCCESS : VI_SUCCESS_MAX_CNT;
}

/* Formatted read: %lf, %d, %[set] (with optional width, 100 if none: the declarations pass a
 * StringBuilder), %*t (the rest of the message) and %t. One target argument at most is read. */
int viScanf(int vi, const char *fmt, ...) {
  Sess *s = get(vi);
  va_list ap;
  int end = 0, c;
  if (!s) return VI_ERROR_INV_OBJECT;
  va_start(ap, fmt);
  for (const char *f = fmt; *f; f++) {
    if (*f != '%') continue;
    f++;
    int skip = (*f == '*');
    if (skip) f++;
    int width = 0;
    while (*f >= '0' && *f <= '9') width = width * 10 + (*f++ - '0');
    if (*f == 't' || *f == '[') {
      char set[64] = "";
      int neg = 0;
      if (*f == '[') {
        const char *e = strchr(f, ']');
        if (!e) { va_end(ap); return VI_ERROR_INV_FMT; }
        neg = (f[1] == '^');
        snprintf(set, sizeof set, "%.*s", (int)(e - f - 1 - neg), f + 1 + neg);
        for (char *q = set; *q; q++)                     /* the text escapes \n, \r */
          if (q[0] == '\\' && (q[1] == 'n' || q[1] == 'r')) { q[0] = q[1] == 'n' ? '\n' : '\r'; memmove(q + 1, q + 2, strlen(q + 2) + 1); }
        f = e;
      }
      char *out = skip ? NULL : va_arg(ap, char *);
      int n = 0, max = width ? width : 100;
      for (;;) {
        c = next(s, &end);
        if (c < 0) { if (out) out[n] = 0; va_end(ap); return c == -1 ? VI_ERROR_TMO : VI_ERROR_CONN_LOST; }
        if (*f == ']' && ((c != 0 && strchr(set, c) != NULL) == neg)) { unget(s, c, end); break; }
        if (out && n < max && !(end && c == '\n')) out[n++] = (char)c;
        if (end) break;
      }
      if (out) out[n] = 0;
    } else if (*f == 'l' || *f == 'd' || *f == 'f' || *f == 'e' || *f == 'g') {
      int isd = (*f == 'd');
      if (*f == 'l') f++;
      char num[64];
      int n = 0;
      do { c = next(s, &end); } while (c == ' ' || c == '\t');
      while (c > 0 && !end && n < 63 && strchr("+-0123456789.eE", c)) { num[n++] = (char)c; c = next(s, &end); }
      if (c > 0 && n < 63 && strchr("+-0123456789.eE", c)) num[n++] = (char)c;
      else if (c >= 0) unget(s, c, end);
      num[n] = 0;
      if (c == -1 && n == 0) { va_end(ap); return VI_ERROR_TMO; }
      if (!skip) {
        if (isd) *va_arg(ap, int *) = (int)strtol(num, NULL, 10);
        else *va_arg(ap, double *) = strtod(num, NULL);
      }
    }
  }
  va_end(ap);
  return VI_SUCCESS;
}

/* Over a socket the status byte is asked with *STB?, as VISA does for 488.2 socket resources. */
int viReadSTB(int vi, short *status) {
  unsigned char line[64];
  int n = 0;
  int rc = viWrite(vi, "*STB?\n", 6, NULL);
  if (rc == VI_SUCCESS) rc = viRead(vi, line, sizeof line - 1, &n);
  if (rc < 0) return rc;
  line[n] = 0;
  *status = (short)atoi((char *)line);
  return VI_SUCCESS;
}

int viGpibControlREN(int vi, short mode) { (void)mode; return get(vi) ? VI_SUCCESS : VI_ERROR_INV_OBJECT; }

int viClear(int vi) {
  Sess *s = get(vi);
  if (!s) return VI_ERROR_INV_OBJECT;
  while (fill(s, 0) > 0) discard(s);
  discard(s);
  return VI_SUCCESS;
}

int viFlush(int vi, short mask) {
  Sess *s = get(vi);
  if (!s) return VI_ERROR_INV_OBJECT;
  if (mask & (1 | 4)) discard(s);                        /* VI_READ_BUF, VI_READ_BUF_DISCARD */
  return VI_SUCCESS;
}

int viSetAttribute(int vi, int attr, int value) {
  Sess *s = get(vi);
  if (!s) return VI_ERROR_INV_OBJECT;
  if (attr == VI_ATTR_TMO_VALUE) s->tmo = value;
  return VI_SUCCESS;                                     /* serial attributes: nothing to set on TCP */
}

int viGetAttribute(int vi, int attr, int *value) {
  Sess *s = get(vi);
  if (!s) return VI_ERROR_INV_OBJECT;
  if (attr == VI_ATTR_TMO_VALUE) *value = s->tmo;
  return VI_SUCCESS;
}

int viStatusDesc(int vi, int status, char *desc) {
  const char *t = "Unknown status code.";
  (void)vi;
  switch (status) {
    case VI_SUCCESS: t = "Operation completed successfully."; break;
    case VI_SUCCESS_MAX_CNT: t = "The number of bytes read is equal to the input count."; break;
    case VI_ERROR_TMO: t = "Timeout expired before operation completed."; break;
    case VI_ERROR_RSRC_NFOUND: t = "Insufficient location information or resource not present in the system."; break;
    case VI_ERROR_INV_RSRC_NAME: t = "Invalid resource reference specified. Parsing error."; break;
    case VI_ERROR_INV_OBJECT: t = "The given session or object reference is invalid."; break;
    case VI_ERROR_CONN_LOST: t = "The connection for the given session has been lost."; break;
    case VI_ERROR_IO: t = "Could not perform operation because of I/O error."; break;
    case VI_ERROR_INV_FMT: t = "A format specifier in the format string is invalid."; break;
  }
  snprintf(desc, 256, "%s", t);
  return VI_SUCCESS;
}
