#!/usr/bin/python3
"""Stand-in for the kiosk's cash devices and serial receipt printers: the note acceptor (COM1),
the receipt printers (COM2, COM3), the note dispenser (COM5) and the coin validator and hopper
(COM6). Each gets a pseudo-terminal linked as COMn in the folder given on the command line, and
answers what the program sends, as LanriVo's bmRALVENEX.vb speaks to the real device.

What the customer inserts and what the dispenser and hopper hold is read from devices.txt in that
folder (written with defaults when missing) each time it is needed, and written back as notes and
coins go in and out. What a printer port receives is appended raw to COMn.prn and decoded (Big5
text, ESC/POS commands as short marks) to COMn.txt. Traffic is logged to devices.log.

Usage: python3 devices.py FOLDER   (Mono's SerialPort needs LD_PRELOAD=libptyioctl.so to open a
pty). It stops on SIGTERM or SIGINT, or when its standard input is a pipe that is closed.
"""
import os
import pty
import select
import signal
import stat
import sys
import time
import tty

NOTE_CODES = {100: 0x40, 200: 0x41, 500: 0x42, 1000: 0x43}
COIN_CODES = {1: 0x10, 5: 0x20, 10: 0x30, 50: 0x40}
COIN_CHANNELS = {1: 1, 2: 5, 3: 10, 4: 50}
INSERT_GAP = 0.4      # seconds between two notes or two coins the customer inserts
DEFAULTS = [("notes", ""), ("coins", ""), ("dispenser", "50"), ("hopper", "50:50 10:50 5:50 1:50")]


class Cash:
    """devices.txt: notes and coins to insert (in order, notes first), 100-notes in the dispenser,
    and coins per value in the hopper."""

    def __init__(self, path):
        self.path = path
        if not os.path.exists(path):
            self.save(dict(DEFAULTS))

    def load(self):
        values = dict(DEFAULTS)
        with open(self.path) as f:
            for line in f:
                if "=" in line and not line.lstrip().startswith("#"):
                    key, value = line.split("=", 1)
                    values[key.strip()] = value.strip()
        return values

    def save(self, values):
        with open(self.path, "w") as f:
            f.write("# notes and coins the customer inserts, in order; 100-notes in the dispenser;"
                    " coins in the hopper (value:count)\n")
            for key, _ in DEFAULTS:
                f.write("%s=%s\n" % (key, values[key]))

    def items(self, key):
        return [int(v) for v in self.load()[key].replace(",", " ").split()]

    def take(self, key):
        values = self.load()
        values[key] = " ".join(values[key].replace(",", " ").split()[1:])
        self.save(values)

    def hopper(self):
        return {int(k): int(n) for k, n in (p.split(":") for p in self.load()["hopper"].split())}

    def set_hopper(self, coins):
        values = self.load()
        values["hopper"] = " ".join("%d:%d" % (k, n) for k, n in sorted(coins.items(), reverse=True))
        self.save(values)

    def dispenser(self):
        return int(self.load()["dispenser"] or 0)

    def set_dispenser(self, count):
        values = self.load()
        values["dispenser"] = str(count)
        self.save(values)


class Port:
    def __init__(self, name, folder, log):
        self.name, self.log, self.is_open, self.buf = name, log, False, bytearray()
        self.fd, slave = pty.openpty()
        tty.setraw(slave)
        self.link = os.path.join(folder, name)
        if os.path.islink(self.link):
            os.remove(self.link)
        os.symlink(os.ttyname(slave), self.link)
        os.close(slave)

    def send(self, data):
        self.log.write("%s < %s\n" % (self.name, data.hex(" ")))
        try:
            os.write(self.fd, data)
        except OSError:
            pass

    def received(self, data, now):
        self.log.write("%s > %s\n" % (self.name, data.hex(" ")))
        self.feed(data, now)

    def frames(self, data, lead, size):
        """The whole frames received so far: each starts with the byte lead and is size(bytes)
        long (None while that is not known yet)."""
        self.buf += data
        while True:
            start = self.buf.find(lead)
            if start < 0:
                self.buf.clear()
                return
            del self.buf[:start]
            length = size(self.buf)
            if length is None or len(self.buf) < length:
                return
            frame = bytes(self.buf[:length])
            del self.buf[:length]
            yield frame

    def closed(self):
        pass

    def tick(self, now):
        pass


class NoteAcceptor(Port):
    """Single bytes: 3E enable, 5E disable, 0C status (answered 3E or 5E). While enabled, after a
    status query, it sends the next note as 81 40..43 and waits for the host's 02 (stacked)."""

    def __init__(self, name, folder, log, cash):
        super().__init__(name, folder, log)
        self.cash = cash
        self.reset()

    def reset(self, enabled=False):
        self.enabled, self.pending, self.due = enabled, None, None

    def feed(self, data, now):
        for b in data:
            if b in (0x3E, 0x5E):
                self.reset(b == 0x3E)      # a note not yet stacked goes back to the customer
            elif b == 0x0C:
                self.send(bytes([0x3E if self.enabled else 0x5E]))
                if self.enabled and self.pending is None:
                    self.due = now + INSERT_GAP
            elif b == 0x02 and self.pending is not None:
                self.cash.take("notes")
                self.pending, self.due = None, now + INSERT_GAP

    def closed(self):
        self.reset()

    def tick(self, now):
        if self.due is None or now < self.due:
            return
        self.due = None
        notes = self.cash.items("notes")
        if notes:
            self.pending = notes[0]
            self.send(bytes([0x81, NOTE_CODES.get(notes[0], 0x4F)]))

    def has_notes(self):
        return self.enabled and bool(self.cash.items("notes"))


def crc16(data):
    """The coin unit's frame checksum: polynomial 0x8005, start 0xFFFF, low byte first."""
    crc = 0xFFFF
    for b in data:
        crc ^= b << 8
        for _ in range(8):
            crc = ((crc << 1) ^ 0x8005 if crc & 0x8000 else crc << 1) & 0xFFFF
    return bytes([crc & 0xFF, crc >> 8])


class CoinUnit(Port):
    """Frames 5A 80 LEN data CRC: 0A enable, 09 disable, 01 reset, 07 poll, 73 CC payout (CC is
    the channel 1..4 for 1/5/10/50 then the count minus one, or A to empty the channel)."""

    def __init__(self, name, folder, log, cash, acceptor):
        super().__init__(name, folder, log)
        self.cash, self.acceptor = cash, acceptor
        self.accepting, self.payout, self.last_coin = False, None, 0.0

    def reply(self, *data):
        body = bytes([0x80, len(data)] + list(data))
        self.send(b"\x5a" + body + crc16(body))

    def feed(self, data, now):
        for frame in self.frames(data, 0x5A, lambda b: 5 + b[2] if len(b) > 2 else None):
            self.answer(frame[3], frame[4:3 + frame[2]], now)

    def answer(self, cmd, data, now):
        if cmd in (0x0A, 0x09, 0x01):
            self.accepting, self.last_coin = cmd == 0x0A, now
            if cmd == 0x01:
                self.payout = None
            self.reply(0xF0)
        elif cmd == 0x07:
            self.poll(now)
        elif cmd == 0x73 and data:
            self.pay(data[0], now)
        else:
            self.reply(0xF2)

    def pay(self, code, now):
        value = COIN_CHANNELS.get(code >> 4)
        if value is None or self.payout:
            self.reply(0xF4 if value is None else 0xF5)
            return
        coins = self.cash.hopper()
        have = coins.get(value, 0)
        empty = code & 0x0F == 0x0A
        count = have if empty else min(have, (code & 0x0F) + 1)
        coins[value] = have - count
        self.cash.set_hopper(coins)
        self.payout = (code >> 4, count, empty, now + 0.1 * count)
        self.reply(0xF0)

    def poll(self, now):
        if self.payout:
            channel, count, empty, end = self.payout
            if now < end:
                self.reply(0xF0, 0x83)                      # dispensing
                return
            self.payout = None
            if empty:
                self.reply(0xF0)
            elif count:
                self.reply(0xF0, 0x84, channel << 4 | (count - 1))  # dispensed
            else:
                self.reply(0xF0, 0x81)                      # coins insufficient
            return
        coins = self.cash.items("coins")
        if (self.accepting and coins and now >= self.last_coin + INSERT_GAP
                and not self.acceptor.has_notes()):
            self.cash.take("coins")
            self.last_coin = now
            if coins[0] in COIN_CODES:
                hopper = self.cash.hopper()
                hopper[coins[0]] = hopper.get(coins[0], 0) + 1
                self.cash.set_hopper(hopper)
                self.reply(0xF0, 0xEE, COIN_CODES[coins[0]])   # credit
                return
        self.reply(0xF0)


class Dispenser(Port):
    """10-byte frames 02 '0' '0' CMD '0' '0' '0' X CHK 03 (CHK the low byte of the sum of the first
    eight). 'S' status: byte 4 'r' ready, 'W' busy, 'e' with 'H' out of notes. 'B' pays X-'0' notes:
    a 06 at once, then byte 3 'b' (all paid) or 'E' (short) with byte 7 '0' + notes paid."""

    def __init__(self, name, folder, log, cash):
        super().__init__(name, folder, log)
        self.cash, self.job = cash, None

    def frame(self, cmd, b4=0x30, b5=0x30, b7=0x30):
        data = bytes([0x02, 0x30, 0x30, cmd, b4, b5, 0x30, b7])
        return data + bytes([sum(data) & 0xFF, 0x03])

    def feed(self, data, now):
        for frame in self.frames(data, 0x02, lambda b: 10):
            self.answer(frame, now)

    def answer(self, frame, now):
        if frame[9] != 0x03 or frame[8] != sum(frame[:8]) & 0xFF:
            self.send(b"\x0a")
        elif frame[3] == 0x53:
            have = self.cash.dispenser()
            status = (0x57, 0x30) if self.job else (0x72, 0x30) if have else (0x65, 0x48)
            self.send(self.frame(0x53, *status))
        elif frame[3] == 0x42 and not self.job:
            count, have = max(frame[7] - 0x30, 0), self.cash.dispenser()
            paid = min(count, have)
            self.cash.set_dispenser(have - paid)
            self.send(b"\x06")
            self.job = (count, paid, now + 0.2 + 0.2 * paid)
        else:
            self.send(b"\x0a")

    def tick(self, now):
        if self.job and now >= self.job[2]:
            count, paid, _ = self.job
            self.job = None
            self.send(self.frame(0x62 if paid == count else 0x45, b7=0x30 + paid))


# ESC/POS commands: bytes after the command letter, where not 1.
ARGS = {0x1B: {0x40: 0, 0x32: 0, 0x69: 0, 0x6D: 0, 0x3C: 0, 0x70: 3, 0x24: 2, 0x5C: 2, 0x63: 2},
        0x1C: {0x26: 0, 0x2E: 0, 0x53: 2, 0x70: 2},
        0x1D: {0x4C: 2, 0x57: 2, 0x50: 2, 0x24: 2},
        0x10: {0x14: 3}}
LEADS = {0x1B: "ESC", 0x1C: "FS", 0x1D: "GS", 0x10: "DLE"}
CUT = "\n-------------------- cut --------------------\n"


class Printer(Port):
    """Takes ESC/POS; answers DLE EOT n with 12 (online, no error, paper present)."""

    def __init__(self, name, folder, log):
        super().__init__(name, folder, log)
        self.raw = os.path.join(folder, name + ".prn")
        self.text = os.path.join(folder, name + ".txt")

    def feed(self, data, now):
        with open(self.raw, "ab") as f:
            f.write(data)
        self.buf += data
        out = []
        while self.buf:
            size, text = self.step(bytes(self.buf))
            if not size:
                break
            del self.buf[:size]
            out.append(text)
        with open(self.text, "a", encoding="utf-8") as f:
            f.write("".join(out))

    def step(self, b):
        """Bytes taken from the front of b and what they read as; 0 while incomplete."""
        c = b[0]
        if c in LEADS:
            return self.command(b)
        if c >= 0x81:
            return (2, b[:2].decode("cp950", "replace")) if len(b) > 1 else (0, "")
        if c == 0x0A or c == 0x09:
            return 1, chr(c)
        if c < 0x20:
            return 1, "" if c == 0x0D else "[%02X]" % c
        return 1, chr(c)

    def command(self, b):
        if len(b) < 3:
            return 0, ""
        lead, op, arg = b[0], b[1], b[2]
        name = "%s %s" % (LEADS[lead], chr(op) if 0x20 < op < 0x7F else "%02X" % op)
        if lead == 0x1D and op == 0x56:                      # GS V m [n]: cut
            return (4 if arg in (65, 66, 97, 98) else 3), CUT
        if lead == 0x1D and op == 0x6B:                      # GS k m: barcode
            if arg <= 6:
                end = b.find(b"\0", 3)
                return (end + 1, "[barcode %s]" % b[3:end].decode("latin-1")) if end > 0 else (0, "")
            if len(b) < 4 or len(b) < 4 + b[3]:
                return 0, ""
            return 4 + b[3], "[barcode %s]" % b[4:4 + b[3]].decode("latin-1")
        if lead == 0x1D and op == 0x28:                      # GS ( fn pL pH ...
            size = 5 + b[3] + 256 * b[4] if len(b) > 4 else len(b) + 1
            return (size, "[%s %d]" % (name, arg)) if len(b) >= size else (0, "")
        if lead == 0x10 and op == 0x04:                      # DLE EOT n: status
            self.send(b"\x12")
            return 3, "[status %d]" % arg
        size = 2 + ARGS[lead].get(op, 1)
        if len(b) < size:
            return 0, ""
        if lead == 0x1B and op == 0x40:
            return size, "[init]"
        return size, "[%s]" % " ".join([name] + [str(x) for x in b[2:size]])


def main():
    folder = os.path.abspath(sys.argv[1] if len(sys.argv) > 1 else ".")
    log = open(os.path.join(folder, "devices.log"), "w", buffering=1)
    cash = Cash(os.path.join(folder, "devices.txt"))
    acceptor = NoteAcceptor("COM1", folder, log, cash)
    ports = [acceptor, Printer("COM2", folder, log), Printer("COM3", folder, log),
             Dispenser("COM5", folder, log, cash), CoinUnit("COM6", folder, log, cash, acceptor)]
    by_fd = {p.fd: p for p in ports}
    poller = select.poll()
    for p in ports:
        poller.register(p.fd, select.POLLIN)
    if stat.S_ISFIFO(os.fstat(0).st_mode):
        poller.register(0, select.POLLIN)
    signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
    try:
        while True:
            events = poller.poll(20)
            now = time.monotonic()
            idle = True
            for fd, ev in events:
                if fd == 0:
                    if not os.read(0, 4096):
                        return
                    continue
                port = by_fd[fd]
                try:
                    data = os.read(fd, 4096) if ev & select.POLLIN else b""
                except OSError:
                    data = b""
                if data:
                    port.is_open, idle = True, False
                    port.received(data, now)
                elif port.is_open:                           # the program closed the port
                    port.is_open = False
                    port.closed()
            for p in ports:
                p.tick(now)
            if events and idle:
                time.sleep(0.02)
    except KeyboardInterrupt:
        pass
    finally:
        for p in ports:
            if os.path.islink(p.link):
                os.remove(p.link)


if __name__ == "__main__":
    main()
