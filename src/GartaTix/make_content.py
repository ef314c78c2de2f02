#!/usr/bin/env python3
"""Makes the game's placeholder content in Content/ (not kept in git; the build runs this):
blank textures (PNG), box models with UVs (OBJ, read by the FbxImporter, whose materials are BasicEffect ones), the four sprite fonts, Content.mgcb for
MonoGame's content builder, and the XACT audio files (Music_Archive.xgs, Sound.xsb, BGM.xwb,
SFX.xwb, Voice.xwb) in the layout MonoGame's readers take, with one silent sound per cue and the
per-cue variable "Distance".

To add a name the code or Data/ uses, add it to the list of its kind below; a texture or model
not in SIZES / MODEL_SIZES gets its folder's default. Fonts take every character found in Data/.
"""
import glob, os, struct, zlib

HERE = os.path.dirname(os.path.abspath(__file__))
OUT = os.path.join(HERE, "Content")

TEXTURES = {
    "System/Textures": ["Galaxy", "Blip", "MessageWindow", "MenuScreen", "Pane", "Title", "Tutorial", "bar",
                        "Holder", "GameOver", "Radar", "StationMenu"],
    "System/Buttons": ["A", "B", "X", "Y", "Start", "Back", "LeftShoulder", "RightShoulder", "LeftTrigger",
                       "RightTrigger", "LeftThumbstick", "RightThumbstick", "DPad"],
    "System/Faces": ["Vance", "Ralius", "Shikra", "Thano"],
    "System/Icons": ["Medal", "Mystery"],
    "Particles/Textures": ["Pixel", "RedBlip", "GreenBlip", "YellowBlip", "WhiteBlip", "BlueBlip", "Event",
                           "Thrust", "Laser", "Plasma", "Fire", "Target"],
    "Ships/Textures": ["Archon", "Raider", "Station"],
    "Shields/Textures": ["Shield"],
    "Debris/Textures": ["Rock"],
    "Backgrounds": ["Nebula"],
}
MODELS = {
    "Particles/Models": ["Square", "Border", "Blip", "Bolt", "Blast", "BigBlip"],
    "Ships/Models": ["Archon", "Raider", "Station"],
    "Shields/Models": ["Shield"],
    "Debris/Models": ["Rock"],
    "System/Models": ["Grid"],
}
FONTS = {"small": 12, "medium": 16, "large": 20, "xLarge": 36}
MUSIC = ["Wonderland", "Rising Sun", "Deep Space", "Battle"]
SOUNDS = ["Cursor", "Decision", "powerup", "Explosion", "ArmorHit", "ShieldHit", "equip", "click", "Laser", "Plasma"]
VOICES = ["Initiation", "Secret Briefing", "Relay Briefing", "Depot Briefing", "Chief Briefing", "Hold Briefing", "Defence Briefing"]

# name: (width, height, (r, g, b, a)); others are 32 x 32 in their folder's colour
FOLDER_COLOURS = {"System/Buttons": (200, 200, 200, 255), "System/Faces": (120, 120, 140, 255),
                  "System/Icons": (220, 180, 60, 255), "Ships/Textures": (150, 170, 200, 255),
                  "Shields/Textures": (80, 200, 255, 90), "Debris/Textures": (130, 100, 70, 255)}
SIZES = {
    "Title": (800, 600, (20, 30, 70, 255)), "Tutorial": (800, 600, (20, 60, 40, 255)),
    "GameOver": (800, 600, (80, 10, 10, 255)), "MenuScreen": (800, 600, (30, 40, 60, 255)),
    "StationMenu": (800, 600, (40, 40, 50, 255)), "Galaxy": (800, 600, (10, 10, 30, 255)),
    "MessageWindow": (608, 204, (0, 0, 40, 200)), "Radar": (128, 128, (0, 80, 0, 120)),
    "Nebula": (1280, 960, (15, 5, 30, 255)), "Pixel": (1, 1, (255, 255, 255, 255)),
    "RedBlip": (4, 4, (255, 0, 0, 255)), "GreenBlip": (4, 4, (0, 255, 0, 255)),
    "YellowBlip": (4, 4, (255, 255, 0, 255)), "WhiteBlip": (4, 4, (255, 255, 255, 255)),
    "BlueBlip": (4, 4, (0, 100, 255, 255)), "Event": (8, 8, (255, 150, 0, 255)),
    "Thrust": (8, 8, (255, 160, 40, 255)), "Laser": (8, 8, (0, 255, 255, 255)),
    "Plasma": (8, 8, (255, 0, 255, 255)), "Fire": (8, 8, (255, 120, 0, 255)),
    "Target": (16, 16, (255, 255, 255, 80)), "Pane": (32, 32, (40, 70, 140, 255)), "Mystery": (64, 64, (90, 90, 90, 255)),
    "Raider": (32, 32, (200, 60, 60, 255)), "Station": (32, 32, (160, 160, 160, 255)),
    "Faces": (128, 128, None), "Icons": (64, 64, None),
}
# folder or name: half the edge of the box; Border spans 0..1 (the map scales and places it)
MODEL_SIZES = {"Particles/Models": 1, "Blip": 2, "Bolt": 2, "Blast": 5, "Ships/Models": 12, "Station": 50,
               "Shields/Models": 16, "Debris/Models": 8, "System/Models": 4, "BigBlip": 8}


def write(path, data):
    """Writes only when the bytes differ, so the content builder rebuilds only what changed."""
    path = os.path.join(OUT, path)
    os.makedirs(os.path.dirname(path), exist_ok=True)
    if os.path.exists(path) and open(path, "rb").read() == data:
        return
    with open(path, "wb") as f:
        f.write(data)


def png(width, height, rgba):
    def chunk(kind, body):
        return struct.pack(">I", len(body)) + kind + body + struct.pack(">I", zlib.crc32(kind + body))
    rows = (b"\0" + bytes(rgba) * width) * height
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", width, height, 8, 6, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(rows, 9)) + chunk(b"IEND", b""))


def box(lo, hi):
    lines = []
    for axis in range(3):
        for side in (lo, hi):
            normal = [0, 0, 0]
            normal[axis] = 1 if side == hi else -1
            u, v = [a for a in range(3) if a != axis]
            corners = ((lo, lo), (hi, lo), (hi, hi), (lo, hi))
            # counter-clockwise seen from outside, as OBJ files wind their faces
            for du, dv in corners if (axis == 1) == (side == lo) else corners[::-1]:
                p = [0, 0, 0]
                p[axis], p[u], p[v] = side, du, dv
                lines.append("v %g %g %g" % tuple(p))
            lines.append("vn %d %d %d" % tuple(normal))
    lines += ["vt 0 0", "vt 1 0", "vt 1 1", "vt 0 1"]
    for face in range(6):
        a = face * 4
        lines.append("f %d/1/%d %d/2/%d %d/3/%d" % (a + 1, face + 1, a + 2, face + 1, a + 3, face + 1))
        lines.append("f %d/1/%d %d/3/%d %d/4/%d" % (a + 1, face + 1, a + 3, face + 1, a + 4, face + 1))
    return ("\n".join(lines) + "\n").encode()


def spritefont(size, characters):
    regions = "".join("<CharacterRegion><Start>&#%d;</Start><End>&#%d;</End></CharacterRegion>" % (c, c)
                      for c in sorted(characters) if c > 126)
    return ('<?xml version="1.0" encoding="utf-8"?>\n'
            '<XnaContent xmlns:Graphics="Microsoft.Xna.Framework.Content.Pipeline.Graphics">\n'
            '<Asset Type="Graphics:FontDescription"><FontName>DejaVu Sans</FontName><Size>%d</Size>'
            '<Spacing>0</Spacing><UseKerning>true</UseKerning><Style>Regular</Style><CharacterRegions>'
            '<CharacterRegion><Start>&#32;</Start><End>&#126;</End></CharacterRegion>%s'
            '</CharacterRegions></Asset>\n</XnaContent>\n' % (size, regions)).encode()


def xgs():
    """Global settings: one category "Global" and the cue variable "Distance" (public, per cue)."""
    categories, cat_names = struct.pack("<BHHBHBB", 0xFF, 0, 0, 0, 0, 0xB4, 0x02), b"Global\0"
    variables, var_names = struct.pack("<Bfff", 0x05, 0.0, 0.0, 1000000.0), b"Distance\0"
    header = 77
    cats_at = header
    vars_at = cats_at + len(categories)
    cat_names_at = vars_at + len(variables)
    var_names_at = cat_names_at + len(cat_names)
    return (b"XGSF" + struct.pack("<HHHIIB", 46, 42, 0, 0, 0, 1) + struct.pack("<7H", 1, 1, 0, 0, 0, 0, 0)
            + struct.pack("<11I", cats_at, vars_at, 0, 0, 0, 0, cat_names_at, var_names_at, 0, 0, 0)
            + categories + variables + cat_names + var_names)


def xsb(banks):
    """Sound bank: one simple cue a name, each playing its track of its wave bank."""
    cues = [(name, bank, track) for bank, (_, names) in enumerate(banks) for track, name in enumerate(names)]
    names = b"".join(n.encode() + b"\0" for n, _, _ in cues)
    header = 74
    banks_at = header
    cues_at = banks_at + 64 * len(banks)
    names_at = cues_at + 5 * len(cues)
    sounds_at = names_at + len(names)
    body = b"".join(bank_name.encode().ljust(64, b"\0") for bank_name, _ in banks)
    body += b"".join(struct.pack("<BI", 0, sounds_at + 12 * i) for i in range(len(cues)))
    body += names
    body += b"".join(struct.pack("<BHBhBHHB", 0, 0, 0xB4, 0, 0, 0, track, bank) for _, bank, track in cues)
    return (b"SDBK" + struct.pack("<HHHIIB", 46, 43, 0, 0, 0, 1)
            + struct.pack("<HHHHBHHH", len(cues), 0, 0, len(cues), len(banks), len(cues), len(names), 0)
            + struct.pack("<10I", cues_at, 0, names_at, 0, 0, 0, banks_at, 0, 0, sounds_at) + body)


def xwb(bank_name, count):
    """Wave bank: count silent sounds, 0.1 s each of 16-bit mono PCM at 22050 Hz."""
    rate, channels, align = 22050, 1, 2
    silence = bytes(rate // 10 * align)
    fmt = 0 | (channels << 2) | (rate << 5) | (align << 23) | (1 << 31)
    data_at = 52
    meta_at = data_at + 84
    play_at = meta_at + 24 * count
    entries = b"".join(struct.pack("<iIiiii", 0, fmt, i * len(silence), len(silence), 0, 0) for i in range(count))
    segments = [(data_at, 84), (meta_at, len(entries)), (0, 0), (0, 0), (play_at, len(silence) * count)]
    return (b"WBND" + struct.pack("<ii", 46, 44) + b"".join(struct.pack("<ii", *s) for s in segments)
            + struct.pack("<ii", 0, count) + bank_name.encode().ljust(64, b"\0") + struct.pack("<iii", 24, 64, 4)
            + entries + silence * count)


def main():
    mgcb = ["/outputDir:bin/$(Platform)", "/intermediateDir:obj/$(Platform)", "/platform:DesktopGL",
            "/profile:HiDef", "/compress:False", ""]
    for folder, names in TEXTURES.items():
        for name in names:
            width, height, colour = SIZES.get(name, SIZES.get(folder.split("/")[-1], (32, 32, None)))
            write("%s/%s.png" % (folder, name), png(width, height, colour or FOLDER_COLOURS.get(folder, (255, 255, 255, 255))))
            mgcb += ["/importer:TextureImporter", "/processor:TextureProcessor", "/build:%s/%s.png" % (folder, name), ""]
    for folder, names in MODELS.items():
        for name in names:
            half = MODEL_SIZES.get(name, MODEL_SIZES[folder])
            write("%s/%s.obj" % (folder, name), box(0, 1) if name == "Border" else box(-half, half))
            mgcb += ["/importer:FbxImporter", "/processor:ModelProcessor", "/build:%s/%s.obj" % (folder, name), ""]
    characters = set()
    for path in glob.glob(os.path.join(HERE, "Data", "**", "*.txt"), recursive=True):
        characters |= set(map(ord, open(path, encoding="utf-8").read()))
    for name, size in FONTS.items():
        write("Fonts/%s.spritefont" % name, spritefont(size, characters))
        mgcb += ["/importer:FontDescriptionImporter", "/processor:FontDescriptionProcessor", "/build:Fonts/%s.spritefont" % name, ""]
    write("Content.mgcb", "\n".join(mgcb).encode())
    banks = [("BGM", MUSIC), ("SFX", SOUNDS), ("Voice", VOICES)]
    write("Audio/Music_Archive.xgs", xgs())
    write("Audio/Sound.xsb", xsb(banks))
    for bank_name, names in banks:
        write("Audio/%s.xwb" % bank_name, xwb(bank_name, len(names)))


if __name__ == "__main__":
    main()
