namespace Obmevel.TTF
{
    /// <summary>
    /// Horizontal header table; only the count of long horizontal metrics is kept.
    /// </summary>
    internal class HHea
    {
        private ushort _numberOfHMetrics;

        public ushort NumberOfHMetrics
        {
            get { return _numberOfHMetrics; }
        }

        /// <summary>
        /// The count is the last field, 34 bytes after the table start.
        /// </summary>
        public void Load(Reader reader)
        {
            reader.Stream.Position += 34;
            _numberOfHMetrics = reader.ReadUShort();
        }
    }
}
