namespace Obmevel.TTF
{
    /// <summary>
    /// Maximum profile table; only the glyph count is kept.
    /// </summary>
    internal class MaxP
    {
        private ushort _numGlyphs;

        public ushort NumGlyphs
        {
            get { return _numGlyphs; }
        }

        /// <summary>
        /// The glyph count follows the 4-byte version.
        /// </summary>
        public void Load(Reader reader)
        {
            reader.Stream.Position += 4;
            _numGlyphs = reader.ReadUShort();
        }
    }
}
