#!/usr/bin/env python3
"""Stand-in for the device: plays it on a pseudo-terminal linked under a port name.

Usage: device.py PORT NAME FIRMWARE [BOOTLOADER_PORT [DELAY]]
It answers the line "iID" with NAME and "iFW" with FIRMWARE, with no line ending. A program that
opens PORT at 1200 baud and closes it resets it into its AVR109 bootloader on BOOTLOADER_PORT
(/dev/ttyACM0 if not given), DELAY seconds later (none if not given), which keeps a 32 KiB flash;
on E it leaves the bootloader, prints the flash bytes that were written, and ends."""
import os
import pty
import sys
import termios
import time
import tty


def open_port(link):
    master, slave = pty.openpty()
    tty.setraw(slave)
    if os.path.lexists(link):
        os.remove(link)
    os.symlink(os.ttyname(slave), link)
    os.close(slave)
    return master


def read(master, count):
    """Waits for up to count bytes; returns None when the program has closed the port."""
    try:
        return os.read(master, count)
    except OSError:
        time.sleep(0.05)
        return None


def device(link, name, firmware):
    master = open_port(link)
    line = b""
    while True:
        data = read(master, 256)
        if data is None:
            if termios.tcgetattr(master)[5] == termios.B1200:
                break
            continue
        line += data
        while b"\n" in line:
            command, line = line.split(b"\n", 1)
            command = command.strip()
            if command == b"iID":
                os.write(master, name.encode())
            elif command == b"iFW":
                os.write(master, firmware.encode())
    os.remove(link)
    os.close(master)


REPLIES = {b"S": b"AVRBOOT", b"V": b"10", b"v": b"10", b"p": b"S", b"a": b"Y", b"b": b"Y\x00\x80",
           b"t": b"\x44\x00", b"s": b"\x87\x95\x1e"}


def bootloader(link):
    master = open_port(link)
    flash = bytearray(b"\xff" * 32768)
    address, low, high = 0, len(flash), 0

    def get(count):
        data = b""
        while len(data) < count:
            data += read(master, count - len(data)) or b""
        return data

    while True:
        command = get(1)
        reply = REPLIES.get(command, b"\r")
        if command == b"\x1b":
            continue
        elif command == b"g":
            size = int.from_bytes(get(2), "big")
            get(1)
            reply = bytes(flash[address * 2:address * 2 + size])
            address += size // 2
        elif command == b"T":
            get(1)
        elif command == b"A":
            address = int.from_bytes(get(2), "big")
        elif command == b"B":
            size = int.from_bytes(get(2), "big")
            get(1)
            flash[address * 2:address * 2 + size] = get(size)
            low, high = min(low, address * 2), max(high, address * 2 + size)
            address += size // 2
        elif command == b"e":
            flash[:] = b"\xff" * len(flash)
        elif command not in REPLIES and command not in b"PLE":
            reply = b"?"
        os.write(master, reply)
        if command == b"E":
            print("flash %04X: %s" % (low, flash[low:high].hex().upper()), flush=True)
            return


if __name__ == "__main__":
    device(*sys.argv[1:4])
    time.sleep(float(sys.argv[5]) if len(sys.argv) > 5 else 0)
    bootloader(sys.argv[4] if len(sys.argv) > 4 else "/dev/ttyACM0")
