#!/usr/bin/env python3
"""Writes the map editor's blank placeholder graphics beside this file: every file that the
built-in rules open (Graphics.cs LandscapeGraphics.Default, RulesCode.cs and Graphics.cs *Rules.Default),
the tool box icon and the animation editor's preview backgrounds, in the case the code spells them.
Each picture is a plain flat shape so that the layers can be told apart on the map; the output is the
same on every run.

Packages (.Gfx_*, Unknown.zip) are zip files of GIF entries, written column by column as
CreatePackage writes them and CCanvas.SetPictureFile reads them. To add a file, add a row to the
table of its kind below and run: python3 src/BELLERO/placeholder_gfx.py
"""
import os
import struct
import zipfile

HERE = os.path.dirname(os.path.abspath(__file__))
SET = "GFX/Terrain/_DefaultSet/"

# Terrain letters of the background file names, coloured as CSquare.GlobalViewColor shows them.
TERRAIN = {"G": (154, 205, 50), "D": (238, 232, 170), "P": (244, 164, 96), "T": (240, 255, 255),
           "C": (135, 206, 235), "S": (100, 149, 237), "O": (0, 0, 205)}
BACKGROUNDS = ["WCSO", "WOOO", "WSSS", "XDGC", "XDGP", "XDPC", "XGGC", "XPGC", "XTGC"]

# Relief and vegetation packages: name, entry height, colour, height of the peak above the base.
HILL, MOUNTAIN, HIGH, VOLCANO = (128, 128, 0), (160, 160, 160), (250, 250, 250), (205, 38, 38)
RELIEF = [(n, 72, HILL, 28) for n in [
    "hills_grassland", "hills_tundra", "hills_desert", "hills_Plain", "hills_grassland_forest",
    "hills_grassland_Pineforest", "hills_grassland_Jungle", "hills_plain_forest",
    "hills_plain_PineForest", "hills_tundra_forest", "hills_tundra_PineForest"]]
RELIEF += [(n, 88, MOUNTAIN, 52) for n in [
    "mountains_grassland", "mountains_Plain", "mountains_tundra", "mountains_desert",
    "mountains_grassland_forest", "mountains_grassland_jungle", "mountains_Plain_forest",
    "mountains_tundra_forest"]]
RELIEF += [(n, 88, HIGH, 60) for n in [
    "highMountains_Grassland", "highMountains_Plain", "highMountains_Tundra", "highMountains_Desert"]]
RELIEF += [(n, 88, VOLCANO, 52) for n in [
    "Volcanos_Grassland", "Volcanos_Snow", "Volcanos_Grassland_Forest", "Volcanos_Grassland_Jungle"]]
RELIEF += [(n, 88, c, 36) for n, c in [
    ("Grassland_Forest", (34, 139, 34)), ("Grassland_PineForest", (85, 107, 47)),
    ("Grassland_Jungle", (0, 100, 0)), ("Plain_Forest", (34, 139, 34)),
    ("Tundra_Forest", (34, 139, 34)), ("Tundra_PineForest", (85, 107, 47)),
    ("marsh", (0, 128, 128)), ("swamp", (95, 158, 160))]]
RELIEF_EXT = {72: ".Gfx_Hill", 88: ".Gfx_Mountain"}
VEGETATION = {"Grassland_Forest", "Grassland_PineForest", "Grassland_Jungle", "Plain_Forest",
              "Tundra_Forest", "Tundra_PineForest", "marsh", "swamp"}

RIVERS = [("River_Minor", (65, 105, 225), 3), ("River_Major", (0, 0, 139), 5),
          ("River_delta_Minor", (65, 105, 225), 3), ("River_delta_Major", (0, 0, 139), 5)]
FARMING = [("Level1", (218, 165, 32)), ("Level2", (189, 183, 107)), ("Level3", (107, 142, 35))]
ROADS = [("roads_minor", (139, 69, 19), 2), ("roads_medium", (105, 105, 105), 3),
         ("roads_major", (40, 40, 40), 4)]
FORTIFICATIONS = [("Wood", (139, 90, 43)), ("brick", (178, 34, 34)), ("stone", (128, 128, 128)),
                  ("modern", (211, 211, 211))]
BUILDINGS = [("Airbase", ["Level1", "Level2"], (192, 192, 192)), ("Harbour", ["Level1"], (70, 130, 180)),
             ("Colony", ["Level1", "Level2", "Level3", "Level4"], (255, 215, 0)),
             ("Fortress", ["Level1", "Level2", "Level3", "Level4"], (112, 128, 144)),
             ("Outpost", ["Level1", "Level2", "Level3", "Radar"], (205, 133, 63)),
             ("Mines", ["Level1", "Level2", "Level3"], (72, 61, 139)), ("Plateform", ["Level1"], (47, 79, 79))]
FOG = {0: (0, 0, 0), 1: (64, 64, 64)}  # Unknown, Unseen; Seen stays transparent
# Backgrounds of the animation editor's 300x300 preview (CAnimationEditor.comboBox1_SelectedIndexChanged).
BACKDROPS = {"grass": "G", "desert": "D", "plain": "P", "tundra": "T", "ocean": "O", "shallow": "C"}

# Directions from the centre of a 128x64 square to its corners and border middles.
TOWARDS = {"N": (64, 0), "NE": (96, 16), "E": (127, 32), "SE": (96, 48), "S": (64, 63),
           "SW": (32, 48), "W": (0, 32), "NW": (32, 16)}


class Picture:
    """An indexed picture; palette entry 0 is transparent."""

    def __init__(self, width, height):
        self.width, self.height = width, height
        self.pixels = bytearray(width * height)
        self.palette = [(0, 0, 0)]

    def index(self, rgb):
        if rgb not in self.palette[1:]:
            self.palette.append(rgb)
        return self.palette.index(rgb, 1)

    def plot(self, x, y, rgb):
        if 0 <= x < self.width and 0 <= y < self.height:
            self.pixels[y * self.width + x] = self.index(rgb)

    def diamond(self, top, corner_colour, inset=0):
        """Fills the 128x64 diamond whose top is at line top; corner_colour(left, top, right,
        bottom) gives the colour of a pixel from its nearest corner, or None for transparent."""
        for y in range(64):
            for x in range(128):
                u, v = (x + 0.5 - 64) / 64, (y + 0.5 - 32) / 32
                if abs(u) + abs(v) > 1 - inset:
                    continue
                rgb = corner_colour(u < -abs(v), v < -abs(u), u > abs(v), v > abs(u))
                if rgb is not None:
                    self.plot(x, top + y, rgb)

    def line(self, start, end, rgb, width):
        steps = max(abs(end[0] - start[0]), abs(end[1] - start[1]), 1)
        for i in range(steps + 1):
            x = start[0] + (end[0] - start[0]) * i // steps
            y = start[1] + (end[1] - start[1]) * i // steps
            for dx in range(width):
                for dy in range(width):
                    self.plot(x + dx - width // 2, y + dy - width // 2, rgb)

    def triangle(self, half, base, apex, rgb):
        """A peak centred on the square, half wide at its base line."""
        for y in range(apex, base + 1):
            for x in range(64 - half * (y - apex) // (base - apex), 64 + half * (y - apex) // (base - apex) + 1):
                self.plot(x, y, rgb)

    def gif(self):
        bits = max(2, (len(self.palette) - 1).bit_length())
        palette = self.palette + [(0, 0, 0)] * ((1 << bits) - len(self.palette))
        data = lzw(self.pixels, bits)
        blocks = b"".join(bytes([len(data[i:i + 255])]) + data[i:i + 255] for i in range(0, len(data), 255))
        return (b"GIF89a" + struct.pack("<HHBBB", self.width, self.height, 0x80 | (bits - 1) << 4 | (bits - 1), 0, 0)
                + bytes(c for rgb in palette for c in rgb)
                + b"\x21\xf9\x04\x01\x00\x00\x00\x00"  # entry 0 is transparent
                + b"\x2c" + struct.pack("<HHHHB", 0, 0, self.width, self.height, 0)
                + bytes([bits]) + blocks + b"\x00\x3b")


def lzw(pixels, min_size):
    """GIF's variable-length LZW, codes packed from the lowest bit."""
    clear, out = 1 << min_size, bytearray()
    state = {"acc": 0, "bits": 0}

    def emit(code, size):
        state["acc"] |= code << state["bits"]
        state["bits"] += size
        while state["bits"] >= 8:
            out.append(state["acc"] & 255)
            state["acc"] >>= 8
            state["bits"] -= 8

    size, following, table = min_size + 1, clear + 2, {}
    emit(clear, size)
    word = pixels[0]
    for pixel in pixels[1:]:
        if (word, pixel) in table:
            word = table[(word, pixel)]
            continue
        emit(word, size)
        if following < 4096:
            if following == 1 << size:
                size += 1
            table[(word, pixel)] = following
            following += 1
        else:
            emit(clear, size)
            size, following, table = min_size + 1, clear + 2, {}
        word = pixel
    emit(word, size)
    emit(clear + 1, size)
    if state["bits"]:
        out.append(state["acc"] & 255)
    return bytes(out)


def write(path, data):
    path = os.path.join(HERE, path)
    os.makedirs(os.path.dirname(path), exist_ok=True)
    with open(path, "wb") as f:
        f.write(data)


def package(path, columns, rows, draw):
    """A package of columns x rows entries, column by column; draw(column, row) gives a Picture."""
    target = os.path.join(HERE, path)
    os.makedirs(os.path.dirname(target), exist_ok=True)
    with zipfile.ZipFile(target, "w", zipfile.ZIP_DEFLATED) as archive:
        for column in range(columns):
            for row in range(rows):
                entry = zipfile.ZipInfo("%d_%d.gif" % (column, row), (2010, 1, 1, 0, 0, 0))
                entry.compress_type = zipfile.ZIP_DEFLATED
                archive.writestr(entry, draw(column, row).gif())


def digits_tile(colours):
    """A 9x9 sheet cell: column = 3*Left + Top, line = 3*Bottom + Right, each digit picking one of
    three colours for the corner of that neighbour (CBackgroundTile / CVisibilityTile.SelectSprite)."""
    def draw(column, row):
        picture = Picture(128, 64)
        left, top, bottom, right = column // 3, column % 3, row // 3, row % 3
        picture.diamond(0, lambda l, t, r, b: colours[left if l else top if t else right if r else bottom])
        return picture
    return draw


def bits_tile(height, rgb, width, names_line, names_column, top):
    """A cell whose line and column bits each draw a border from the centre of the square."""
    def draw(column, row):
        picture = Picture(128, height)
        for bit, name in enumerate(names_line):
            if row >> bit & 1:
                picture.line((64, top + 32), (TOWARDS[name][0], top + TOWARDS[name][1]), rgb, width)
        for bit, name in enumerate(names_column):
            if column >> bit & 1:
                picture.line((64, top + 32), (TOWARDS[name][0], top + TOWARDS[name][1]), rgb, width)
        return picture
    return draw


def main():
    for name in BACKGROUNDS:
        colours = [TERRAIN[letter] for letter in name[1:]]
        package(SET + "Background/%s.Gfx_Terrain" % name, 9, 9, digits_tile(colours))

    for name, height, rgb, peak in RELIEF:
        def relief(column, row, height=height, rgb=rgb, peak=peak, name=name):
            picture = Picture(128, height)
            picture.triangle(24 if name in VEGETATION else 40, height - 28, height - 28 - peak, rgb)
            return picture
        extension = ".Gfx_Vegetation" if name in VEGETATION else RELIEF_EXT[height]
        package(SET + "Relief_Vegetation/" + name + extension, 4, 4, relief)

    for name, rgb, width in RIVERS:  # line: SW (1) + SE (2), column: NW (1) + NE (2)
        package(SET + "Rivers/%s.Gfx_River" % name, 4, 4, bits_tile(64, rgb, width, ["SW", "SE"], ["NW", "NE"], 0))

    for level, rgb in FARMING:
        for terrain in ["Desert", "Grassland", "Plains"]:
            package(SET + "Farming/%s/%s.Gfx_Farming" % (level, terrain), 4, 4,
                    lambda column, row, rgb=rgb: farm(rgb))

    for name, rgb, width in ROADS:  # CRoadTile.SelectTileRoad: line N, NE, E, SE; column S, SW, W, NW
        package(SET + "Roads/%s.Gfx_Road" % name, 16, 16,
                bits_tile(64, rgb, width, ["N", "NE", "E", "SE"], ["S", "SW", "W", "NW"], 0))

    for name, rgb in FORTIFICATIONS:  # rows NW, NE, SW, SE walls; columns flat, relief
        package(SET + "Fortification/%s.Gfx_Fortification" % name, 2, 4,
                lambda column, row, rgb=rgb: wall(rgb, row))

    for folder, levels, rgb in BUILDINGS:
        for level in levels:
            picture = Picture(128, 64)
            for y in range(18, 42):
                for x in range(48, 81):
                    picture.plot(x, y, rgb)
            write(SET + "Buildings/%s/%s.gif" % (folder, level), picture.gif())

    fog = Picture(9 * 128, 9 * 64)
    for column in range(9):
        for row in range(9):
            cell = digits_tile([FOG[0], FOG[1], None])(column, row)
            for y in range(64):
                for x in range(128):
                    if cell.pixels[y * 128 + x]:
                        fog.plot(column * 128 + x, row * 64 + y, cell.palette[cell.pixels[y * 128 + x]])
    write(SET + "FogOfWar/FogOfWar.gif", fog.gif())
    package(SET + "FogOfWar/Unknown.zip", 9, 9, digits_tile([FOG[0], None, None]))

    cancel = Picture(32, 32)
    cancel.line((3, 3), (28, 28), (220, 0, 0), 4)
    cancel.line((3, 28), (28, 3), (220, 0, 0), 4)
    write("gfx/Icones/Cancel.gif", cancel.gif())

    for name, letter in BACKDROPS.items():
        write("gfx/icones/bg_%s.bmp" % name, flat_bmp(300, 300, TERRAIN[letter]))


def flat_bmp(width, height, rgb):
    """An 8-bit BMP of one colour, each line one run per 255 pixels (RLE8)."""
    line = b"".join(bytes([min(255, width - x), 0]) for x in range(0, width, 255)) + b"\x00\x00"
    data = line * height + b"\x00\x01"
    palette = bytes([rgb[2], rgb[1], rgb[0], 0]) + bytes(4 * 255)
    offset = 14 + 40 + len(palette)
    return (b"BM" + struct.pack("<IHHI", offset + len(data), 0, 0, offset)
            + struct.pack("<IiiHHIIiiII", 40, width, height, 1, 8, 1, len(data), 2835, 2835, 256, 0)
            + palette + data)


def farm(rgb):
    picture = Picture(128, 64)
    picture.diamond(0, lambda l, t, r, b: rgb, inset=0.25)
    return picture


def wall(rgb, row):
    """A wall on one border of the square, whose diamond lies at the bottom of the 128x82 tile."""
    corners = {"left": (0, 46), "top": (64, 14), "right": (127, 46), "bottom": (64, 78)}
    ends = [("left", "top"), ("top", "right"), ("left", "bottom"), ("bottom", "right")][row]
    picture = Picture(128, 82)
    picture.line(corners[ends[0]], corners[ends[1]], rgb, 4)
    return picture


if __name__ == "__main__":
    main()
