/*
 * Loads a TrueType font file and parses just enough of it to map characters to glyphs. The
 * constructor fills tableDictionary from the table directory, then copies the Windows Unicode
 * format 4 cmap subtable into a CMap4. Every read goes through one shared Position cursor and the
 * big-endian helpers, so each reader first sets Position. TrueTypeFontTable moves that same cursor
 * to its table's offset.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace XExportExtension
{
    /// <summary>
    /// The TrueType font file behind a font, as the XPS pages embed it (the PDF library fork's font
    /// reader, which the served library keeps internal): its bytes, table directory and format 4
    /// character map. The file is looked up by the font's name in the system's font folders.
    /// </summary>
    internal class FontImage
    {
        internal class CMapTable { public CMap4 cmap4; }

        public readonly byte[] Bytes;
        public readonly Dictionary<string, DirectoryEntry> tableDictionary = new Dictionary<string, DirectoryEntry>();
        public readonly CMapTable cmap = new CMapTable();
        public int Position;

        public FontImage(System.Drawing.Font font) : this(File.ReadAllBytes(FindFile(font.Name))) { }

        /// <summary>
        /// The table count sits at byte 4, and the 16-byte directory entries start at byte 12. The
        /// cmap is read last because ReadCMap4 looks it up in the filled dictionary.
        /// </summary>
        public FontImage(byte[] bytes)
        {
            Bytes = bytes;
            Position = 4;
            int tables = ReadUShort();
            Position = 12;
            for (int i = 0; i < tables; i++)
            {
                var e = new DirectoryEntry { Tag = new string(new[] { (char)ReadByte(), (char)ReadByte(), (char)ReadByte(), (char)ReadByte() }) };
                // Skips the entry's checksum.
                ReadULong();
                e.Offset = (int)ReadULong();
                e.Length = (int)ReadULong();
                tableDictionary[e.Tag] = e;
            }
            cmap.cmap4 = ReadCMap4();
        }

        private static string FindFile(string name)
        {
            // Matching ignores spaces and case and takes the first file whose name starts with the
            // key, so "Arial" may match arialbd.ttf before arial.ttf, depending on enumeration
            // order.
            string key = name.Replace(" ", "").ToLowerInvariant();
            foreach (string dir in new[] { Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts" })
                if (!string.IsNullOrEmpty(dir) && Directory.Exists(dir))
                    foreach (string f in Directory.GetFiles(dir, "*.ttf", SearchOption.AllDirectories))
                        if (Path.GetFileNameWithoutExtension(f).Replace(" ", "").ToLowerInvariant().StartsWith(key))
                            return f;
            throw new FileNotFoundException("No TrueType file for font '" + name + "'");
        }

        private CMap4 ReadCMap4()
        {
            DirectoryEntry e;
            if (!tableDictionary.TryGetValue("cmap", out e)) return null;
            Position = e.Offset + 2;
            int n = ReadUShort();
            for (int i = 0; i < n; i++)
            {
                // After the 4-byte cmap header, each encoding record is 8 bytes: platform,
                // encoding and a 32-bit offset from the table start.
                Position = e.Offset + 4 + i * 8;
                int platform = ReadUShort(), encoding = ReadUShort(), offset = (int)ReadULong();
                Position = e.Offset + offset;
                // Only a platform 3, encoding 1 (Windows Unicode BMP) subtable in format 4 is
                // accepted, and the first match wins.
                if (platform != 3 || encoding != 1 || ReadUShort() != 4) continue;
                int length = ReadUShort();
                ReadUShort();
                var c = new CMap4 { segCountX2 = ReadUShort() };
                int segs = c.segCountX2 / 2, end = e.Offset + offset + length;
                // Skips searchRange, entrySelector and rangeShift.
                Position += 6;
                c.endCount = ReadUShorts(segs);
                // Skips the reserved pad between endCount and startCount.
                ReadUShort();
                c.startCount = ReadUShorts(segs);
                c.idDelta = ReadUShorts(segs);
                c.idRangeOffs = ReadUShorts(segs);
                // The glyph ID array takes the rest of the subtable. With length 64 and 4
                // segments, 48 bytes of header and arrays leave 16 bytes, or 8 entries.
                c.glyphIdArray = ReadUShorts((end - Position) / 2);
                return c;
            }
            return null;
        }

        private ushort[] ReadUShorts(int n)
        {
            var a = new ushort[n];
            for (int i = 0; i < n; i++) a[i] = ReadUShort();
            return a;
        }

        public byte ReadByte() { return Bytes[Position++]; }
        /// <summary>
        /// Reads big-endian: the first byte read is the high byte, because C# evaluates operands
        /// left to right. Bytes 0x01 0x02 give 258.
        /// </summary>
        public ushort ReadUShort() { return (ushort)((ReadByte() << 8) | ReadByte()); }
        public short ReadFWord() { return (short)ReadUShort(); }
        public uint ReadULong() { return ((uint)ReadUShort() << 16) | ReadUShort(); }
    }

    internal class DirectoryEntry
    {
        public string Tag;
        public int Offset, Length;
    }

    internal class CMap4
    {
        public int segCountX2;
        public ushort[] endCount, startCount, idDelta, idRangeOffs, glyphIdArray;
    }

    /// <summary>A table of the font file; its entry in the directory and the reader positioned at it.</summary>
    internal class TrueTypeFontTable
    {
        protected FontImage fontImage;
        public DirectoryEntry DirectoryEntry;

        public TrueTypeFontTable(FontImage fontImage, string tag)
        {
            this.fontImage = fontImage;
            DirectoryEntry = new DirectoryEntry { Tag = tag };
            DirectoryEntry found;
            // When the tag is absent, Position stays where it was.
            if (fontImage.tableDictionary.TryGetValue(tag, out found)) fontImage.Position = found.Offset;
        }
    }
}
