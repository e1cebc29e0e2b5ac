namespace Obmevel.TTF
{
    /// <summary>
    /// Reads the fixed header of the PostScript table; the fields are consumed in declaration
    /// order.
    /// </summary>
    internal class Post
    {
        // PostScript information.
        private int _formatType;
        /// <summary>
        /// Kept as the raw 32-bit value read, with no scaling or conversion applied here.
        /// </summary>
        private int _italicAngle;
        private short _underlinePosition;
        private short _underlineThickness;
        private uint _isFixedPitch;
        private uint _minMemType42;
        private uint _maxMemType42;
        private uint _minMemType1;
        private uint _maxMemType1;

        public int FormatType
        {
            get
            {
                return _formatType;
            }
        }

        public int ItalicAngle
        {
            get
            {
                return _italicAngle;
            }
        }

        public short UnderlinePosition
        {
            get
            {
                return _underlinePosition;
            }
        }

        public short UnderlineThickness
        {
            get
            {
                return _underlineThickness;
            }
        }

        public uint IsFixedPitch
        {
            get
            {
                return _isFixedPitch;
            }
        }

        public uint MinMemType42
        {
            get
            {
                return _minMemType42;
            }
        }

        public uint MaxMemType42
        {
            get
            {
                return _maxMemType42;
            }
        }

        public uint MinMemType1
        {
            get
            {
                return _minMemType1;
            }
        }

        public uint MaxMemType1
        {
            get
            {
                return _maxMemType1;
            }
        }

        /// <summary>
        /// The reader must sit at the table's first byte. Each field is read in turn, so reordering
        /// these reads shifts every later value.
        /// </summary>
        public void Load(Reader reader)
        {
            // Stored as read; no check is made against any known format value.
            _formatType = reader.ReadInt();
            _italicAngle = reader.ReadInt();
            _underlinePosition = reader.ReadShort();
            _underlineThickness = reader.ReadShort();

            // if any value isn't 0, than we have a fixed-pitch font.
            _isFixedPitch = reader.ReadUInt();

            // how many bytes do we need if being into memory type42.
            _minMemType42 = reader.ReadUInt();

            // how many bytes do we need if being into memory type42.
            _maxMemType42 = reader.ReadUInt();

            // how many bytes do we need if being into memory type1.
            _minMemType1 = reader.ReadUInt();

            // how many bytes do we need if being into memory type1.
            _maxMemType1 = reader.ReadUInt();
        }
    }
}
