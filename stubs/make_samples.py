#!/usr/bin/env python3
"""Makes stubs/samples: sign drawings in the AutoCAD stand-in's format (a header whose address at
byte 0x0D points to a preview section with a BMP or PNG, then the entities as text lines), the
folders' CSV files and a sign list for Form1. Run from stubs/: python3 make_samples.py"""
import os, struct, zlib

SENTINEL = bytes(range(16))
END_SENTINEL = bytes(range(16, 32))
COLOURS = {"A": (220, 30, 30), "B": (30, 60, 200), "C": (40, 140, 60), "H": (240, 240, 240),
           "K": (240, 160, 20), "O": (120, 120, 120)}

def pixels(colour, size=16):
    # A coloured square with a dark frame, rows top to bottom.
    return [[(20, 20, 20) if x in (0, size - 1) or y in (0, size - 1) else colour
             for x in range(size)] for y in range(size)]

def bmp(rows):
    h, w = len(rows), len(rows[0])
    data = b"".join(bytes(c for p in row for c in p[::-1]) for row in reversed(rows))
    return struct.pack("<IiiHHIIiiII", 40, w, h, 1, 24, 0, len(data), 0, 0, 0, 0) + data

def png(rows):
    h, w = len(rows), len(rows[0])
    raw = b"".join(b"\0" + bytes(c for p in row for c in p) for row in rows)
    chunk = lambda t, d: struct.pack(">I", len(d)) + t + d + struct.pack(">I", zlib.crc32(t + d))
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", w, h, 8, 2, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(raw)) + chunk(b"IEND", b""))

def drawing(code, image, kind):
    header = b"AC1018" + bytes(7)
    address = len(header) + 4
    start = address + 16 + 4 + 1 + 9
    body = bytes([1]) + struct.pack("<BII", kind, start, len(image)) + image
    section = SENTINEL + struct.pack("<I", len(body)) + body + END_SENTINEL
    text = "\n".join([
        "HATCH 7 -10,-10 10,-10 10,10 -10,10",
        "HATCH 10 -8,-8 8,-8 8,8 -8,8",
        "HATCH 1 -2,-2 2,-2 2,2 -2,2",
        "PLINE -10,-10 10,-10 10,10 -10,10 -10,-10",
        "LINE 0,-10 0,-25",
        "ATTDEF 0,-28 OZNAKA " + code,
        "ATTDEF 0,-32 OPIS znak " + code,
    ]) + "\n"
    return header + struct.pack("<I", address) + section + text.encode()

SIGNS = {
    "A_ZNAKOVI": ["A01,900,1200,", "A02,900,1200$5,", "A03,600,,"],
    "B_ZNAKOVI": ["B01,600,,", "B02,900,,1$25"],
    "C_ZNAKOVI": ["C01,600,600,", "C02,900,900,"],
    "H_ZNAKOVI": ["H01,5000,3,", "H02,3000,12,"],
    "K_ZNAKOVI": ["K01,1000,200,", "K02,2000,,"],
    "OSTALO": ["O01", "O02"],
}
root = os.path.join(os.path.dirname(os.path.abspath(__file__)), "samples")
for folder, lines in SIGNS.items():
    os.makedirs(os.path.join(root, folder), exist_ok=True)
    for i, line in enumerate(lines):
        code = line.split(",")[0]
        rows = pixels(COLOURS[code[0]])
        image, kind = (png(rows), 6) if i % 2 else (bmp(rows), 2)
        with open(os.path.join(root, folder, "PZ_" + code + ".dwg"), "wb") as f:
            f.write(drawing(code, image, kind))
    if folder != "OSTALO":
        with open(os.path.join(root, folder, folder + ".csv"), "w") as f:
            f.write("\n".join(lines) + "\n")
with open(os.path.join(root, "popis_znakova.csv"), "w") as f:
    f.write("20,A01,Desno,U smjeru\n60,A02,Lijevo,Suprotno\n130,A03,Desno,Prikljucak\n")
