/*
 * Reads a TrueType font from a stream and serves the metrics and glyph data needed to write it
 * into a document. The constructor checks the table directory for the required tables and loads
 * each one. It then fills the descriptor and builds per-character maps of advance width, left side
 * bearing and glyph id, in thousandths of an em, from the Windows cmap first and the Mac cmap
 * second. Subset later builds a smaller font stream holding only the chosen glyphs and the glyphs
 * their composites refer to. The stream is shared: each read in this class moves its position
 * under a lock on the stream itself.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.TTF
{
    internal class Font
    {
        private Stream _stream;
        private DirectoryCollection _directories;
        private CMap _tableCMap;
        private Head _tableHead;
        private Loca _tableLoca;
        private HHea _tableHHea;
        private MaxP _tableMaxP;
        private HMtx _tableHMtx;
        private Name _tableName;
        private OS2 _tableOS2;
        private Post _tablePost;

        private string _name;
        private float _ascent;
        private float _descent;
        private float _height;
        /// <summary>
        /// Per-character advance widths in thousandths of an em, filled from the cmaps. GlyphWidth
        /// gives 1000 for characters not in the map.
        /// </summary>
        private CharMap<int> _glyphWidths;
        /// <summary>
        /// Left side bearings in the same units; zero bearings are not stored.
        /// </summary>
        private CharMap<int> _glyphLsbs;
        /// <summary>
        /// Glyph bounding boxes, read on demand by GlyphBox and kept for later calls.
        /// </summary>
        private CharMap<GlyphBox> _glyphBoxes;
        private CharMap<ushort> _glyphIds;
        /// <summary>
        /// Created empty here and exposed through ActiveGlyphs; nothing in this class adds to it.
        /// </summary>
        private Utils.HashSet<ushort> _activeGlyphs;
        private Descriptor _descriptor;
        /// <summary>
        /// Set when the OS/2 embedding bits mark the font's licence as restricted.
        /// </summary>
        private bool _restricted;
        private bool _symbolic;
        /// <summary>
        /// Set for fonts with more than 2500 glyphs. Subset then leaves out the cmap unless regular
        /// is asked.
        /// </summary>
        private bool _composite;

        public Font(Stream stream)
        {
            // The whole load runs under a lock on the stream, the same object that Subset and
            // GlyphBox lock before moving its position.
            lock (_stream = stream)
            {
                _glyphWidths = new CharMap<int>(256);
                _glyphLsbs = new CharMap<int>(256);
                _glyphBoxes = new CharMap<GlyphBox>(256);
                _glyphIds = new CharMap<ushort>(256);
                _activeGlyphs = new Utils.HashSet<ushort>(256);
                _descriptor = new Descriptor();

                Reader reader = new Reader(_stream);
                // Skips the 4-byte sfnt version to read the table count.
                _stream.Position = 4;
                _directories = new DirectoryCollection();
                int tableCount = reader.ReadUShort();
                // Skips searchRange, entrySelector and rangeShift, which follow the count.
                _stream.Position += 6;

                for (int i = 0; i < tableCount; i++)
                {
                    Directory directory = new Directory();
                    directory.Load(reader);
                    // If a tag appears twice, the first entry wins.
                    if (!_directories.ContainsKey(directory.Tag))
                    {
                        _directories.Add(directory.Tag, directory);
                    }
                }

                // All ten tables are needed by the loading below and by Subset, so a font lacking
                // any of them is rejected.
                if (!_directories.ContainsKey(Defs.TagCMap) ||
                    !_directories.ContainsKey(Defs.TagHead) ||
                    !_directories.ContainsKey(Defs.TagLoca) ||
                    !_directories.ContainsKey(Defs.TagHHea) ||
                    !_directories.ContainsKey(Defs.TagMaxP) ||
                    !_directories.ContainsKey(Defs.TagHMtx) ||
                    !_directories.ContainsKey(Defs.TagName) ||
                    !_directories.ContainsKey(Defs.TagOS2) ||
                    !_directories.ContainsKey(Defs.TagPost) ||
                    !_directories.ContainsKey(Defs.TagGlyf))
                {
                    throw (new Exception("Invalid font data."));
                }

                _stream.Position = _directories[Defs.TagCMap].Offset;
                _tableCMap = new CMap();
                _tableCMap.Load(reader);

                _stream.Position = _directories[Defs.TagHead].Offset;
                _tableHead = new Head();
                _tableHead.Load(reader);

                Directory directoryLoca = _directories[Defs.TagLoca];
                _stream.Position = directoryLoca.Offset;
                _tableLoca = new Loca();
                // indexToLocFormat 0 means short 2-byte entries that store offsets divided by 2;
                // any other value means 4-byte offsets. The entry count is the table length over
                // the entry size, so 1002 bytes in short form give 501 entries, one more than the
                // glyph count.
                if (_tableHead.IndexToLocFormat == 0)
                {
                    _tableLoca.Short = true;
                    _tableLoca.Length = (ushort)((directoryLoca.Length / 2) & 0xffff);
                }
                else
                {
                    _tableLoca.Short = false;
                    _tableLoca.Length = (ushort)((directoryLoca.Length / 4) & 0xffff);
                }
                _tableLoca.Load(reader);

                _stream.Position = _directories[Defs.TagHHea].Offset;
                _tableHHea = new HHea();
                _tableHHea.Load(reader);

                _stream.Position = _directories[Defs.TagMaxP].Offset;
                _tableMaxP = new MaxP();
                _tableMaxP.Load(reader);

                _stream.Position = _directories[Defs.TagHMtx].Offset;
                _tableHMtx = new HMtx();
                // Reading hmtx needs the horizontal metric count from hhea and the glyph count
                // from maxp.
                _tableHMtx.HHea = _tableHHea;
                _tableHMtx.MaxP = _tableMaxP;
                _tableHMtx.Load(reader);

                _stream.Position = _directories[Defs.TagName].Offset;
                _tableName = new Name();
                _tableName.Load(reader);

                _stream.Position = _directories[Defs.TagOS2].Offset;
                _tableOS2 = new OS2();
                _tableOS2.Load(reader);

                // Bit 1 of fsType is the restricted licence embedding bit.
                if ((_tableOS2.FSType & 0x0002) == 0x0002)
                {
                    _restricted = true;
                }

                _stream.Position = _directories[Defs.TagPost].Offset;
                _tablePost = new Post();
                _tablePost.Load(reader);

                // Name record 6 is the PostScript name. It becomes the font and descriptor name
                // only when it is non-empty.
                if (_tableName.Names[6].Length > 0)
                {
                    _name = _tableName.Names[6];
                    _descriptor.FontName = _name;                   
                }

                // Windows ascent and descent as fractions of the em. Values of 1854 and 434 over
                // 2048 units give about 0.905 and 0.212, and a height of 1.117.
                if (_tableHead.UnitsPerEm != 0)
                {
                    _ascent = (float)_tableOS2.USWinAscent / (float)_tableHead.UnitsPerEm;
                    _descent = (float)_tableOS2.USWinDescent / (float)_tableHead.UnitsPerEm;
                    _height = (float)(_tableOS2.USWinAscent + _tableOS2.USWinDescent) / (float)_tableHead.UnitsPerEm;
                }

                // Typographic ascender and descender, converted to thousandths of an em.
                _descriptor.FontAscent = EmToMP(_tableOS2.STypoAscender, true);
                _descriptor.FontDescent = EmToMP(_tableOS2.STypoDescender, true);
                if (_tableOS2.SCapHeight > 0)
                {
                    _descriptor.FontCapHeight = _tableOS2.SCapHeight;
                }

                // The integer division happens first. Weight class 400 gives 6 and a stem of 50 +
                // 36 = 86; weight class 700 gives 10 and a stem of 150.
                float weight = (float)(_tableOS2.USWeightClass / 65);
                _descriptor.FontStemVertical = (int)(50 + (weight * weight) + 0.5f);

                // Head bounding box converted to thousandths of an em and stored as an origin with
                // a width and height.
                int x = EmToMP(_tableHead.XMin, true);
                int y = EmToMP(_tableHead.YMin, true);
                int w = EmToMP(_tableHead.XMax, true) - x;
                int h = EmToMP(_tableHead.YMax, true) - y;
                _descriptor.FontBBox = new Rectangle(x, y, w, h);
                // post stores the angle as 16.16 fixed point, so dividing by 65536 gives degrees:
                // 0xFFF40000 gives −12.
                _descriptor.FontItalicAngle = (float)_tablePost.ItalicAngle / 65536.0f;

                bool isFixedPitch = (_tablePost.IsFixedPitch != 0);

                uint flags = Defs.Nonsymbolic;

                // A Windows cmap with the symbol encoding makes the font symbolic and clears the
                // nonsymbolic flag.
                if (_tableCMap.Win != null && _tableCMap.Win.EncodingId == Defs.WinEncodingId.Symbol)
                {
                    flags |= Defs.Symbolic;
                    flags &= ~Defs.Nonsymbolic;
                    _symbolic = true;
                }

                if (_tableMaxP.NumGlyphs > 2500)
                {
                    _composite = true;
                }

                if (isFixedPitch)
                {
                    flags |= Defs.FixedWidth;
                }

                if ((_tableOS2.FSSelection & Defs.FSSelectionItalic) == Defs.FSSelectionItalic)
                {
                    flags |= Defs.Italic;
                }

                if ((_tableOS2.FSSelection & Defs.FSSelectionBold) == Defs.FSSelectionBold)
                {
                    flags |= Defs.ForceBold;
                }

                _descriptor.FontFlags = flags;

                // Glyphs with ids from this count upward have no advance width of their own in
                // hmtx.
                int numOfLongHorMetrics = _tableHHea.NumberOfHMetrics;

                if (_tableCMap.Win != null)
                {
                    int index = 0;
                    // In a format 4 cmap, segCountX2 holds twice the segment count.
                    int segs = _tableCMap.Win.SegCountX2 / 2;
                    // Entries left for glyphIdArray: the subtable length less 16 header bytes and
                    // the four per-segment arrays of 2 bytes each (8 × segs), counted in 2-byte
                    // units.
                    int length = (_tableCMap.Win.Length - (16 + (8 * segs))) / 2;

                    bool isSymbol = false;
                    // A version 0 OS/2 table, or bit 31 of the first code page range (the symbol
                    // character set), marks the font as symbol.
                    if (_tableOS2.Version == 0)
                    {
                        isSymbol = true;
                    }
                    if ((_tableOS2.Version > 0) && ((_tableOS2.ULCodePageRange[0] & 0x80000000) == 0x80000000))
                    {
                        isSymbol = true;
                    }

                    while (index < segs)
                    {
                        int startCodes = _tableCMap.Win.StartCode[index];
                        int endCodes = _tableCMap.Win.EndCode[index];

                        for (int i = startCodes; i <= endCodes; i++)
                        {
                            ushort glyphId = 0;

                            // With no range offset, the glyph id is the code plus idDelta, wrapped
                            // to 16 bits by the cast. Code 0x41 with delta −29 gives 36.
                            if (_tableCMap.Win.IdRangeOffs[index] == 0)
                            {
                                glyphId = (ushort)(i + _tableCMap.Win.IdDelta[index]);
                            }
                            else
                            {
                                // Index into glyphIdArray: half the range offset plus the code's
                                // place in the segment, less the segments from here to the end of
                                // the idRangeOffset array. Out-of-range indexes and zero entries
                                // leave glyph 0.
                                int offset = (_tableCMap.Win.IdRangeOffs[index] / 2) + (i - startCodes) - (segs - index);
                                if ((offset >= 0) && (offset < length))
                                {
                                    if (_tableCMap.Win.GlyphIdArray[offset] != 0)
                                    {
                                        glyphId = (ushort)(_tableCMap.Win.GlyphIdArray[offset] + _tableCMap.Win.IdDelta[index]);
                                    }
                                }
                            }

                            char ch = (char)i;
                            // Symbol fonts map their characters at 0xF000–0xF0FF. These are stored
                            // under 0x00–0xFF so that plain character codes find them.
                            if (isSymbol && i >= 0xF000 && i <= 0xF0FF)
                            {
                                ch = (char)(i - 0xF000);
                            }

                            // A character that is already mapped keeps its first metrics, so
                            // earlier segments, and the Windows cmap, win over later ones.
                            if (!_glyphWidths.Contains(ch))
                            {
                                // Glyphs with their own hmtx entry use its advance width and
                                // bearing, converted to thousandths of an em.
                                if (glyphId < numOfLongHorMetrics)
                                {
                                    Metric metric = _tableHMtx.Metrics[(int)glyphId];

                                    int glyphWidth = EmToMP(metric.AdvanceWidth, false);
                                    if (weight != 0)
                                    {
                                        _glyphWidths[ch] = glyphWidth;
                                    }

                                    int glyphLsb = EmToMP(metric.Lsb, false);
                                    if (glyphLsb != 0)
                                    {
                                        _glyphLsbs[ch] = glyphLsb;
                                    }
                                }
                                else
                                {
                                    // Past the long metrics, a fixed-pitch font uses the last
                                    // entry's values, and other fonts get a full em of 1000.
                                    if (isFixedPitch && numOfLongHorMetrics > 0)
                                    {
                                        Metric metric = _tableHMtx.Metrics[numOfLongHorMetrics - 1];

                                        int glyphWidth = EmToMP(metric.AdvanceWidth, false);
                                        if (glyphWidth != 0)
                                        {
                                            _glyphWidths[ch] = glyphWidth;
                                        }

                                        int glyphLsb = EmToMP(metric.Lsb, false);
                                        if (glyphLsb != 0)
                                        {
                                            _glyphLsbs[ch] = glyphLsb;
                                        }
                                    }
                                    else
                                    {
                                        _glyphWidths[ch] = 1000;
                                    }
                                }
                            }

                            if (!_glyphIds.Contains(ch))
                            {
                                _glyphIds[ch] = glyphId;
                            }
                        }

                        index++;
                    }
                }

                // The Mac cmap covers codes 0–255. It fills only characters the Windows cmap left
                // unmapped and follows the same width rules.
                if (_tableCMap.Mac != null)
                {
                    for (int i = 0; i < 256; i++)
                    {
                        char ch = (char)i;
                        ushort glyphId = _tableCMap.Mac.GlyphIdArray[i];

                        if (!_glyphWidths.Contains(ch))
                        {
                            if (glyphId < numOfLongHorMetrics)
                            {
                                Metric metric = _tableHMtx.Metrics[(int)glyphId];

                                int glyphWidth = EmToMP(metric.AdvanceWidth, false);
                                if (glyphWidth != 0)
                                {
                                    _glyphWidths[ch] = glyphWidth;
                                }

                                int glyphLsb = EmToMP(metric.Lsb, false);
                                if (glyphLsb != 0)
                                {
                                    _glyphLsbs[ch] = glyphLsb;
                                }
                            }
                            else
                            {
                                if (isFixedPitch && numOfLongHorMetrics > 0)
                                {
                                    Metric metric = _tableHMtx.Metrics[numOfLongHorMetrics - 1];

                                    int glyphWidth = EmToMP(metric.AdvanceWidth, false);
                                    if (glyphWidth != 0)
                                    {
                                        _glyphWidths[ch] = glyphWidth;
                                    }

                                    int glyphLsb = EmToMP(metric.Lsb, false);
                                    if (glyphLsb != 0)
                                    {
                                        _glyphLsbs[ch] = glyphLsb;
                                    }
                                }
                                else
                                {
                                    _glyphWidths[ch] = 1000;
                                }
                            }
                        }

                        if (!_glyphIds.Contains(ch))
                        {
                            _glyphIds[ch] = glyphId;
                        }
                    }
                }
            }

            _glyphWidths.Shrink();
            _glyphLsbs.Shrink();
            _glyphIds.Shrink();
        }

        public Stream Stream
        {
            get { return (_stream); }
        }

        public string Name
        {
            get { return (_name); }
        }

        public float Ascent
        {
            get { return (_ascent); }
        }

        public float Descent
        {
            get { return (_descent); }
        }

        public float Height
        {
            get { return (_height); }
        }

        public CharMap<int> GlyphWidths
        {
            get { return (_glyphWidths); }
        }

        public CharMap<int> GlyphLsbs
        {
            get { return (_glyphLsbs); }
        }

        public CharMap<ushort> GlyphIds
        {
            get { return (_glyphIds); }
        }

        public Utils.HashSet<ushort> ActiveGlyphs
        {
            get { return (_activeGlyphs); }
        }

        public Descriptor Descriptor
        {
            get { return (_descriptor); }
        }

        public bool Restricted
        {
            get { return (_restricted); }
        }

        public bool Symbolic
        {
            get { return (_symbolic); }
        }

        public bool Composite
        {
            get { return (_composite); }
        }

        /// <summary>
        /// Converts font units to thousandths of an em as value × 1000 / unitsPerEm, truncated
        /// toward zero, or rounded half away from zero when round is set. At 2048 units, 1139 gives
        /// 556.15, so 556 either way, and −434 rounded gives −212. The result is zero when
        /// unitsPerEm is 0.
        /// </summary>
        public int EmToMP(int value, bool round)
        {
            int result = 0;
            if (_tableHead.UnitsPerEm != 0)
            {
                float val = ((float)(value * 1000)) / (float)_tableHead.UnitsPerEm;
                if (round)
                {
                    if (val < 0)
                    {
                        val -= 0.5f;
                    }
                    else
                    {
                        val += 0.5f;
                    }
                }
                result = (int)val;
            }
            return (result);
        }

        /// <summary>
        /// Builds a TrueType stream that keeps the same glyph ids but holds outline data only for
        /// the requested glyphs, glyph 0 and the in-range components their composites use; other
        /// glyphs get empty loca entries. regular adds the name table and extended adds OS/2 and
        /// post. The glyph set passed in is extended in place.
        /// </summary>
        public MemoryStream Subset(Utils.HashSet<ushort> activeGlyphs, bool regular, bool extended)
        {
            lock (_stream)
            {
                uint tagGlyf = _directories[Defs.TagGlyf].Offset;
                uint glyfLength = _directories[Defs.TagGlyf].Length;

                List<ushort> glyphs = activeGlyphs.Items;

                ushort zero = 0;
                // Glyph 0, the missing-glyph outline, is kept in every subset.
                if (!activeGlyphs.Contains(zero))
                {
                    activeGlyphs.Add(zero);
                    glyphs.Add(zero);
                }

                Reader reader = new Reader(_stream);
                _stream.Position = tagGlyf;

                // glyphs.Count is read on each pass, so components appended below are visited too
                // and their own components are found.
                for (int i = 0; i < glyphs.Count; i++)
                {
                    ushort id = glyphs[i];

                    if (GlyphSize(id, glyfLength) > 0)
                    {
                        _stream.Position = tagGlyf + _tableLoca.Offsets[id];
                        int numberOfContours = reader.ReadShort();

                        // A negative contour count marks a composite glyph.
                        if (numberOfContours < 0)
                        {
                            // Skips the glyph's bounding box, four shorts, to reach the first
                            // component.
                            _stream.Position += 8;

                            bool moreComponents = true;
                            while (moreComponents)
                            {
                                uint flags = reader.ReadUShort();
                                ushort glyphId = reader.ReadUShort();

                                // Component ids outside loca are skipped, and ids already present
                                // are not added twice.
                                if (glyphId + 1 < _tableLoca.Length && !activeGlyphs.Contains(glyphId))
                                {
                                    activeGlyphs.Add(glyphId);
                                    glyphs.Add(glyphId);
                                }

                                // The component's arguments are two words or two bytes, depending
                                // on the flag.
                                if ((flags & Defs.Arg1And2AreWords) != 0)
                                {
                                    _stream.Position += 4;
                                }
                                else
                                {
                                    _stream.Position += 2;
                                }

                                // Next comes an optional scale: one 2.14 value, two of them, or a
                                // 2×2 matrix of four.
                                if ((flags & Defs.WeHaveAScale) != 0)
                                {
                                    _stream.Position += 2;
                                }
                                else if ((flags & Defs.WeHaveAnXAndYScale) != 0)
                                {
                                    _stream.Position += 4;
                                }
                                else if ((flags & Defs.WeHaveATwoByTwo) != 0)
                                {
                                    _stream.Position += 8;
                                }

                                if ((flags & Defs.MoreComponents) == 0)
                                {
                                    moreComponents = false;
                                }
                            }
                        }
                    }
                }

                // Sorted so that the copy below can walk glyph ids and loca entries together.
                glyphs.Sort();

                uint sizeOfGlyphs = 0;

                for (int i = 0, l = glyphs.Count; i < l; i++)
                {
                    ushort id = glyphs[i];
                    sizeOfGlyphs += GlyphSize(id, glyfLength);
                }

                uint dirSize = sizeOfGlyphs;

                // Tables are padded to 4 bytes, so 1234 bytes of outlines become a 1236-byte
                // buffer.
                uint alignedSize = (uint)((dirSize + 3) & (~3));
                byte[] tableGlyf = new byte[alignedSize];
                // One new offset per old loca entry, so glyph ids stay the same.
                uint[] offsets = new uint[_tableLoca.Length];

                uint pos = 0;
                int ptr = 0;

                for (int i = 0, l = offsets.Length; i < l; i++)
                {
                    // Every entry gets the running position. A glyph not kept adds nothing, so the
                    // next entry equals this one and the glyph has no outline.
                    offsets[i] = pos;

                    if ((ptr < glyphs.Count) && (glyphs[ptr] == i))
                    {
                        ptr++;

                        uint glyphSize = GlyphSize(i, glyfLength);

                        if (glyphSize > 0)
                        {
                            uint glyphStartOffset = _tableLoca.Offsets[i];
                            _stream.Position = tagGlyf + glyphStartOffset;
                            reader.ReadBlock(tableGlyf, (int)pos, (int)glyphSize);
                            pos += glyphSize;
                        }
                    }
                }

                alignedSize = 0;
                // The new loca keeps the font's format, and short entries store offset / 2.
                if (_tableLoca.Short)
                {
                    alignedSize = (uint)(offsets.Length * 2);
                }
                else
                {
                    alignedSize = (uint)(offsets.Length * 4);
                }
                uint sizeOfLoca = alignedSize;
                alignedSize = (uint)((alignedSize + 3) & (~3));
                byte[] tableLoca = new byte[alignedSize];

                MemoryStream msLoca = new MemoryStream(tableLoca);
                Writer writerLoca = new Writer(msLoca);

                for (int i = 0, l = offsets.Length; i < l; i++)
                {
                    if (_tableLoca.Short)
                    {
                        writerLoca.WriteUShort((ushort)(offsets[i] / 2));
                    }
                    else
                    {
                        writerLoca.WriteUInt(offsets[i]);
                    }
                }

                // The tag order here is both the directory order and the order in which table data
                // is written.
                List<uint> tags = new List<uint>(25);

                if (regular)
                {
                    tags.Add(Defs.TagName);
                }

                if (extended)
                {
                    tags.Add(Defs.TagOS2);
                    tags.Add(Defs.TagPost);
                }

                // cmap is kept unless the font is composite and regular was not asked.
                if (regular || !_composite)
                {
                    tags.Add(Defs.TagCMap);
                }

                tags.Add(Defs.TagCVT);
                tags.Add(Defs.TagFPGM);
                tags.Add(Defs.TagGlyf);
                tags.Add(Defs.TagHead);
                tags.Add(Defs.TagHHea);
                tags.Add(Defs.TagHMtx);
                tags.Add(Defs.TagLoca);
                tags.Add(Defs.TagMaxP);
                tags.Add(Defs.TagPrep);

                // Optional tables such as cvt, fpgm and prep are counted and written only if the
                // font has them.
                ushort tableCount = 0;
                for (int i = 0, l = tags.Count; i < l; i++)
                {
                    if (_directories.ContainsKey(tags[i]))
                    {
                        tableCount++;
                    }
                }

                MemoryStream msout = new MemoryStream();
                Writer writerOut = new Writer(msout);

                // Offset table: version 1.0, the table count, then searchRange, entrySelector and
                // rangeShift derived from that count.
                writerOut.WriteUInt(0x00010000);
                writerOut.WriteUShort(tableCount);
                int entrySelector = Defs.EntrySelector[tableCount];
                writerOut.WriteUShort((ushort)((1 << entrySelector) * 16));
                writerOut.WriteUShort((ushort)entrySelector);
                writerOut.WriteUShort((ushort)(((tableCount - (1 << entrySelector))) * 16));

                // Table data starts after the 12-byte header and the 16-byte directory entries, so
                // 11 tables give an offset of 188.
                uint offset = (uint)(16 * tableCount) + 12;

                for (int i = 0, l = tags.Count; i < l; i++)
                {
                    uint tag = tags[i];

                    if (_directories.ContainsKey(tag))
                    {
                        Directory directory = _directories[tag];

                        writerOut.WriteUInt(tag);

                        // glyf and loca get the checksums and lengths of the new tables; the
                        // others keep the font's own checksum and length.
                        if (tag == Defs.TagGlyf)
                        {
                            writerOut.WriteUInt(Checksum(tableGlyf));
                            dirSize = sizeOfGlyphs;
                        }
                        else if (tag == Defs.TagLoca)
                        {
                            writerOut.WriteUInt(Checksum(tableLoca));
                            dirSize = sizeOfLoca;
                        }
                        else
                        {
                            writerOut.WriteUInt(directory.Checksum);
                            dirSize = directory.Length;
                        }

                        writerOut.WriteUInt(offset);
                        writerOut.WriteUInt(dirSize);

                        // The stored length is unpadded, but the next offset moves on by the
                        // padded size, which matches the padding written below.
                        dirSize = (uint)((dirSize + 3) & (~3));
                        offset += dirSize;
                    }
                }

                for (int i = 0, l = tags.Count; i < l; i++)
                {
                    uint tag = tags[i];

                    if (_directories.ContainsKey(tag))
                    {
                        Directory directory = _directories[tag];

                        if (tag == Defs.TagGlyf)
                        {
                            writerOut.WriteBlock(tableGlyf);
                            tableGlyf = null;
                        }
                        else if (tag == Defs.TagLoca)
                        {
                            writerOut.WriteBlock(tableLoca);
                            tableLoca = null;
                        }
                        else
                        {
                            dirSize = directory.Length;
                            dirSize = (uint)((dirSize + 3) & (~3));
                            // The buffer has the padded size, so copying only the table's own
                            // length leaves zero padding after it.
                            byte[] buffer = new byte[dirSize];

                            _stream.Position = (Int64)directory.Offset;
                            reader.ReadBlock(buffer, (int)directory.Length);

                            writerOut.WriteBlock(buffer);
                        }
                    }
                }

                return msout;
            }
        }

        /// <summary>
        /// Names a character: its Adobe Glyph List name if there is one, "g" plus its glyph id for
        /// a character above 255 that the font maps, and "bullet" otherwise.
        /// </summary>
        public string AGLName(char ch)
        {
            string name = Utils.Defs.GetAGLName(ch);

            if (name != null)
            {
                return (name);
            }

            if (ch > 255 && _glyphIds.Contains(ch))
            {
                ushort id = _glyphIds[ch];
                return ("g" + id.ToString());
            }

            return ("bullet");
        }

        /// <summary>
        /// Unmapped characters count as a full em, 1000.
        /// </summary>
        public int GlyphWidth(char ch)
        {
            if (_glyphWidths.Contains(ch))
            {
                return (_glyphWidths[ch]);
            }

            return (1000);
        }

        public int GlyphLsb(char ch)
        {
            return (_glyphLsbs[ch]);
        }

        public ushort GlyphId(char ch)
        {
            return (_glyphIds[ch]);
        }

        public bool ContainsGlyph(char ch)
        {
            return (_glyphIds.Contains(ch));
        }

        /// <summary>
        /// A box found in the cache is returned at once. Otherwise, for a mapped glyph with outline
        /// data, its bounding box is read and converted to thousandths of an em.
        /// </summary>
        public GlyphBox GlyphBox(char ch)
        {
			GlyphBox box = _glyphBoxes[ch];

            if (box != null)
            {
                return (box);
            }

            if (_glyphIds.Contains(ch))
            {
                ushort id = _glyphIds[ch];
                if (GlyphSize(id, _directories[Defs.TagGlyf].Length) > 0)
                {
                    uint indexLocation = _tableLoca.Offsets[id];
                    uint tagGlyf = _directories[Defs.TagGlyf].Offset;

                    lock (_stream)
                    {
                        Reader reader = new Reader(_stream);
                        // Skips numberOfContours at the start of the glyph to reach xMin, yMin,
                        // xMax and yMax.
                        _stream.Position = tagGlyf + indexLocation + 2;
                        short xMin = (short)EmToMP(reader.ReadShort(), false);
                        short yMin = (short)EmToMP(reader.ReadShort(), false);
                        short xMax = (short)EmToMP(reader.ReadShort(), false);
                        short yMax = (short)EmToMP(reader.ReadShort(), false);

                        box = new GlyphBox(xMin, yMin, xMax, yMax);
                    }
                }
            }

            _glyphBoxes[ch] = box;
            return (box);
        }

        /// <summary>
        /// Size in bytes of a glyph's outline, taken from consecutive loca entries. It is zero for
        /// ids outside loca, for empty glyphs, for entries out of order and for ends past the glyf
        /// table.
        /// </summary>
        private uint GlyphSize(int id, uint glyfLength)
        {
            if (id < 0 || id + 1 >= _tableLoca.Length)
            {
                return (0);
            }

            uint start = _tableLoca.Offsets[id];
            uint end = _tableLoca.Offsets[id + 1];
            if (end <= start || end > glyfLength)
            {
                return (0);
            }

            return (end - start);
        }

        /// <summary>
        /// Sum of the buffer as big-endian 32-bit words, wrapping at 2^32. Bytes are added per
        /// column and shifted at the end, which gives the same total because carries move upward.
        /// Bytes past the last whole word are not counted; the glyf and loca buffers passed here
        /// are padded to whole words.
        /// </summary>
        public static uint Checksum(byte[] buffer)
        {
            uint b3 = 0;
            uint b2 = 0;
            uint b1 = 0;
            uint b0 = 0;
            uint p = 0;
            for (int i = 0, l = buffer.Length / 4; i < l; i++)
            {
                b0 += (uint)(buffer[p++] & 0xff);
                b1 += (uint)(buffer[p++] & 0xff);
                b2 += (uint)(buffer[p++] & 0xff);
                b3 += (uint)(buffer[p++] & 0xff);
            }
            return (b3 + (b2 << 8) + (b1 << 16) + (b0 << 24));
        }
    }
}
