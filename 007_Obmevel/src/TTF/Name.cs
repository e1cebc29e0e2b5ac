using System.Text;

namespace Obmevel.TTF
{
    /// <summary>
    /// Naming table. Names holds the strings of name ids 0 to MaxNameRecords - 1 (6 is the
    /// PostScript name), empty where the font has none; a Windows record wins over a Mac one.
    /// </summary>
    internal class Name
    {
        private string[] _names;

        public Name()
        {
            _names = new string[Defs.MaxNameRecords];
            for (int i = 0; i < _names.Length; i++)
            {
                _names[i] = "";
            }
        }

        public string[] Names
        {
            get { return _names; }
        }

        /// <summary>
        /// Reads from the table start: format, record count, string offset, then 12-byte records
        /// of platform, encoding, language, name id, length and offset.
        /// </summary>
        public void Load(Reader reader)
        {
            long start = reader.Stream.Position;
            reader.ReadUShort();
            int count = reader.ReadUShort();
            int stringOffset = reader.ReadUShort();
            NameReference[] references = new NameReference[_names.Length];
            for (int i = 0; i < count; i++)
            {
                ushort platform = reader.ReadUShort();
                reader.ReadUShort();
                reader.ReadUShort();
                ushort nameId = reader.ReadUShort();
                ushort length = reader.ReadUShort();
                ushort offset = reader.ReadUShort();
                if (nameId >= references.Length || (platform != Defs.FontPlatform.Win && platform != Defs.FontPlatform.Mac))
                {
                    continue;
                }
                if (references[nameId] == null || platform == Defs.FontPlatform.Win && references[nameId].Platform != Defs.FontPlatform.Win)
                {
                    references[nameId] = new NameReference { Platform = platform, Length = length, Offset = offset };
                }
            }
            for (int i = 0; i < references.Length; i++)
            {
                NameReference reference = references[i];
                if (reference != null)
                {
                    reader.Stream.Position = start + stringOffset + reference.Offset;
                    byte[] buffer = reader.ReadBlock(reference.Length);
                    _names[i] = reference.Platform == Defs.FontPlatform.Win
                        ? Encoding.BigEndianUnicode.GetString(buffer)
                        : Encoding.GetEncoding("ISO-8859-1").GetString(buffer);
                }
            }
        }
    }
}
