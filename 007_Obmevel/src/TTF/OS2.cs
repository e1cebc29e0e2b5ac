/*
 * Holds the fields of a TrueType OS/2 metrics table and fills them from a Reader in one pass. Load
 * reads every field in table order, so the reader must already sit at the table's first byte, and
 * it is left just past the last field read. How far Load reads depends on the version field it
 * reads first. Version 0 stops after the Windows ascent and descent, version 1 adds two code page
 * range words, and version 2 and above add x-height, cap height, default and break characters and
 * maximum context. The read-only properties return whatever the last Load stored.
 */
using System;

namespace Obmevel.TTF
{
    internal class OS2
    {
        private ushort _version;
        private short _xAvgCharWidth;
        private ushort _uSWeightClass;
        private ushort _uSWidthClass;
        private ushort _fSType;
        private short _ySubscriptXSize;
        private short _ySubscriptYSize;
        private short _ySubscriptXOffset;
        private short _ySubscriptYOffset;
        private short _ySuperscriptXSize;
        private short _ySuperscriptYSize;
        private short _ySuperscriptXOffset;
        private short _ySuperscriptYOffset;
        private short _yStrikeoutSize;
        private short _yStrikeoutPosition;
        private ushort _sFamilyClass;
        /// <summary>
        /// Ten bytes read as one block by Load; null until Load runs.
        /// </summary>
        private byte[] _panose;
        private uint _uLUnicodeRange1;
        private uint _uLUnicodeRange2;
        private uint _uLUnicodeRange3;
        private uint _uLUnicodeRange4;
        /// <summary>
        /// Four bytes read as one block by Load; null until Load runs.
        /// </summary>
        private byte[] _achVendId;
        private ushort _fSSelection;
        private ushort _uSFirstCharIndex;
        private ushort _uSLastCharIndex;
        private short _sTypoAscender;
        private short _sTypoDescender;
        private short _sTypoLineGap;
        private ushort _uSWinAscent;
        private ushort _uSWinDescent;
        /// <summary>
        /// Two 32-bit words, allocated once by the constructor and overwritten in place by each
        /// Load.
        /// </summary>
        private uint[] _uLCodePageRange;
        private short _sXHeight;
        private short _sCapHeight;
        private ushort _uSDefaultChar;
        private ushort _uSBreakChar;
        private ushort _uSMaxContext;
        
        public OS2()
        {
            // Allocated here rather than in Load, so ULCodePageRange is never null and a caller
            // holding the array sees the values written by later loads.
            _uLCodePageRange = new uint[2];
        }
        
        public ushort Version
        {
            get
            {
                return _version;
            }
        }

        public short XAvgCharWidth
        {
            get
            {
                return _xAvgCharWidth;
            }
        }

        public ushort USWeightClass
        {
            get
            {
                return _uSWeightClass;
            }
        }

        public ushort USWidthClass
        {
            get
            {
                return _uSWidthClass;
            }
        }

        public ushort FSType
        {
            get
            {
                return _fSType;
            }
        }

        public short YSubscriptXSize
        {
            get
            {
                return _ySubscriptXSize;
            }
        }

        public short YSubscriptYSize
        {
            get
            {
                return _ySubscriptYSize;
            }
        }

        public short YSubscriptXOffset
        {
            get
            {
                return _ySubscriptXOffset;
            }
        }

        public short YSubscriptYOffset
        {
            get
            {
                return _ySubscriptYOffset;
            }
        }

        public short YSuperscriptXSize
        {
            get
            {
                return _ySuperscriptXSize;
            }
        }

        public short YSuperscriptYSize
        {
            get
            {
                return _ySuperscriptYSize;
            }
        }

        public short YSuperscriptXOffset
        {
            get
            {
                return _ySuperscriptXOffset;
            }
        }

        public short YSuperscriptYOffset
        {
            get
            {
                return _ySuperscriptYOffset;
            }
        }

        public short YStrikeoutSize
        {
            get
            {
                return _yStrikeoutSize;
            }
        }

        public short YStrikeoutPosition
        {
            get
            {
                return _yStrikeoutPosition;
            }
        }

        public ushort SFamilyClass
        {
            get
            {
                return _sFamilyClass;
            }
        }

        /// <summary>
        /// Returns the stored array itself, not a copy, so a caller's changes to it show up here.
        /// </summary>
        public byte[] Panose
        {
            get
            {
                return _panose;
            }
        }

        public uint ULUnicodeRange1
        {
            get
            {
                return _uLUnicodeRange1;
            }
        }

        public uint ULUnicodeRange2
        {
            get
            {
                return _uLUnicodeRange2;
            }
        }

        public uint ULUnicodeRange3
        {
            get
            {
                return _uLUnicodeRange3;
            }
        }

        public uint ULUnicodeRange4
        {
            get
            {
                return _uLUnicodeRange4;
            }
        }

        public byte[] AchVendId
        {
            get
            {
                return _achVendId;
            }
        }

        public ushort FSSelection
        {
            get
            {
                return _fSSelection;
            }
        }

        public ushort USFirstCharIndex
        {
            get
            {
                return _uSFirstCharIndex;
            }
        }

        public ushort USLastCharIndex
        {
            get
            {
                return _uSLastCharIndex;
            }
        }

        public short STypoAscender
        {
            get
            {
                return _sTypoAscender;
            }
        }

        public short STypoDescender
        {
            get
            {
                return _sTypoDescender;
            }
        }

        public short STypoLineGap
        {
            get
            {
                return _sTypoLineGap;
            }
        }

        public ushort USWinAscent
        {
            get
            {
                return _uSWinAscent;
            }
        }

        public ushort USWinDescent
        {
            get
            {
                return _uSWinDescent;
            }
        }

        /// <summary>
        /// Returns the shared two-element array; for a version 0 table both elements are zero.
        /// </summary>
        public uint[] ULCodePageRange
        {
            get
            {
                return _uLCodePageRange;
            }
        }

        public short SXHeight
        {
            get
            {
                return _sXHeight;
            }
        }

        public short SCapHeight
        {
            get
            {
                return _sCapHeight;
            }
        }

        public ushort USDefaultChar
        {
            get
            {
                return _uSDefaultChar;
            }
        }

        public ushort USBreakChar
        {
            get
            {
                return _uSBreakChar;
            }
        }

        public ushort USMaxContext
        {
            get
            {
                return _uSMaxContext;
            }
        }

        public void Load(Reader reader)
        {
            // Each call consumes exactly its field's size, so the order of these reads must match
            // the table layout; moving or dropping one read shifts every later field.
            _version = reader.ReadUShort();
            _xAvgCharWidth = reader.ReadShort();
            _uSWeightClass = reader.ReadUShort();
            _uSWidthClass = reader.ReadUShort();
            _fSType = reader.ReadUShort();
            _ySubscriptXSize = reader.ReadShort();
            _ySubscriptYSize = reader.ReadShort();
            _ySubscriptXOffset = reader.ReadShort();
            _ySubscriptYOffset = reader.ReadShort();
            _ySuperscriptXSize = reader.ReadShort();
            _ySuperscriptYSize = reader.ReadShort();
            _ySuperscriptXOffset = reader.ReadShort();
            _ySuperscriptYOffset = reader.ReadShort();
            _yStrikeoutSize = reader.ReadShort();
            _yStrikeoutPosition = reader.ReadShort();
            _sFamilyClass = reader.ReadUShort();
            // Panose is kept as a raw ten-byte block rather than split into separate values.
            _panose = reader.ReadBlock(10);
            _uLUnicodeRange1 = reader.ReadUInt();
            _uLUnicodeRange2 = reader.ReadUInt();
            _uLUnicodeRange3 = reader.ReadUInt();
            _uLUnicodeRange4 = reader.ReadUInt();
            _achVendId = reader.ReadBlock(4);
            _fSSelection = reader.ReadUShort();
            _uSFirstCharIndex = reader.ReadUShort();
            _uSLastCharIndex = reader.ReadUShort();
            _sTypoAscender = reader.ReadShort();
            _sTypoDescender = reader.ReadShort();
            _sTypoLineGap = reader.ReadShort();
            _uSWinAscent = reader.ReadUShort();
            _uSWinDescent = reader.ReadUShort();
            // A version 0 table ends after usWinDescent at 78 bytes. That is 10 bytes for the
            // first five fields, 20 for the ten subscript, superscript and strikeout shorts, 2 for
            // family class, 10 for panose and 16 for the Unicode ranges. The rest is 4 for the
            // vendor tag, 6 for selection and character indexes, 6 for the typo metrics and 4 for
            // the Windows metrics. Reading further would take bytes beyond the table, so the code
            // page words are zeroed instead.
            if (_version > 0)
            {
                // Version 1 adds these 8 bytes, for 86 in all.
                _uLCodePageRange[0] = reader.ReadUInt();
                _uLCodePageRange[1] = reader.ReadUInt();
            }
            else
            {
                _uLCodePageRange[0] = 0;
                _uLCodePageRange[1] = 0;
            }
            // Versions 2 and above add 10 more bytes, 96 in all; any fields that later versions
            // place after usMaxContext are not read. For versions 0 and 1 these five fields are
            // left untouched, so they stay zero on a new instance or keep the values of an earlier
            // Load.
            if (_version > 1)
            {
                _sXHeight = reader.ReadShort();
                _sCapHeight = reader.ReadShort();
                _uSDefaultChar = reader.ReadUShort();
                _uSBreakChar = reader.ReadUShort();
                _uSMaxContext = reader.ReadUShort();
            }
        }
    }
}
