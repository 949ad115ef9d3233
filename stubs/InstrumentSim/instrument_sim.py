#!/usr/bin/env python3
"""Stand-in for the instruments behind the VISA drivers (spectrum analysers, field meters,
oscilloscopes): one TCP server on 127.0.0.1 that keeps every setting it is sent and answers the
drivers' queries from them.

  python3 instrument_sim.py [--port 5025] [--points 1001]

--port 0 takes a free port. The first line printed is "port N". --points is the instrument's own
sweep point count, the one it has after *RST until a point count is set.

A message ends at a line feed (answered with the same end, LF or CR LF), or at ';' when nothing
follows (answered unit by unit, each ended by ';', a command with "0"). "X value" stores a
setting, "X?" reads it back (never set: the power-on span and point count, else 0); SCPI headers compare in short form. An idle
instrument: every operation is complete at once, the error queue is empty.
"""
import argparse
import math
import re
import select
import socketserver
import struct
import threading

IDN = "Stand-in,InstrumentSim,0,1.0"
# probe identity of the meters that ask for it: name, ..., field type (6th field)
PROBE = "SIM-PROBE,0,0,0,0,E"
IDLE = {"SWE:STAT": "1",        # sweep state: 1 = complete
        "STAT:OPER": "256",     # operation status: bit 8 = sweep complete
        "ESR2": "1",            # extended event register: bit 0 = end of sweep
        "SWP": "SWP 0"}         # sweep status with header: 0 = not sweeping
# the field the meters read: a 50 Hz flux density (tesla) and an electric field (V/m); Z0 in ohms
FIELD_T, FIELD_VM, Z0 = 30e-6, 10.0, 376.73
STB_DONE = 0x80 | 0x04          # status byte bits that report "sweep complete" (bit 7 and bit 2)
ERROR_QUERIES = {"SYST:ERR", "ERR", "ERRNO", "ERROR"}
RESETS = {"*RST", "IP", "SYST:PRES", "SYST:DEF"}
# two-letter analyser settings that answer "value unit (AUTO|MAN|ON|OFF)"
MNEMONIC_UNITS = {"RB": "Hz", "VB": "Hz", "ST": "s", "AT": "dB", "RLO": "dB"}
PREFIX = {"G": 1e9, "MA": 1e6, "K": 1e3, "": 1.0, "M": 1e-3, "U": 1e-6, "N": 1e-9}
UNITS = ("HZ", "S", "T", "V", "W", "A", "DBM", "DB")
NUMBER = re.compile(r"^([+-]?(?:\d+\.?\d*|\.\d+)(?:E[+-]?\d+)?)\s*([A-Z]*)$", re.I)


def node(n, tree):
    """One header node; in a SCPI tree in short form: TRACe1 -> TRAC, RESolution -> RES."""
    m = re.match(r"^(\*?[A-Z_]+?)(\d*)$", n.upper())
    if not m:
        return n.upper()
    base, num = m.groups()
    if tree and len(base) > 4 and "_" not in base:
        base = base[:3] if base[3] in "AEIOU" else base[:4]
    return base + ("" if num == "1" else num)


def key(header):
    tree = ":" in header
    nodes = [node(n, tree) for n in header.strip().lstrip(":").split(":") if n]
    if nodes and nodes[0] == "SENS" and len(nodes) > 1:
        nodes = nodes[1:]
    return ":".join(nodes)


def number(text, default=0.0):
    """(value in base units, unit) of "9000HZ", "10 MS", "-10 DBM", "P801"; unit "" when bare."""
    t = text.strip().lstrip("P")
    m = NUMBER.match(t)
    if not m:
        return default, None
    v, u = float(m.group(1)), m.group(2).upper()
    if u in UNITS:
        return v, u
    if u == "MHZ":
        return v * 1e6, "HZ"
    for p, f in PREFIX.items():
        if p and u.startswith(p) and u[len(p):] in UNITS:
            return v * f, u[len(p):]
    return v, "" if not u else None


def fmt(v):
    return "%.12g" % v


class Instrument:
    def __init__(self, points):
        self.native_points = points
        self.lock = threading.Lock()
        self.reset()

    def reset(self):
        self.store, self.state = {}, {}
        self.points, self.start, self.stop, self.ref = self.native_points, 1e6, 1e9, 0.0
        self.esr, self.ese, self.form = 0, 0, "ASC"

    # --- the signal every trace is taken from: a peak 20 dB below the reference level in the
    # middle of the span over a floor 70 dB below it
    def level(self, i, n):
        f = self.start + (self.stop - self.start) * i / max(n - 1, 1)
        w = (self.stop - self.start) / 10 or 1.0
        return self.ref - 70 + 50 * math.exp(-((f - (self.start + self.stop) / 2) / w) ** 2)

    def trace(self):
        return [self.level(i, self.points) for i in range(self.points)]

    def reading(self):
        """A meter's reading of the field it stands in (FIELD_T, FIELD_VM) in what it was sent: the
        ELT-400 by its mode (1, 2: percent of the ICNIRP 50 Hz limit for the public, for workers;
        3, 4: tesla), the NBM-520 by its result unit, the THM1176 by its unit (T or gauss)."""
        s = self.store
        if "SET:MODE" in s:
            return {"1": 100 * FIELD_T / 200e-6, "2": 100 * FIELD_T / 1e-3}.get(s["SET:MODE"].strip(), FIELD_T)
        if "RESULT_UNIT" in s:
            return {"A/m": FIELD_VM / Z0, "W/m^2": FIELD_VM ** 2 / Z0, "mW/cm^2": FIELD_VM ** 2 / Z0 / 10}.get(s["RESULT_UNIT"].strip(), FIELD_VM)
        return FIELD_T * (1e4 if s.get("UNIT", "T").strip().upper().startswith("GAUS") else 1)

    @staticmethod
    def block(data):
        return b"#%d%d" % (len(str(len(data))), len(data)) + data

    def set(self, k, value):
        self.store[k] = value
        word = value.strip().upper()
        if word in ("AUTO", "ON", "OFF"):
            self.state[k] = word
        elif self.state.get(k) == "AUTO":
            self.state[k] = "MAN"
        v, unit = number(value)
        last = k.split(":")[-1]
        if k.startswith("FORM") or k == "TDF":
            self.form = word
        elif "POIN" in k.split(":") and unit is not None and v > 0:
            self.points = int(v)
        elif unit is not None and (k == "RL" or last == "RLEV"):
            self.ref = v
        elif unit is not None and k in ("FA", "FREQ:STAR", "SPEC:FREQ:STAR"):
            self.start = v
        elif unit is not None and k in ("FB", "FREQ:STOP", "SPEC:FREQ:STOP"):
            self.stop = v
        elif unit is not None and k in ("CF", "FREQ:CENT"):
            half = (self.stop - self.start) / 2
            self.start, self.stop = v - half, v + half
        elif k in ("TPS", "TPL"):                  # trace points: short (501) or long (1001)
            self.points = 501 if k == "TPS" else 1001
        elif unit is not None and k in ("FREQ:SPAN", "SP"):
            mid = (self.start + self.stop) / 2
            self.start, self.stop = mid - v / 2, mid + v / 2

    def value(self, k):
        """A setting as read back: units in base form ("10MS" -> "0.01S")."""
        text = self.store.get(k)
        if text is None:                           # the power-on state: span, points; else 0
            for keys, v in ((("FA", "FREQ:STAR", "SPEC:FREQ:STAR"), self.start), (("FB", "FREQ:STOP", "SPEC:FREQ:STOP"), self.stop),
                            (("CF", "FREQ:CENT"), (self.start + self.stop) / 2), (("FREQ:SPAN", "SP"), self.stop - self.start)):
                if k in keys:
                    return fmt(v)
            return str(self.points) if "POIN" in k.split(":") else "0"
        if k in MNEMONIC_UNITS:
            v, _ = number(text)
            st = self.state.get(k, "MAN")
            return "%s%s (%s)" % (fmt(v), MNEMONIC_UNITS[k], st)
        v, unit = number(text)
        return fmt(v) + unit if unit else text.strip()

    def query(self, k, args):
        a = [x.strip() for x in args.split(",")] if args.strip() else []
        if k == "*IDN" or k == "DEVICE_INFO":
            return IDN
        if k == "PROBE_INFO":
            return PROBE
        if k == "*OPC":
            return "+1"
        if k == "*ESR":
            r, self.esr = self.esr, 0
            return str(r)
        if k == "*ESE":
            return str(self.ese)
        if k in ("*STB", "STB"):
            return str(STB_DONE | (0x20 if self.esr & self.ese else 0))
        if k in ERROR_QUERIES:
            return "0"
        if k in IDLE:
            return IDLE[k]
        if k == "TP":                              # trace points: 0 short, 1 long
            return "0" if self.points < 1001 else "1"
        if k.endswith(":CURR"):                     # sweeps done of the count set: all of them
            return self.store.get(k[:-5], "1")
        # --- traces, each in the format its instrument sends
        if k in ("TRAC", "TRAC:DATA"):
            if self.form.startswith("REAL"):
                return self.block(struct.pack("<%df" % self.points, *self.trace()))
            return ",".join("%.3f" % v for v in self.trace())
        if k == "FETC:SPEC:TRAC":                  # float32, least significant byte first
            return self.block(struct.pack("<%df" % self.points, *self.trace()))
        if k == "CHAN:DATA":                       # float32, most significant byte first
            return self.block(struct.pack(">%df" % self.points, *self.trace()))
        if k == "CHAN:DATA:HEAD":                  # start, stop (s: 10 divisions of TIM:SCAL about TIM:POS), points, values per point
            scale, pos = number(self.store.get("TIM:SCAL", "1E-3"))[0], number(self.store.get("TIM:POS", "0"))[0]
            return "%s,%s,%d,1" % (fmt(pos - 5 * scale), fmt(pos + 5 * scale), self.points)
        if k == "WAV:DATA":                        # ASCII values, each followed by a comma
            return "".join("%.3f," % v for v in self.trace())
        if k == "XMA":                             # start index, count; in 0.01 dB
            first, count = (int(a[0]), int(a[1])) if len(a) > 1 else (0, self.points)
            return ",".join(str(int(round(v * 100))) for v in self.trace()[first:first + count])
        if k == "TBA":                             # 2 bytes per point, 1/128 dB, ref level = 14592
            return b"".join(struct.pack(">H", max(0, int(round(14592 - (self.ref - v) * 128)))) for v in self.trace())
        if k == "TRA":                             # 2 bytes per point, 10 dB/div, ref level = 600
            return b"".join(struct.pack(">H", max(0, int(round(600 + (v - self.ref) * 6)))) for v in self.trace())
        if k == "TRAALL":                          # "[" then 2 bytes per point, ref level = 3600
            return b"[" + b"".join(struct.pack(">H", max(0, int(round(3600 - (self.ref - v) * 36)))) for v in self.trace()) + b"\n"
        if k == "MEAS":
            return "%.6g" % self.reading()
        if k.startswith("FETC:ARR:"):              # count readings of one axis, int32 in 1e-6 units
            share = {"X": 1 / 3, "Y": 2 / 3, "Z": 2 / 3}.get(k[-1], 0)
            n = int(a[0]) if a else 1
            return self.block(struct.pack(">%di" % n, *[int(round(self.reading() * share * 1e6))] * n))
        return self.value(k)

    def unit(self, text):
        """One message unit; returns its reply (str or bytes) or None."""
        m = re.match(r"^\s*([^\s?]+)(\?)?\s*(.*)$", text, re.S)
        if not m:
            return None
        k, q, rest = key(m.group(1)), m.group(2), m.group(3)
        with self.lock:
            if q:
                return self.query(k, rest)
            if k in RESETS:
                self.reset()
                if k == "SYST:DEF":
                    return "0"  # the field meter reports the finished reset (error count 0)
            elif k == "*CLS":
                self.esr = 0
            elif k == "*OPC":
                self.esr |= 1
            elif k == "*ESE":
                self.ese = int(number(rest)[0])
            else:
                self.set(k, rest)
        return None


class Handler(socketserver.BaseRequestHandler):
    def send(self, replies, end):
        if end == ";":
            data = b"".join((r if isinstance(r, bytes) else (r if r is not None else "0").encode()) + b";" for r in replies)
        else:
            replies = [r for r in replies if r is not None]
            if not replies:
                return
            if len(replies) == 1 and isinstance(replies[0], bytes):
                # a block ends with the message end; raw bytes (2 per point) end at the last byte
                data = replies[0] + (end.encode() if replies[0][:1] == b"#" else b"")
            else:
                data = ";".join(r.decode("latin-1") if isinstance(r, bytes) else r for r in replies).encode("latin-1") + end.encode()
        self.request.sendall(data)

    def handle(self):
        inst, buf = self.server.inst, b""
        while True:
            if b"\n" not in buf and buf.rstrip().endswith(b";"):
                if not select.select([self.request], [], [], 0.03)[0]:
                    units = buf.decode("latin-1").split(";")
                    buf = b""
                    self.send([inst.unit(u) for u in units if u.strip()], ";")
                    continue
            if b"\n" not in buf:
                chunk = self.request.recv(65536)
                if not chunk:
                    return
                buf += chunk
                continue
            line, buf = buf.split(b"\n", 1)
            end = "\r\n" if line.endswith(b"\r") else "\n"
            units = line.decode("latin-1").rstrip("\r").split(";")
            self.send([inst.unit(u) for u in units if u.strip()], end)


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True


def main():
    ap = argparse.ArgumentParser(description="Instrument stand-in for the VISA drivers")
    ap.add_argument("--host", default="127.0.0.1")
    ap.add_argument("--port", type=int, default=5025)
    ap.add_argument("--points", type=int, default=1001)
    args = ap.parse_args()
    srv = Server((args.host, args.port), Handler)
    srv.inst = Instrument(args.points)
    print("port %d" % srv.server_address[1], flush=True)
    srv.serve_forever()


if __name__ == "__main__":
    main()
