#!/usr/bin/env python3
"""Stand-in for a braille device (Pronto/Vario) reached over Bluetooth by the braille monitor: listens on
127.0.0.1:PORT (the port= of its address in BtDevices.txt) and, while a host is connected, sends what a
script tells it in the device's ESC-framed protocol (ESC type data; an ESC inside data is doubled).
Script: SCRIPT (default /Temp/brailledevice.txt); lines appended after the start are run in order:
  cells N            cell count                  id TEXT / serial TEXT   device id (16) / serial (8)
  keys B1 B3 ...     braille keys B0..B9 pressed release             all braille keys released
  display D1 D2 ...  display keys (none: released)
  joystick up|left|down|right|press|release      sensor N            sensor key N (0: released)
  dots 125 13 ...    cells shown (dot numbers per cell, 0 = blank)    text STRING
  wait MS            pause                       close               drop the link
Usage: braille_device.py PORT [SCRIPT]"""
import os, socket, sys, time

ESC = 0x1B


def frame(kind, data, double=True):
    out = bytearray([ESC, kind])
    for b in data:
        out.append(b)
        if b == ESC and double:
            out.append(ESC)
    return bytes(out)


def encode(line):
    w = line.split()
    cmd, args = w[0].lower(), w[1:]
    if cmd == 'cells':
        return frame(0x01, [int(args[0])], double=False)
    if cmd in ('id', 'serial'):
        n = 16 if cmd == 'id' else 8
        text = ' '.join(args).encode('ascii', 'replace')[:n].ljust(n, b'\0')
        return frame(0x84 if cmd == 'id' else 0x8A, text)
    if cmd in ('keys', 'release'):
        b0 = b1 = 0
        for k in args:
            n = int(k[1:])
            if n == 9: b0 |= 1
            elif n == 0: b0 |= 2
            else: b1 |= 1 << (n - 1)
        return frame(0x33, [b0, b1])
    if cmd == 'display':
        v = 0
        for k in args:
            if k.lower() != 'none': v |= 1 << (int(k[1:]) - 1)
        return frame(0x24, [v])
    if cmd == 'joystick':
        v = {'up': 1, 'left': 2, 'down': 4, 'right': 8, 'press': 16, 'release': 0}[args[0].lower()]
        return frame(0x34, [v])
    if cmd == 'sensor':
        return frame(0x27, [int(args[0])])
    if cmd in ('dots', 'text'):
        if cmd == 'dots':
            data = [sum(1 << (int(d) - 1) for d in cell if d != '0') for cell in args]
        else:
            data = list(' '.join(args).encode('latin-1', 'replace'))
        n = len(data)
        return frame(0x03 if cmd == 'dots' else 0x02, [n >> 8, n & 0xFF] + data)
    raise ValueError(line)


def follow(path, pos):
    """Returns the complete new lines of the script and the new position."""
    try:
        with open(path, 'rb') as f:
            f.seek(0, 2)
            size = f.tell()
            if pos < 0 or size < pos:
                return [], size if pos < 0 else 0
            f.seek(pos)
            text = f.read().decode('utf-8', 'replace')
    except OSError:
        return [], 0
    end = text.rfind('\n')
    if end < 0:
        return [], pos
    return text[:end].split('\n'), pos + len(text[:end + 1].encode('utf-8'))


def main():
    port = int(sys.argv[1])
    script = sys.argv[2] if len(sys.argv) > 2 else '/Temp/brailledevice.txt'
    srv = socket.socket()
    srv.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    srv.bind(('127.0.0.1', port))
    srv.listen(1)
    pos = -1 if os.path.exists(script) else 0
    while True:
        conn, _ = srv.accept()
        print('host connected', flush=True)
        try:
            while True:
                lines, pos = follow(script, pos)
                for line in lines:
                    line = line.strip()
                    if not line or line.startswith('#'):
                        continue
                    if line.lower().startswith('wait'):
                        time.sleep(int(line.split()[1]) / 1000)
                    elif line.lower() == 'close':
                        raise ConnectionResetError
                    else:
                        try:
                            data = encode(line)
                        except (ValueError, IndexError, KeyError):
                            print('?', line, flush=True)
                            continue
                        conn.sendall(data)
                time.sleep(0.05)
        except OSError as e:
            print('link closed', e, flush=True)
        finally:
            conn.close()


if __name__ == '__main__':
    main()
