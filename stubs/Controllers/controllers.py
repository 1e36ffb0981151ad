#!/usr/bin/env python3
"""Stand-in for the laboratory bioreactor controllers (plain standard-library Python 3).

Simulated devices that the drivers ABModbusCom (001), NbsAfsModbus.AfsModbus (001) and
TCPModbus.clsTCPModbusSkt (012) talk to:
- Modbus RTU controllers on pseudo-terminals rtu0 and rtu1 (slave IDs 1 and 2 on each),
- AFS controllers (address byte 0x80+ID, ASCII lines ending in CR) on afs0 and afs1 (IDs 1 and 2),
- Modbus TCP controllers on 127.0.0.1:5020 (unit IDs 1 and 2).
Each port holds its own controllers. The pty names are symlinks in the run folder given as the
only argument; the file "ready" there lists them. A controller answers only its own ID, each frame
as soon as it is complete, and stays silent for any other ID.

Modbus register map (0-based addresses, each register big-endian, floats low word first):
  720/844/968 + 2n  PV / SP / output of loop n (62 floats)   124 + 2n  SP write (copied to 844 + 2n)
  1092 + n  loop-name index (item of LoopConfig.xml)         1154 + n  mode index (ControlModes)
  497 -> 1217  lock (mirrored)                                500 -> 1220  SP-write handshake (mirrored)
  1300..1339  unit information, ASCII                         1400 + n  loop shutdown
AFS commands (reply: the command, 8 spaces, then 7-character fields, CR):
  RP RS RO RU RM RN  PV, SP, output, units, modes, names of 10 loops   RL lock   RI unit information
  MS, SD, LK  setpoints, shutdown, lock: a value in field n (column 10 + 7n) sets loop n; reply "MS" CR
"""
import math
import os
import selectors
import socket
import struct
import sys
import time
import tty

NAMES = ["NA", "Temp", "pH", "DO", "Agit", "Level", "Foam", "Air", "O2", "CO2", "N2"]  # LoopConfig.xml order
UNITS = ["NA", "C", "pH", "%", "RPM", "%", "%", "SLPM", "SLPM", "SLPM", "SLPM"]
BASE = [0.0, 37.0, 7.0, 40.0, 100.0, 50.0, 5.0, 1.0, 0.5, 0.2, 0.1]
MODES = ["Off", "Auto", "Manual"]                                         # LoopConfig.xml ControlModes


def crc16(data):
    crc = 0xFFFF
    for b in data:
        crc ^= b
        for _ in range(8):
            crc = (crc >> 1) ^ 0xA001 if crc & 1 else crc >> 1
    return bytes([crc & 0xFF, crc >> 8])


def wave(base, n, period):
    """A value that drifts around base over time."""
    return base + (0.02 * base + 0.1) * math.sin(time.time() / period + n)


class ModbusController:
    """One 62-loop controller with the register map above."""

    def __init__(self, uid, loop_names):
        self.uid = uid
        self.regs = [0] * 2000
        for n, name in enumerate(loop_names):
            self.regs[1092 + n] = name
            self.regs[1154 + n] = 0 if name == 0 else (2 if name == 4 else 1)
            self.set_float(844 + 2 * n, BASE[name])
        info = "Unit%02d SIM62 2.10 1.05 K3 B310CTRL" % uid
        data = info.ljust(80).encode("ascii")
        for i in range(40):
            self.regs[1300 + i] = data[2 * i] << 8 | data[2 * i + 1]

    def set_float(self, addr, value):
        hi, lo = struct.unpack(">HH", struct.pack(">f", value))
        self.regs[addr], self.regs[addr + 1] = lo, hi

    def refresh(self):
        for n in range(62):
            name = self.regs[1092 + n]
            self.set_float(720 + 2 * n, round(wave(BASE[name], n, 10.0), 3) if name else 0.0)
            self.set_float(968 + 2 * n, round(wave(50.0, n, 7.0), 2) if name else 0.0)

    def write(self, addr, values):
        for i, v in enumerate(values):
            a = addr + i
            self.regs[a] = v
            if 124 <= a < 248:
                self.regs[844 + a - 124] = v
            elif a in (497, 498, 500):
                self.regs[a + 720] = v

    def pdu(self, req):
        """Answer one request PDU (function code and data); None for an unknown function."""
        fc = req[0]
        if fc == 3:
            addr, count = struct.unpack(">HH", req[1:5])
            self.refresh()
            words = self.regs[addr:addr + count]
            return bytes([3, 2 * count]) + struct.pack(">%dH" % count, *words)
        if fc == 6:
            addr, value = struct.unpack(">HH", req[1:5])
            self.write(addr, [value])
            return req[:5]
        if fc == 16:
            addr, count = struct.unpack(">HH", req[1:5])
            self.write(addr, list(struct.unpack(">%dH" % count, req[6:6 + 2 * count])))
            return req[:5]
        return None


class AfsController:
    """One 10-loop controller speaking the AFS ASCII commands above."""

    LOOPS = [1, 2, 3, 4, 7, 8]

    def __init__(self, uid):
        self.uid = uid
        self.names = [NAMES[i] for i in self.LOOPS] + ["NoLp%d" % (n + 1) for n in range(len(self.LOOPS), 10)]
        self.units = [UNITS[i] for i in self.LOOPS] + [""] * (10 - len(self.LOOPS))
        self.modes = ["Auto", "Auto", "Auto", "Manual", "Auto", "Auto"] + ["Off"] * (10 - len(self.LOOPS))
        self.sp = [BASE[i] for i in self.LOOPS] + [0.0] * (10 - len(self.LOOPS))
        self.shutdown = [0] * 10
        self.lock = 0

    @staticmethod
    def fields(values):
        return "".join(("%6s" % v)[:6] + " " for v in values)

    def line(self, text):
        cmd = text[:2]
        live = [n < len(self.LOOPS) for n in range(10)]
        if cmd == "RP":
            body = self.fields(["%.2f" % wave(BASE[self.LOOPS[n]], n, 10.0) if live[n] else "0.00" for n in range(10)])
        elif cmd == "RS":
            body = self.fields(["%.2f" % v for v in self.sp])
        elif cmd == "RO":
            body = self.fields(["%.1f" % wave(50.0, n, 7.0) if live[n] else "0.0" for n in range(10)])
        elif cmd in ("RU", "RM", "RN"):
            body = self.fields({"RU": self.units, "RM": self.modes, "RN": self.names}[cmd])
        elif cmd == "RL":
            body = self.fields([self.lock])
        elif cmd == "RI":
            body = "Unit%02d SIM10 3.02 1.10 K3 B310CTRL" % self.uid
        elif cmd in ("MS", "SD", "LK"):
            for n in range(10):
                field = text[10 + 7 * n:16 + 7 * n].strip()
                if field:
                    value = float(field)
                    if cmd == "MS":
                        self.sp[n] = value
                    elif cmd == "SD":
                        self.shutdown[n] = int(value)
                    else:
                        self.lock = int(value)
            return cmd + "\r"
        else:
            return None
        return cmd + " " * 8 + body + "\r"


class SerialPort:
    """The controller end of one pseudo-terminal."""

    def __init__(self, name, rundir, controllers):
        self.master, self.slave = os.openpty()
        tty.setraw(self.slave)
        self.path = os.ttyname(self.slave)
        self.name = name
        self.controllers = {c.uid: c for c in controllers}
        self.buf = b""
        self.last = time.time()
        link = os.path.join(rundir, name)
        if os.path.lexists(link):
            os.remove(link)
        os.symlink(self.path, link)

    def feed(self, data):
        now = time.time()
        if now - self.last > 0.2:
            self.buf = b""           # a frame left incomplete for a while is dropped
        self.last = now
        self.buf += data
        while True:
            try:
                reply, used = self.frame()
            except (ValueError, struct.error):
                reply, used = None, len(self.buf)  # a malformed frame is dropped
            if used == 0:
                break
            self.buf = self.buf[used:]
            if reply:
                os.write(self.master, reply)


class RtuPort(SerialPort):
    def frame(self):
        b = self.buf
        if len(b) < 2:
            return None, 0
        if b[1] in (3, 6):
            size = 8
        elif b[1] == 16:
            if len(b) < 7:
                return None, 0
            size = 9 + b[6]
        else:
            return None, len(b)
        if len(b) < size:
            return None, 0
        frame = b[:size]
        ctrl = self.controllers.get(frame[0])
        if ctrl is None or crc16(frame[:-2]) != frame[-2:]:
            return None, size
        pdu = ctrl.pdu(frame[1:-2])
        if pdu is None:
            return None, size
        reply = bytes([frame[0]]) + pdu
        return reply + crc16(reply), size


class AfsPort(SerialPort):
    def frame(self):
        b = self.buf
        start = next((i for i, c in enumerate(b) if c >= 0x80), None)
        if start is None:
            return None, len(b)
        end = b.find(b"\r", start)
        if end < 0:
            return None, start
        ctrl = self.controllers.get(b[start] - 0x80)
        reply = ctrl.line(b[start + 1:end].decode("ascii", "replace")) if ctrl else None
        return (reply.encode("ascii") if reply else None), end + 1


class TcpClient:
    def __init__(self, sock, controllers):
        self.sock = sock
        self.controllers = controllers
        self.buf = b""

    def feed(self, data):
        self.buf += data
        while len(self.buf) >= 7:
            tid, proto, length, uid = struct.unpack(">HHHB", self.buf[:7])
            if len(self.buf) < 6 + length:
                break
            req, self.buf = self.buf[7:6 + length], self.buf[6 + length:]
            ctrl = self.controllers.get(uid)
            pdu = ctrl.pdu(req) if ctrl else None
            if pdu:
                self.sock.sendall(struct.pack(">HHHB", tid, 0, len(pdu) + 1, uid) + pdu)


def main():
    rundir = sys.argv[1]
    os.makedirs(rundir, exist_ok=True)
    ready = os.path.join(rundir, "ready")
    if os.path.exists(ready):
        os.remove(ready)
    loops_1 = [1, 2, 3, 4, 7, 8, 9, 10] + [0] * 54
    loops_2 = [1, 2, 4, 5, 6, 7] + [0] * 56
    ports = [RtuPort("rtu%d" % i, rundir, [ModbusController(1, loops_1), ModbusController(2, loops_2)]) for i in range(2)]
    ports += [AfsPort("afs%d" % i, rundir, [AfsController(1), AfsController(2)]) for i in range(2)]
    tcp_controllers = {1: ModbusController(1, loops_1), 2: ModbusController(2, loops_2)}
    listener = socket.socket()
    listener.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    listener.bind(("127.0.0.1", 5020))
    listener.listen()

    sel = selectors.DefaultSelector()
    for p in ports:
        sel.register(p.master, selectors.EVENT_READ, p)
    sel.register(listener, selectors.EVENT_READ, None)
    with open(ready + ".tmp", "w") as f:
        for p in ports:
            f.write("%s %s %s\n" % (p.name, os.path.join(rundir, p.name), p.path))
        f.write("tcp 127.0.0.1:5020\n")
    os.rename(ready + ".tmp", ready)

    while True:
        for key, _ in sel.select():
            if key.data is None:
                conn, _ = listener.accept()
                sel.register(conn, selectors.EVENT_READ, TcpClient(conn, tcp_controllers))
            elif isinstance(key.data, TcpClient):
                try:
                    data = key.data.sock.recv(4096)
                    key.data.feed(data)
                except (OSError, struct.error):
                    data = b""
                if not data:
                    sel.unregister(key.data.sock)
                    key.data.sock.close()
            else:
                key.data.feed(os.read(key.fd, 4096))


if __name__ == "__main__":
    main()
