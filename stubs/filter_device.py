#!/usr/bin/env python3
"""Stand-in for the tunable filter device, for running RalleRia and PolySample without one.

It opens a pseudo-terminal in raw mode, links it at the port name (default /dev/ttyUSB0, which
Mono's SerialPort.GetPortNames lists; this needs root) and answers ClassPoly's frames from its own
state: its identity from the options, its axes from the serial's first three letters, positions
from GOA, init status for a while after it starts and after RST, the dimming value from SET_DIM.
Every frame it reads and every reply it sends is printed. The link is removed when it ends.
"""
import argparse, os, signal, time, tty

AXES = {"RPW": (1, 2, 3, 4, 5, 6), "RPR": (1, 2, 3, 4, 5, 6), "RMW": (1, 2, 3), "RMR": (1, 2, 3),
        "BPW": (1, 3, 4, 6), "BMW": (1, 3), "TML": (1, 4)}
READY, INIT, IN_POSITION = 0, 1, 0x80


class Device:
    def __init__(self, args):
        self.args = args
        self.axes = AXES.get(args.serial[:3], ())
        self.positions = dict.fromkeys(self.axes, 0)
        self.dimming = 0
        self.reset()

    def reset(self):
        self.ready_at = time.monotonic() + self.args.init_seconds

    def answer(self, frame):
        """Returns the reply lines to one frame (STX and CR taken off)."""
        f = frame.split(",")
        if f[:2] == ["1", "?"]:
            return ["VER,1,%s,%s" % (self.args.code, self.args.firmware)]
        if f[:2] == ["1", "PARM"] and len(f) > 2:
            value = {"100": self.args.serial, "101": self.args.model, "102": self.args.range}.get(f[2])
            return [] if value is None else ["PARM,%s,1,%s" % (f[2], value)]
        if len(f) > 1 and f[1] == "STA":
            state = INIT if time.monotonic() < self.ready_at else READY | IN_POSITION
            return ["STA,%s,%d" % (f[0], state)]
        if f[:2] == ["$", "GOA"]:
            replies = []
            for axis, value in zip(range(1, 7), f[2:]):
                if axis in self.axes:
                    ok = value.lstrip("-").isdigit()
                    if ok:
                        self.positions[axis] = int(value)
                    replies.append("%s,%d" % ("GD" if ok else "NG", axis))
            return replies
        if f[:2] == ["$", "RST*"]:
            self.reset()
            return []
        if f[:2] == ["0", "SET_DIM"] and len(f) > 2:
            ok = f[2].isdigit() and int(f[2]) <= 100
            if ok:
                self.dimming = int(f[2])
            return ["GD,0" if ok else "NG,0"]
        if f[:2] == ["0", "GET_DIM"]:
            return ["GET_DIM,0,%d" % self.dimming]
        return []


def main():
    p = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    p.add_argument("--port", default="/dev/ttyUSB0")
    p.add_argument("--model", default="SIM-6")
    p.add_argument("--serial", default="RPW00001")
    p.add_argument("--range", default="400-700")
    p.add_argument("--code", default="MELNOTIX")
    p.add_argument("--firmware", default="1.0")
    p.add_argument("--init-seconds", type=float, default=5)
    args = p.parse_args()

    device = Device(args)
    master, slave = os.openpty()
    tty.setraw(slave)
    if os.path.lexists(args.port):
        os.remove(args.port)
    os.symlink(os.ttyname(slave), args.port)
    signal.signal(signal.SIGTERM, lambda *_: exit(0))
    print("ready", args.port, flush=True)
    pending = b""
    try:
        while True:
            pending += os.read(master, 4096)
            *frames, pending = pending.split(b"\r")
            for frame in frames:
                text = frame.lstrip(b"\x02").decode("ascii", "replace")
                if not text:
                    continue
                print(">", text, flush=True)
                for reply in device.answer(text):
                    print("<", reply, flush=True)
                    os.write(master, reply.encode("ascii") + b"\r")
    except KeyboardInterrupt:
        pass
    finally:
        if os.path.realpath(args.port) == os.ttyname(slave):
            os.remove(args.port)


if __name__ == "__main__":
    main()
