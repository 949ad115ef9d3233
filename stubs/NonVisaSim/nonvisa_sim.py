#!/usr/bin/env python3
"""Stand-in for the instruments whose drivers don't go through VISA. Each keeps what it is sent and
answers from it:

  python3 nonvisa_sim.py nra [--port 5050]      Narda NRA (004 NardaSA): TCP, "COMMAND args;" + CR,
                                                each answered "values,status;" + CR (status 0 = OK)
  python3 nonvisa_sim.py ona [--port 5025]      Viavi ONA (010 ViaviOna): TCP, SCPI lines ending in LF
  python3 nonvisa_sim.py ehp50f [--link /tmp/ttyEHP]
                                                Narda EHP-50F (010 NardaEHP50F): serial 38400 8N1 on a
                                                pseudo-terminal, its device linked at --link

--port 0 takes a free port. The first line printed is "port N" or "tty PATH". The analysers sweep
one signal: a peak 20 dB below the reference level in the middle of the span over a floor 70 dB below
it. The field probe sees a 50 Hz line field of 3 parts X, 6 parts Y and 6 parts Z.
"""
import argparse
import math
import os
import re
import select
import socketserver
import struct
import time
import tty


def spectrum(start, stop, ref, n):
    mid, w = (start + stop) / 2, (stop - start) / 10 or 1.0
    return [ref - 70 + 50 * math.exp(-((start + (stop - start) * i / max(n - 1, 1) - mid) / w) ** 2) for i in range(n)]


BANDWIDTHS = [m * 10 ** e for e in range(2, 8) for m in (1, 2, 3, 5) if m * 10 ** e <= 20e6]


def hz(v):
    """A bandwidth as the NRA names it: 30000 -> "30kHz"."""
    for prefix, f in (("M", 1e6), ("k", 1e3), ("", 1)):
        if v >= f:
            return "%g%sHz" % (v / f, prefix)


def sweep_time(span, rbw):
    """Seconds one sweep takes: 2 span / RBW^2, at least 20 ms."""
    return max(0.02, 2 * span / max(rbw, 1.0) ** 2)


class Nra:
    """Narda NRA in spectrum mode: it sweeps all the time; SWEEP_STATE? counts the sweeps since the
    last MEAS_START or configuration."""
    UNITS = {"DBM", "DBUV", "DBUV/M", "DBUA/M", "V/M", "A/M"}

    def __init__(self):
        self.reset()

    def reset(self):
        self.unit, self.avg = "DBM", 1
        self.config = [1252500000.0, 2495000000.0, 3e6, "OFF", 100000.0, 0.0]
        self.t0 = time.monotonic()

    def sweeps(self):
        return int((time.monotonic() - self.t0) / sweep_time(self.config[1], self.config[2]))

    def reply(self, text):
        cmd, _, args = text.strip().partition(" ")
        a = [x.strip() for x in args.split(",")] if args.strip() else []
        try:
            if cmd in ("MODE", "AXIS"):
                return "0" if a else "403"
            if cmd == "DEV_RESET":
                self.reset()
            elif cmd == "MEAS_START":
                self.t0 = time.monotonic()
            elif cmd == "MEAS_STOP":
                pass
            elif cmd == "UNIT":
                if len(a) != 1 or a[0].upper() not in self.UNITS:
                    return "402"
                self.unit = a[0].upper()
            elif cmd == "UNIT?":
                return self.unit + ",0"
            elif cmd == "SPECTRUM_CONFIG":
                c, s, rbw, vbw_on, vbw, ref = a
                self.config = [float(c), float(s), float(rbw), vbw_on.upper(), float(vbw), float(ref)]
                self.t0 = time.monotonic()
            elif cmd == "SPECTRUM_CONFIG?":
                c, s, rbw, on, vbw, ref = self.config
                return "%d,%d,%d,%s,%d,%g,0" % (c, s, rbw, on, vbw, ref)
            elif cmd == "SPECTRUM_AVG_CONFIG":
                self.avg = int(a[1])
            elif cmd == "SPECTRUM_AVG_CONFIG?":
                return "NUMBER,%d,60,0" % self.avg
            elif cmd in ("RL_LIST?", "RBW_LIST?", "VBW_LIST?"):   # count, then "name",value pairs
                if cmd == "RL_LIST?":                  # reference levels in the unit set
                    items = [("%d%s" % (v, self.unit), v) for v in range(-50, 40, 10)]
                else:                                  # RBWs up to the span, VBWs up to the RBW
                    top = self.config[1] if cmd == "RBW_LIST?" else self.config[2]
                    items = [(hz(v), v) for v in BANDWIDTHS if v <= top]
                return "%d,%s,0" % (len(items), ",".join('"%s",%d' % i for i in items))
            elif cmd == "SWEEP_STATE?":
                return "%d,0" % self.sweeps()
            elif cmd == "SPECTRUM_DETECTOR?":           # index, trace mode, ?, detector, points
                c, s, rbw, _, _, ref = self.config
                n = int(a[4])
                head = [a[0], "%g" % (sweep_time(s, rbw) * 1000), a[1], a[2], a[3], "%d" % c, "%d" % s,
                        "%d" % rbw, self.unit, str(n)]
                return ",".join(head + ["%.2f" % v for v in spectrum(c - s / 2, c + s / 2, ref, n)] + ["0"])
            else:
                return "401"
        except (ValueError, IndexError):
            return "403"
        return "0"


class Ona:
    """Viavi ONA spectrum mode: settings by header, frequencies read back in MHz, 501 points a trace;
    SPECtrum:SWEEp:ONCE takes one sweep time, *OPC after it marks the end in *ESR."""
    POINTS = 501

    def __init__(self):
        self.reset()

    def reset(self):
        self.s = {"START": 1e6, "STOP": 1e9, "REFERENCE": 0.0, "ATTENUATION": 10.0, "UNIT": "dBm",
                  "DETECTOR": "Peak", "TYPE": "ClearWrite", "AVERAGE": 1.0, "PREAMP1": "Off",
                  "RBW": None, "VBW": None, "TIME": None}
        self.esr, self.ese, self.sweep_end, self.opc_at = 0, 0, 0.0, None

    def auto(self, name):
        rbw = self.s["RBW"] or max((self.s["STOP"] - self.s["START"]) / 500, 1000.0)
        return {"RBW": rbw, "VBW": self.s["VBW"] or rbw,
                "TIME": self.s["TIME"] or sweep_time(self.s["STOP"] - self.s["START"], rbw)}[name]

    def event(self):
        if self.opc_at is not None and time.monotonic() >= self.opc_at:
            self.esr, self.opc_at = self.esr | 1, None
        return self.esr

    def unit(self, text):
        m = re.match(r"^\s*([^\s?]+)(\?)?\s*(.*)$", text)
        if not m:
            return None
        nodes, q, arg = m.group(1).upper().split(":"), m.group(2), m.group(3).strip()
        name = nodes[-1]
        if nodes[-2:] == ["SPAN", "ZERO"]:
            self.s["START"] = self.s["STOP"] = (self.s["START"] + self.s["STOP"]) / 2
        elif name == "MODE" and nodes[-2] in ("RBW", "VBW", "TIME"):
            if q:
                return "Auto" if self.s[nodes[-2]] is None else "Manual"
            if arg.upper() == "AUTO":
                self.s[nodes[-2]] = None
        elif name == "*IDN" and q:
            return "Viavi,ONA-Stand-in,0,1.0"
        elif name == "*RST":
            self.reset()
        elif name == "*CLS":
            self.esr, self.opc_at = 0, None
        elif name == "*ESE":
            if q:
                return str(self.ese)
            self.ese = int(arg)
        elif name == "*ESR" and q:
            r, self.esr = self.event(), 0
            return str(r)
        elif name == "*STB" and q:
            return str(0x20 if self.event() & self.ese else 0)
        elif name == "*OPC":
            if q:
                while time.monotonic() < self.sweep_end:
                    time.sleep(0.005)
                return "1"
            self.opc_at = self.sweep_end
        elif name == "ONCE":
            self.sweep_end = time.monotonic() + self.auto("TIME")
        elif name == "ERR" and q:
            return '0,"No error"'
        elif name == "DATA" and q:
            return ",".join("%.2f" % v for v in spectrum(self.s["START"], self.s["STOP"], self.s["REFERENCE"], self.POINTS))
        elif name in ("START", "STOP", "CENTER", "RBW", "VBW", "TIME"):
            if q:
                v = self.s[name] if name in ("START", "STOP") else self.auto(name)
                return "%.9g" % (v if name == "TIME" else v / 1e6)
            v = float(arg.split()[0])
            if name == "CENTER":
                half = (self.s["STOP"] - self.s["START"]) / 2
                self.s["START"], self.s["STOP"] = v - half, v + half
            else:
                self.s[name] = v
        elif name in self.s:
            if q:
                v = self.s[name]
                return "%g" % v if isinstance(v, float) else v
            self.s[name] = float(arg) if isinstance(self.s[name], float) else arg
        elif q:
            return "0"
        return None


class TcpHandler(socketserver.BaseRequestHandler):
    def handle(self):
        dev, buf = self.server.dev, b""
        end = b"\r" if isinstance(dev, Nra) else b"\n"
        while True:
            chunk = self.request.recv(65536)
            if not chunk:
                return
            buf += chunk
            while end in buf:
                line, buf = buf.split(end, 1)
                text = line.decode("latin-1").strip()
                if isinstance(dev, Nra):
                    if text:
                        self.request.sendall((dev.reply(text.rstrip(";")) + ";\r").encode())
                    continue
                replies = [r for r in (dev.unit(u) for u in text.split(";") if u.strip()) if r is not None]
                if replies:
                    self.request.sendall((";".join(replies) + "\n").encode("latin-1"))


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True


class Ehp50f:
    """Narda EHP-50F probe on its serial line: #00?Q* and #00d* battery, #00F<span><0x80+range>*
    settings, #00?I* settings read back, #00m7* one spectrum frame of 3 x 1048 bytes (X, Y, Z)."""
    SPANS_HZ = [100, 200, 500, 1e3, 2e3, 10e3, 100e3, 400e3]
    BATTERY = 200                                  # 200 * 0.0165 + 2.0 = 5.30 V
    SHARE = (1, 2, 2)

    def __init__(self):
        self.span, self.range = 2, 0

    def frame(self):
        """Per axis: "#m", exponent (16 bit, most significant byte first) at +2, battery at 0x13,
        413 counts (16 bit) from +24; the 50 Hz line lands in the bin of its frequency."""
        line = 50 / (self.SPANS_HZ[self.span] / 412)
        out = b""
        for share in self.SHARE:
            counts = [int(20 + 10000 * share * math.exp(-((i - line) / 1.5) ** 2)) for i in range(413)]
            head = b"#m" + struct.pack(">H", 0) + bytes(0x13 - 4) + bytes([self.BATTERY]) + bytes(24 - 0x14)
            block = head + struct.pack(">413H", *counts)
            out += block + bytes(1048 - len(block))
        return out

    def serve(self, link):
        master, slave = os.openpty()
        tty.setraw(slave)
        if os.path.lexists(link):
            os.unlink(link)
        os.symlink(os.ttyname(slave), link)
        print("tty %s" % link, flush=True)
        buf = b""
        try:
            while True:
                select.select([master], [], [])
                buf += os.read(master, 4096)
                while b"*" in buf:
                    msg, buf = buf.split(b"*", 1)
                    msg = msg[msg.rfind(b"#"):]
                    if msg in (b"#00?Q", b"#00d"):
                        os.write(master, b"#" + bytes([self.BATTERY]) + b"*")
                    elif msg == b"#00?I":
                        os.write(master, b"#I%d%d*" % (self.span, self.range))
                    elif msg[:4] == b"#00F" and len(msg) == 6:
                        self.span, self.range = msg[4] - 48, msg[5] & 0x7F
                    elif msg == b"#00m7":
                        time.sleep(0.15)           # one measurement
                        os.write(master, self.frame())
        finally:
            os.unlink(link)


def main():
    ap = argparse.ArgumentParser(description="Stand-in for the NRA, the ONA and the EHP-50F")
    ap.add_argument("device", choices=["nra", "ona", "ehp50f"])
    ap.add_argument("--host", default="127.0.0.1")
    ap.add_argument("--port", type=int)
    ap.add_argument("--link", default="/tmp/ttyEHP")
    args = ap.parse_args()
    if args.device == "ehp50f":
        Ehp50f().serve(args.link)
        return
    port = args.port if args.port is not None else {"nra": 5050, "ona": 5025}[args.device]
    srv = Server((args.host, port), TcpHandler)
    srv.dev = Nra() if args.device == "nra" else Ona()
    print("port %d" % srv.server_address[1], flush=True)
    srv.serve_forever()


if __name__ == "__main__":
    main()
