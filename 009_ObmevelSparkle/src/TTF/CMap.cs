/*
 * Reads a TrueType cmap table header and loads at most one Macintosh and one Windows subtable,
 * jumping to each subtable and back while walking the encoding records.
 */
namespace Obmevel.Sparkle.TTF
{
    internal class CMap
    {
        private const ushort PLATFORM_ID_MACINTOSH = 1;
        private const ushort PLATFORM_ID_WINDOWS = 3;

        private ushort _version;
        private ushort _numEncTabs;

        private CMapFormat0 _mac;
        private CMapFormat4 _win;

        public ushort Version
        {
            get
            {
                return _version;
            }
        }

        public ushort NumEncTabs
        {
            get
            {
                return _numEncTabs;
            }
        }

        public CMapFormat0 Mac
        {
            get
            {
                return _mac;
            }
        }

        public CMapFormat4 Win
        {
            get
            {
                return _win;
            }
        }

        public void Load(Reader reader)
        {
            // Subtable offsets count from the table start, so its position is saved before
            // anything is read; a table at 1000 with a record offset of 12 seeks to 1012.
            long pos = reader.Stream.Position;
            _version = reader.ReadUShort();
            _numEncTabs = reader.ReadUShort();
            for (int i = 0; i < _numEncTabs; i++)
            {
                ushort platformId = reader.ReadUShort();
                ushort encodingId = reader.ReadUShort();
                uint offset = reader.ReadUInt();
                // Saving this position and restoring it after the subtable keeps the next 8-byte
                // encoding record in step.
                long subPos = reader.Stream.Position;
                reader.Stream.Position = pos + (long)offset;
                switch (platformId)
                {
                    case PLATFORM_ID_MACINTOSH:
                        // Only the first record for each platform is loaded; later ones, and any
                        // platform other than 1 or 3, are skipped. The subtable goes to
                        // CMapFormat0 or CMapFormat4 by platform alone, with no format check here.
                        if (_mac == null)
                        {
                            _mac = new CMapFormat0();
                            _mac.Load(reader);
                        }
                        break;
                    case PLATFORM_ID_WINDOWS:
                        if (_win == null)
                        {
                            _win = new CMapFormat4();
                            _win.EncodingId = encodingId;
                            _win.Load(reader);
                        }
                        break;
                }
                reader.Stream.Position = subPos;
            }
        }
    }
}
