using System;
using System.Text;

namespace Obmevel.WMF
{
    /// <summary>
    /// Font from a CreateFontIndirect record (a LOGFONT): height, escapement, weight, italic,
    /// underline, strikeout and face name.
    /// </summary>
    internal class Font : Object
    {
        private short _height;
        private short _escapement;
        private FontStyle _style;
        private string _face;

        public override ObjectType Type
        {
            get { return ObjectType.Font; }
        }

        /// <summary>
        /// Escapement in tenths of a degree, counter-clockwise.
        /// </summary>
        public short Escapement
        {
            get { return _escapement; }
        }

        public override void Load(Reader reader)
        {
            _height = reader.ReadShort();
            reader.ReadShort(); // width
            _escapement = reader.ReadShort();
            reader.ReadShort(); // orientation
            _style = reader.ReadShort() >= Defs.BoldThreshold ? FontStyle.Bold : FontStyle.Regular;
            if (reader.ReadByte() != 0) _style |= FontStyle.Italic;
            if (reader.ReadByte() != 0) _style |= FontStyle.Underline;
            if (reader.ReadByte() != 0) _style |= FontStyle.Strikeout;
            reader.ReadBlock(5); // charset, precisions, quality, pitch and family
            byte[] face = reader.ReadBlock(32);
            int length = Array.IndexOf(face, (byte)0);
            _face = Encoding.GetEncoding("ISO-8859-1").GetString(face, 0, length < 0 ? face.Length : length);
        }

        /// <summary>
        /// The registered font of that face and style at the height scaled to output units; the
        /// font manager falls back to Arial for a face it does not know.
        /// </summary>
        public Graphics.Font GetFont(State state, Graphics.FontManager fm)
        {
            float size = Math.Abs(_height * state.ScaleY / state.ExtentY);
            if (size <= 0) size = 1;
            return fm.GetFont(_face, size, (_style & FontStyle.Bold) != 0, (_style & FontStyle.Italic) != 0);
        }
    }
}
