using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
    using FontVariant = Obmevel.Report.FontVariant;

    /// <summary>
    /// Represents a style class. Instead of setting each formatted string separately you
    /// can use predefined definitions for the most frequenly used format value combinations.
    /// </summary>
    public class Style
    {
        private Font _font;
        private Font _smallFont;
        private FontVariant _fontVariant;
        private Brush _brush;
        private Brush _highlight;
        private Pen _strikeout;
        private Pen _underline;
        private float _charSpacing;
        private float _wordSpacing;

        /// <summary>
        /// 构造一个Style类实例
        /// </summary>
        /// <param name="font">设置文本字体，不允许null.</param>
        /// <param name="brush">设置文本画笔，不允许为null.</param>
        public Style (Font font, Brush brush)
        {
            if (font == null)
                throw new ArgumentNullException ("font");
            if (brush == null)
                throw new ArgumentNullException ("brush");

            _font = font;
            // Optional pens and highlight start as null, and both spacings start at 0.
            _fontVariant = FontVariant.Normal;
            _brush = brush;
        }

        /// <summary>
        /// 获取或设置文本样式关联的字体
        /// </summary>
        public Font Font
        {
            get { return _font; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException ();

                if (!ReferenceEquals (_font, value))
                {
                    _font = value;
                    // The cache is cleared only when a different instance is assigned. Assigning
                    // the same font keeps the cached small font.
                    _smallFont = null; //字体发生了改变，需将小型版本字体取消，重新构建。
                }
            }
        }
        /// <summary>
        /// 获取或设置文本样式格式 Normal，高上标，低下标。
        /// </summary>
        public FontVariant FontVariant { get { return _fontVariant; } set { _fontVariant = value; } }

        /// <summary>
        /// gets or sets a brush used to draw glyphs.
        /// Cannot be null.
        /// </summary>
        public Brush Brush
        {
            get { return _brush; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException ();
                _brush = value;
            }
        }
        /// <summary>
        /// gets or sets a brush used to draw text background.
        /// </summary>
        public Brush Highlight { get { return _highlight; } set { _highlight = value; } }
        /// <summary>
        /// gets or sets a pen used to draw strikeout.
        /// </summary>
        public Pen Strikeout { get { return _strikeout; } set { _strikeout = value; } }
        /// <summary>
        /// gets or sets a pen used to draw underline.
        /// </summary>
        public Pen Underline { get { return _underline; } set { _underline = value; } }
        /// <summary>
        /// Gets or sets additional space between characters.
        /// </summary>
        public float CharSpacing { get { return _charSpacing; } set { _charSpacing = value; } }
        /// <summary>
        /// Gets or sets additional space between words.
        /// </summary>
        public float WordSpacing { get { return _wordSpacing; } set { _wordSpacing = value; } }
        /// <summary>
        /// 获取字体
        /// </summary>
        /// <returns></returns>
        internal Font GetFont ()
        {
            if (_fontVariant != FontVariant.Normal)
            {
                if (_smallFont == null)
                {
                    // Any variant other than Normal uses a half-size font. For example, 12 points
                    // gives 6. It is built on first use and cached.
                    _smallFont = _font.Resize (_font.Size * 0.5f);
                }
                return _smallFont;
            }
            else
            {
                return _font;
            }
        }

        /// <summary>
        /// Returns hash code for style object.
        /// </summary>
        public override int GetHashCode ()
        {
            // Optional members are mixed in only when they are set, which matches Equals treating
            // two nulls as equal. Every field here can be changed, so a style stored as a hash key
            // must not be modified while stored.
            int result = _font.GetHashCode () ^ _fontVariant.GetHashCode ()
                       ^ _brush.GetHashCode () ^ _charSpacing.GetHashCode () ^ _wordSpacing.GetHashCode ();
            if (_highlight != null)
                result = result ^ _highlight.GetHashCode ();
            if (_strikeout != null)
                result = result ^ _strikeout.GetHashCode ();
            if (_underline != null)
                result = result ^ _underline.GetHashCode ();

            return result;
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        public override bool Equals (object obj)
        {
            if (obj == null)
                return false;
            if (obj == this)
                return true;

            if (obj is Style)
            {
                Style s = (Style)obj;
                // The cached small font is derived from the font, so it takes no part in equality
                // or the hash.
                if (_font.Equals (s.Font)
                    && _fontVariant == s.FontVariant
                    && _brush.Equals (s.Brush)
                    && _charSpacing == s.CharSpacing
                    && _wordSpacing == s.WordSpacing)
                {
                    // object.Equals counts two nulls as equal and one null as unequal.
                    if (!object.Equals (_highlight, s.Highlight))
                        return false;
                    if (!object.Equals (_strikeout, s.Strikeout))
                        return false;
                    if (!object.Equals (_underline, s.Underline))
                        return false;
                    return true;
                }
            }
            return false;
        }
    }
}
