#!/usr/bin/env python3
# Meter stand-in: it stands in for the physical optical power meter / loss tester at the far end
# of the driver's serial line (9600 baud). It opens a pseudo-terminal, and answers the driver's
# packet protocol on it, every answer computed from a meter description file (JSON) and from
# the commands received.
#
#   python3 meter.py DESCRIPTION.json [--link PATH]
#
# Prints "meter stand-in ready on /dev/pts/N" (plus " (linked as PATH)" with --link, which makes
# PATH a symlink to the device) and serves until SIGTERM or SIGINT.
#
# Description fields (see sample-meter.json and sample-meter-2000.json; a missing value is 0):
#   instrument_type (1 meter, 4 loss tester), serial_number, firmware (>= 2000: 2000-series
#   commands and memory), display_type (0/1), return_loss_supported, wavelengths (nm),
#   current_wavelength (nm), power / reference / return_loss (dBm, dB; a number, or a list with
#   one value per wavelength), relative_mode, hold, tone_hz (0 = no tone), autotest_one_way,
#   autotest_two_way, two_way_master, remote_serial_number,
#   one_way: autotest readings {wavelength, remote_serial, source_power, reading, reference};
#     a query more than 0.5 s after the previous one gets the next entry,
#   two_way: entry k answers device id k+1 (id 0: the current device) {wavelength, local, remote},
#     local and remote each {source_power, reference, rl_offset, reading, return_loss},
#   source_devices (nm), current_device (1-based, 0 = none),
#   clock ("YYYY-MM-DD HH:MM:SS", firmware >= 2000, absent = this host's clock),
#   id_tags (firmware >= 2000, slot k+1: "ABCD123" = 4 characters and a number), id_tag_index,
#   memory: cells {type, values, remote_serial, modulation, bimaster, date, time, tag}; type 0
#     (or null) empty, 1 source, 2 meter, 3 return loss, 4 one-way one wavelength, 5 one-way,
#     6 two-way; values: one dict per wavelength (at most 4) {wavelength, source_power, reading,
#     reference, return_loss, rl_offset}, for type 6 {wavelength, local: {...}, remote: {...}};
#     date "YYYY-MM-DD", time "HH:MM" and tag "ABCD12" (number 0-255) for firmware >= 2000,
#     whose memory holds types 2 and 5 only.
# Values are sent in hundredths. A command the current group does not know gets the
# acknowledge byte only, so the driver's read times out and it carries on with a default value.

import argparse, datetime, json, os, select, signal, sys, time, tty

EE_START = 0x100            # first memory cell in the EEPROM image (firmware < 2000)
SIZES = {1: 6, 2: 8, 3: 10, 4: 12}
FIELDS = ('source_power', 'reference', 'reading', 'return_loss', 'rl_offset')


def ck(b):
    return 0xFF - (sum(b) & 0xFF)


def wl_code(nm):
    """Wavelength as (code, add-on): nm = 600 + 5 * code + add-on."""
    d = int(round(nm)) - 600
    if not 0 <= d <= 5 * 255 + 4:
        return 0, 7         # decodes as wavelength 0
    return d // 5, d % 5


def ss(v):
    """SpecialSigned: sign in bit 7 of hi, whole units in its low 7 bits, hundredths in lo."""
    u = min(round(abs(v) * 100), 9999)
    return (u // 100) | (0x80 if v < 0 and u else 0), u % 100


def ss_value(hi, lo):
    v = (hi & 0x7F) + lo / 100
    return -v if hi & 0x80 else v


def modfix(v):
    """ModFix: 14-bit magnitude in hundredths, sign in bit 14."""
    u = min(round(abs(v) * 100), 0x3FFF) | (0x4000 if v < 0 else 0)
    return u >> 8, u & 0xFF


def le16(v):
    u = round(v * 100) & 0xFFFF
    return u & 0xFF, u >> 8


def tag_codes(s):
    """"ABCD12" -> four 6-bit character codes and the number."""
    s = (s or '').ljust(4)
    codes = [int(c) if c.isdigit() else ord(c) - 55 if 'A' <= c <= 'Z' else 36 if c == ' ' else 37
             for c in s[:4]]
    return codes, int(s[4:] or 0)


def one(*r):
    return [list(r)]


def train(buf):
    """Reply packets whose data bytes the driver stores at buf[4i..4i+2]."""
    return [buf[i:i + 3] for i in range(0, len(buf), 4)]


def ee_train(data):
    """Reply packets whose data bytes the driver stores contiguously, 3 per packet."""
    data = bytes(data) + bytes(-len(data) % 3)
    return [list(data[i:i + 3]) for i in range(0, len(data), 3)]


def eeprom_cell(c):
    """A memory cell as netMemCell.TransferMemCell reads it (firmware < 2000)."""
    t = (c or {}).get('type', 0)
    if not t:
        return bytearray(1)                     # header bit 2 clear: empty
    vals = c.get('values') or [{}]
    n = len(vals)
    b = bytearray(SIZES.get(t, 5 + (7 if t == 5 else 23) * n))
    b[0] = 4 | t << 5 | (n - 1 if t >= 5 else 0) | (0x10 if t == 6 and c.get('bimaster') else 0)
    for i, v in enumerate(vals):
        code, add = wl_code(v.get('wavelength', 0))
        b[1 + i // 2] |= add << 4 * (i % 2)
        if t <= 3:
            b[3] = code
            b[4:6] = modfix(v.get(('source_power', 'reading', 'return_loss')[t - 1], 0))
            if t > 1:
                b[6:8] = ss(v.get(('reference', 'rl_offset')[t - 2], 0))
        elif t <= 5:
            o = 7 * i
            b[5 + o] = code
            b[6 + o:8 + o] = ss(v.get('source_power', 0))
            b[8 + o:10 + o] = modfix(v.get('reading', 0))
            b[10 + o:12 + o] = ss(v.get('reference', 0))
        else:
            o = 23 * i
            b[5 + o] = code
            # Each field is two SpecialSigned pairs: remote first unless the BiMaster bit is set.
            pair = (v.get('local', {}), v.get('remote', {}))
            first, second = pair if c.get('bimaster') else pair[::-1]
            for k, f in enumerate(FIELDS):
                p = 6 + 4 * k + o
                b[p:p + 2] = ss(first.get(f, 0))
                b[p + 2:p + 4] = ss(second.get(f, 0))
    if t == 1 and c.get('modulation'):
        b[4] |= 0x80
    if t >= 4:
        b[3:5] = divmod(c.get('remote_serial', 0), 256)
    return b


def stream2000(c):
    """A memory cell as netMemCell.TransferMem2000Cell reads it (firmware >= 2000)."""
    t = (c or {}).get('type', 0)
    if not t:
        return bytes([0x0F, 1, 0x10])           # flag 0x10: nothing stored
    if t not in (2, 5):
        sys.exit('firmware >= 2000 memory holds types 2 and 5 only')
    vals = c.get('values') or [{}]
    s = bytearray(19 if t == 2 else 45)
    s[0], s[2] = 0x0F, 0 if t == 2 else 4 | (len(vals) - 1)
    y, mo, d = map(int, c.get('date', '2000-01-01').split('-'))
    h, mi = map(int, c.get('time', '0:0').split(':'))
    y -= 2000
    s[3], s[4] = (y & 3) << 6, mo << 4 | (y >> 2 & 0xF)
    s[5], s[6] = (d & 0x1F) | (h & 7) << 5, (h >> 3 & 3) | (mi & 0x3F) << 2
    (c0, c1, c2, c3), num = tag_codes(c.get('tag'))
    s[7], s[8] = (c0 & 3) << 6, (c0 >> 2) | (c1 & 0xF) << 4
    s[9], s[10], s[11] = (c1 >> 4) | c2 << 2, c3 | (num & 3) << 6, num >> 2 & 0x3F
    wls = [int(round(v.get('wavelength', 0))) for v in vals] + [0] * 3
    # Wavelengths 1 and 2 are 11-bit fields packed over bytes 12-14; 3 and 4 are 16-bit.
    s[12], s[13] = wls[0] & 0xFF, (wls[0] >> 8) & 7 | ((wls[1] & 31) << 3 if t == 5 else 0)
    if t == 5:
        s[14] = wls[1] >> 5 & 0x3F
        s[21:23] = divmod(c.get('remote_serial', 0), 256)[::-1]
        s[29:31], s[37:39] = (wls[2] & 0xFF, wls[2] >> 8), (wls[3] & 0xFF, wls[3] >> 8)
    for v, (pwr, ref, nom) in zip(vals, ((15, 17, 19), (25, 27, 23), (33, 35, 31), (41, 43, 39))):
        s[pwr:pwr + 2], s[ref:ref + 2] = le16(v.get('reading', 0)), le16(v.get('reference', 0))
        if t == 5:
            s[nom:nom + 2] = le16(v.get('source_power', 0))
    s += bytes(-len(s) % 3)
    s[1] = len(s) // 3
    return s


class Meter:
    def __init__(self, d):
        self.d, self.group = d, 0
        self.fw = d.get('firmware', 0)
        self.wls = d.get('wavelengths') or [0]
        self.cur = self.wls.index(d['current_wavelength']) if 'current_wavelength' in d else 0
        r = d.get('reference', 0)
        self.ref = list(r) if isinstance(r, list) else [r] * len(self.wls)
        self.rel, self.hold = bool(d.get('relative_mode')), bool(d.get('hold'))
        self.device = d.get('current_device', 0)
        self.one_way, self.ow_idx, self.ow_time = d.get('one_way') or [], -1, 0.0
        self.seq = 0
        self.clock = datetime.timedelta()
        if d.get('clock'):
            self.clock = datetime.datetime.fromisoformat(d['clock']) - datetime.datetime.now()
        self.pending = {}
        self.tags = [tag_codes(s) for s in d.get('id_tags', [])]
        self.tags += [tag_codes('')] * (20 - len(self.tags))
        self.tag_index, self.new_tag = d.get('id_tag_index', 0), [[36] * 4, 0]
        self.cells = d.get('memory') or []
        self.cell_size, self.ee, self.ee_ptr = 0, bytearray(EE_START), 0
        if self.fw < 2000:
            data = [eeprom_cell(c) for c in self.cells]
            self.cell_size = max([len(b) for b in data] + [6])
            for b in data:
                self.ee += b.ljust(self.cell_size, b'\0')
        self.ee[19:21] = divmod(EE_START, 256)
        self.ee += bytes(100)

    def per_wl(self, key):
        v = self.d.get(key, 0)
        return v[self.cur] if isinstance(v, list) else v

    def status(self):
        d = self.d
        return (bool(d.get('autotest_one_way')) | bool(d.get('tone_hz')) << 1
                | bool(d.get('autotest_two_way')) << 2 | bool(d.get('two_way_master')) << 3
                | self.hold << 4)

    def handle(self, pkt):
        """Answer one 4-byte packet: the acknowledge byte, then any reply packets."""
        if pkt[3] != ck(pkt[:3]):
            return b''
        c, x, y = pkt[:3]
        if (c, x, y) == (0, 0, 0):
            self.group, reply = 0, None
        elif (c, x, y) == (0, 0, 1):
            reply = one(0, self.status(), self.group)
        elif self.group == 0:
            if x == y == 0:
                self.group = c
            reply = None
        else:
            handler = getattr(self, 'group%d' % self.group, None)
            reply = handler(c, x, y) if handler else None
        out = bytearray([pkt[3]])
        for p in reply or []:
            out += bytes(p) + bytes([ck(p)])
        return bytes(out)

    def wavelength(self, nm, c):
        code, add = wl_code(nm)
        return one(c, add, code)

    def wavelength_cmds(self, c, x, y):     # shared by groups 7 and 10
        n = len(self.wls)
        if c == 7:
            return self.wavelength(self.wls[self.cur] if y == 0 else
                                   self.wls[y - 1] if y <= n else 0, c)
        if c == 6:
            self.cur = min(range(n), key=lambda i: abs(self.wls[i] - (600 + 5 * y)))
        if c == 8:
            self.cur = (self.cur + (1 if y else -1)) % n

    def group6(self, c, x, y):
        d = self.d
        if c == 6:
            return one(c, 0, d.get('instrument_type', 0))
        if c == 5:
            return one(c, 0x10 if d.get('display_type') else 0,
                       0x08 if d.get('return_loss_supported') else 0)
        if c == 0x0C:
            return one(c, self.fw >> 8 & 0xFF, self.fw & 0xFF)
        if c == 0x0A:
            return one(c, *divmod(d.get('serial_number', 0), 256))
        if c == 9:
            self.ee_ptr = x << 8 | y
            return one(c, 0, self.ee[self.ee_ptr] if self.ee_ptr < len(self.ee) else 0)
        if c == 0x0D and self.fw >= 0x203:
            # The train continues from the address of the last command 9: its first data byte
            # is the cell header the driver has just read, which lands again at Spaces(0).
            data = self.ee[self.ee_ptr:self.ee_ptr + 3 * x].ljust(3 * x, b'\0')
            self.ee_ptr += 3 * x
            return ee_train(data)
        if self.fw < 2000:
            return None
        if c in (0x10, 0x11, 0x12):
            names = {0x10: ('minute', 'second'), 0x11: ('hour', 'day'), 0x12: ('month', 'year')}
            self.pending.update(zip(names[c], (x, y + 2000 if c == 0x12 else y)))
            try:        # a field set that makes no date yet waits for the rest
                now = datetime.datetime.now()
                self.clock = (now + self.clock).replace(**self.pending) - now
                self.pending = {}
            except ValueError:
                pass
        if c == 0x0F and y <= 2:
            t = datetime.datetime.now() + self.clock
            return one(c, *[(t.second, t.minute), (t.hour, t.day), (t.month, t.year - 2000)][y])

    def group7(self, c, x, y):
        d = self.d
        if c == 5:
            return one(c, 0, len(self.wls))
        if c in (6, 7, 8):
            return self.wavelength_cmds(c, x, y)
        if c == 0x10:
            return one(c, *ss(self.per_wl('power')))
        if c == 0x0B:
            self.ref[self.cur] = ss_value(x, y)
        if c == 0x0C:
            return one(c, *ss(self.ref[self.cur]))
        if c == 0x0A:
            return one(c, 0, int(self.rel))
        if c == 9:
            self.rel = y != 0
        if c == 4:
            self.hold = y != 0
        if c == 0x0F:
            t = '%04d' % min(int(d.get('tone_hz', 0)), 9999)
            return one(c, int(t[:2], 16), int(t[2:], 16))
        if c == 0x12:
            return one(c, *divmod(d.get('remote_serial_number', 0), 256))
        if c == 0x11:
            return train(self.one_way_block())
        if c in (0x13, 0x14, 0x15):
            return train(self.two_way_block(c, y))

    def one_way_block(self):
        b = bytearray(16)
        if not self.one_way:
            return b                            # byte 1 is not 4: no autotest data
        now = time.monotonic()
        if now - self.ow_time > 0.5:            # a new poll: the next reading
            self.ow_idx = (self.ow_idx + 1) % len(self.one_way)
        self.ow_time = now
        e = self.one_way[self.ow_idx]
        code, add = wl_code(e.get('wavelength', 0))
        b[1], b[2], b[4] = 4, add, code
        b[5:7] = divmod(e.get('remote_serial', 0), 256)
        b[8:10] = modfix(e.get('source_power', 0))
        b[10], b[12] = ss(e.get('reading', 0))
        b[13:15] = ss(e.get('reference', 0))
        return b

    def two_way_block(self, c, wid):
        entries = self.d.get('two_way') or []
        k = (wid or self.device or 1) - 1
        e = entries[k] if 0 <= k < len(entries) else None
        master = bool(self.d.get('two_way_master'))
        if c == 0x14:
            b = bytearray(16)
            self.seq = self.seq % 255 + 1       # a new reading on every query
            if e is None:
                return b                        # byte 1 is not 4: no data
            loc, rem = e.get('local', {}), e.get('remote', {})
            a, z = (rem, loc) if master else (loc, rem)     # a: bytes 4/5, z: bytes 6/8
            b[1], b[2] = 4, self.seq
            b[4:6] = ss(a.get('reading', 0))
            b[6], b[8] = ss(z.get('reading', 0))
            b[9:11] = ss((loc if master else rem).get('return_loss', 0))
            b[12:14] = ss((rem if master else loc).get('return_loss', 0))
            return b
        b = bytearray(20)
        if e is None:
            b[1] = 7                            # add-on > 4: rejected
            return b
        b[2], b[1] = wl_code(e.get('wavelength', 0))
        loc, rem = e.get('local', {}), e.get('remote', {})
        for o, v in ((0, loc if master else rem), (8, rem if master else loc)):
            b[4 + o:6 + o] = ss(v.get('source_power', 0))
            b[6 + o], b[8 + o] = ss(v.get('reference', 0))
            b[9 + o:11 + o] = ss(v.get('rl_offset', 0))
        return b

    def group8(self, c, x, y):
        devs = self.d.get('source_devices') or []
        if c == 6:
            return one(c, len(devs), 0)
        if c == 7:
            i = y - 1 if self.fw < 420 else y
            return self.wavelength(devs[i] if 0 <= i < len(devs) else 0, c)
        if c == 0x0D:
            return one(c, 0, self.device)
        if c == 0x0C:
            self.device = y

    def group9(self, c, x, y):
        if c == 0x0A:
            # A meter with no memory cells has no memory data to count: it acknowledges only.
            return one(c, *divmod(len(self.cells) - 1, 256)) if self.cells else None
        if c == 7:
            return one(c, 0, self.cell_size)
        if self.fw < 2000:
            return None
        if c == 0x0F:
            i = x << 8 | y
            return ee_train(stream2000(self.cells[i] if i < len(self.cells) else None))
        if c == 0x10:
            return one(c, 0, self.tag_index)
        if c == 0x11:
            self.tag_index = y
        if c == 0x12:
            (c0, c1, c2, c3), num = self.tags[y] if y < 20 else tag_codes('')
            # The driver reads the characters from bytes 2, 3, 4 and 5 of its buffer, byte 3
            # being the first packet's checksum; the second character goes in byte 6.
            return train([num >> 8, num & 0xFF, c0, 0, c2, c3, c1])
        if c == 0x13:
            self.new_tag[1] = x << 8 | y
        if c in (0x14, 0x15):
            self.new_tag[0][2 * (c - 0x14):2 * (c - 0x14) + 2] = [x, y]
        if c == 0x18 and y < 20:
            self.tags[y] = (list(self.new_tag[0]), self.new_tag[1])

    def group10(self, c, x, y):
        if c == 0x0A:
            return one(c, *ss(self.per_wl('return_loss')))
        if c in (6, 7, 8):
            return self.wavelength_cmds(c, x, y)


def serve(fd, meter):
    buf = b''
    while True:
        if not select.select([fd], [], [], 0.2)[0]:
            buf = b''       # a packet arrives in one piece: drop a stray partial one
            continue
        buf += os.read(fd, 256)
        while len(buf) >= 4:
            out = meter.handle(buf[:4])
            buf = buf[4:]
            if out:
                os.write(fd, out)


def main():
    ap = argparse.ArgumentParser(description='Serve a simulated meter on a pseudo-terminal.')
    ap.add_argument('description')
    ap.add_argument('--link')
    a = ap.parse_args()
    with open(a.description) as f:
        meter = Meter(json.load(f))
    master, slave = os.openpty()    # the slave stays open, so the master never sees EIO
    tty.setraw(slave)
    name = os.ttyname(slave)
    if a.link:
        if os.path.islink(a.link):
            os.remove(a.link)
        os.symlink(name, a.link)
    signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
    signal.signal(signal.SIGINT, lambda *_: sys.exit(0))
    print('meter stand-in ready on %s%s' % (name, ' (linked as %s)' % a.link if a.link else ''),
          flush=True)
    try:
        serve(master, meter)
    finally:
        if a.link and os.path.islink(a.link) and os.readlink(a.link) == name:
            os.remove(a.link)


if __name__ == '__main__':
    main()
