namespace Obmevel.WMF
{
    /// <summary>
    /// Brush from a CreateBrushIndirect record: style, color and hatch. Hatched and pattern brushes
    /// fill with their color.
    /// </summary>
    internal class Brush : Object
    {
        private short _style;
        private Graphics.Color _color;

        public Brush()
        {
            _color = Graphics.Colors.White;
        }

        public override ObjectType Type
        {
            get { return ObjectType.Brush; }
        }

        public override void Load(Reader reader)
        {
            _style = reader.ReadShort();
            _color = reader.ReadRGBColor();
            reader.ReadShort();
        }

        /// <summary>
        /// Null for the null brush, so nothing is filled.
        /// </summary>
        public Graphics.Brush GetBrush()
        {
            if (_style == Defs.BrushStyle.Null)
            {
                return null;
            }
            return new Graphics.SolidColorBrush(_color);
        }
    }
}
