/*
 * Parses a format 4 'cmap' subtable of a TrueType font, the segmented mapping from 16-bit
 * character codes to glyph indices. Load reads the fixed header, then the four per-segment arrays
 * in file order, then whatever remains of the subtable as the glyph id array. The results are
 * exposed read-only, except EncodingId, which Load never reads and callers set themselves.
 */
using System;
using System.IO;

namespace Obmevel.Sparkle.TTF
{
    /// <summary>
    ///  See https://www.microsoft.com/typography/otspec/cmap.htm
    /// </summary>
    internal class CMapFormat4
    {
        #region Field

        private UInt16 _encodingId;

        private UInt16 _format;

        private UInt16 _length;

        private UInt16 _version;

        private UInt16 _segCountX2;

        private UInt16 _searchRange;

        private UInt16 _entrySelector;

        private UInt16 _rangeShift;

        private UInt16[] _endCode;

        private UInt16[] _startCode;

        private Int16[] _idDelta;

        private UInt16[] _idRangeOffs;

        private UInt16[] _glyphIdArray;

        #endregion

        #region Property

        public UInt16 EncodingId
        {
            get { return _encodingId; }
            set { _encodingId = value; }
        }

        public UInt16 Format
        {
            get { return _format; }
        }

        public UInt16 Length
        {
            get { return _length; }
        }

        public UInt16 Version
        {
            get { return _version; }
        }

        public UInt16 SegCountX2
        {
            get { return _segCountX2; }
        }

        public UInt16 SearchRange
        {
            get { return _searchRange; }
        }

        public UInt16 EntrySelector
        {
            get { return _entrySelector; }
        }

        public UInt16 RangeShift
        {
            get { return _rangeShift; }
        }

        public UInt16[] EndCode
        {
            get { return _endCode; }
        }

        public UInt16[] StartCode
        {
            get { return _startCode; }
        }

        public Int16[] IdDelta
        {
            get { return _idDelta; }
        }

        public UInt16[] IdRangeOffs
        {
            get { return _idRangeOffs; }
        }

        public UInt16[] GlyphIdArray
        {
            get { return _glyphIdArray; }
        }

        #endregion

        #region Method

        /// <summary>
        /// The reader must be positioned at the subtable's format field. Every value is read in
        /// sequence, so the read order must match the subtable layout exactly.
        /// </summary>
        public void Load(Reader reader)
        {
            _format = reader.ReadUShort();
            _length = reader.ReadUShort();
            _version = reader.ReadUShort();
            _segCountX2 = reader.ReadUShort();
            _searchRange = reader.ReadUShort();
            _entrySelector = reader.ReadUShort();
            _rangeShift = reader.ReadUShort();

            Int32 segCount = _segCountX2 / 2;
            // The fixed part is eight 16-bit fields (16 bytes, counting the reserved pad) plus
            // four arrays of segCount 16-bit values (8 bytes per segment), and the rest of _length
            // holds 2-byte glyph ids. For example, length 40 and segCountX2 4 give segCount 2,
            // then 40 - (16 + 16) = 8 bytes, so 4 glyph ids.
            Int32 glyphs = (_length - (8 * 2 + 4 * 2 * segCount)) / 2;

            _endCode = new UInt16[segCount];
            _startCode = new UInt16[segCount];
            _idDelta = new Int16[segCount];
            _idRangeOffs = new UInt16[segCount];
            // When no bytes remain, the glyph id array stays null and the final loop reads
            // nothing.
            if (glyphs > 0)
            {
                _glyphIdArray = new UInt16[glyphs];
            }

            int n;
            for (n = 0; n < segCount; n++)
            {
                _endCode[n] = reader.ReadUShort();
            }
            reader.Stream.Position += 2; // Reserved Pad

            for (n = 0; n < segCount; n++)
            {
                _startCode[n] = reader.ReadUShort();
            }

            for (n = 0; n < segCount; n++)
            {
                // idDelta is read signed, unlike the other arrays.
                _idDelta[n] = reader.ReadShort();
            }

            for (n = 0; n < segCount; n++)
            {
                _idRangeOffs[n] = reader.ReadUShort();
            }

            for (n = 0; n < glyphs; n++)
            {
                _glyphIdArray[n] = reader.ReadUShort();
            }
        }

        #endregion
    }
}
