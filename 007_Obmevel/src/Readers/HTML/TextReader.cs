/*
 * Turns a small subset of HTML into runs of styled text and images added to a Text object. Read
 * walks the elements from the markup parser. It keeps the current font name, size, bold, italic,
 * underline, color and hyperlink as local state, and passes each text run to Text.AddContent with
 * the Style built from that state. Only the tags b, i, u, font, a, br, p and img are acted on,
 * matched case-insensitively; other tags are skipped, but the text inside them is kept. Pens,
 * brushes, fonts and styles are cached for each reader, so runs with the same formatting share one
 * Style object.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel.Report;
using Obmevel.Report.Text;
using Image = Obmevel.Graphics.Image;

namespace Obmevel.Readers.HTML
{
    internal class TextReader
    {
        /// <summary>
        /// Static table from lower-case tag names to SymbolType values, built once and shared by
        /// all readers.
        /// </summary>
        private static Dictionary<string, short> _symbols;

        static TextReader()
        {
            _symbols = new Dictionary<string, short>(10);

            _symbols.Add("b", (short)SymbolType.B);
            _symbols.Add("i", (short)SymbolType.I);
            _symbols.Add("u", (short)SymbolType.U);
            _symbols.Add("font", (short)SymbolType.Font);
            _symbols.Add("a", (short)SymbolType.A);
            _symbols.Add("br", (short)SymbolType.Br);
            _symbols.Add("p", (short)SymbolType.P);
            _symbols.Add("img", (short)SymbolType.Img);
        }

        private Report.Report _report;

        /// <summary>
        /// The caches live as long as this reader, so they keep every distinct combination met
        /// across all Read calls.
        /// </summary>
        private Dictionary<PenHashKey, Pen> _penHash;
        private Dictionary<Color, Brush> _brushHash;
        private Dictionary<FontHashKey, Font> _fontHash;
        private Dictionary<StyleHashKey, Style> _styleHash;

        public TextReader(Report.Report report)
        {
            _report = report;
            _penHash = new Dictionary<PenHashKey, Pen>(25);
            _brushHash = new Dictionary<Color, Brush>(25);
            _fontHash = new Dictionary<FontHashKey, Font>(25);
            _styleHash = new Dictionary<StyleHashKey, Style>(25);
        }

        /// <summary>
        /// Adds content to text in document order and returns when the parser has no more elements,
        /// closing the string reader at that point.
        /// </summary>
        public void Read(Text text, string content)
        {
            // Every call starts from Arial 12 black with no bold, italic, underline or link.
            // Formatting left open at the end of an earlier call does not carry over.
            string name = "Arial";
            float size = 12.0F;
            bool bold = false;
            bool italic = false;
            bool underline = false;
            Color color = Obmevel.Graphics.Colors.Black;

            Font font = GetFont(name, size, bold, italic);
            Brush brush = GetBrush(color);
            Pen pen = null;

            Style style = GetStyle(font, brush, pen);

            Hyperlink hyperlink = null;

            // Each font tag saves name, size and color here so that its closing tag can restore
            // them; bold, italic and underline are not saved.
            Stack<FontState> stack = new Stack<FontState>();

            StringReader reader = new StringReader(content);
            Reader parser = new Reader(reader);

            // True when nothing has been output yet or the last output was a space or a break. It
            // is used to collapse runs of whitespace into one space and to drop whitespace at the
            // start and after br or p.
            bool ws = true;

            while (true)
            {
                Element element = parser.Next();

                if (element == null)
                {
                    reader.Close();
                    return;
                }

                switch (element.Type)
                {
                    case ElementType.StartTag:
                        {
                            string url;
                            Image image;

                            StartTag startTag = (StartTag)element;
                            string tag = startTag.Name.ToLower();

                            // continue skips to the next element of the outer loop, not just out
                            // of the switch.
                            if (!_symbols.ContainsKey(tag))
                                continue;

                            short symbol = _symbols[tag];

                            switch (symbol)
                            {
                                // b, i and u are plain on/off flags, not counters. With nested
                                // <b><b>..</b>, bold ends at the first closing tag.
                                case (short)SymbolType.B:
                                    bold = true;
                                    font = GetFont(name, size, bold, italic);
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.I:
                                    italic = true;
                                    font = GetFont(name, size, bold, italic);
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.U:
                                    underline = true;
                                    // The underline pen takes the current color and font size, so
                                    // its thickness follows the text size.
                                    pen = GetPen(color, size);
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.Font:
                                    stack.Push(new FontState(name, size, color));

                                    // face is read first and name second, so when both are present
                                    // name wins.
                                    name = startTag.GetAttribute("face", name);
                                    name = startTag.GetAttribute("name", name);

                                    if (name == "Symbol" || name == "System")
                                        name = "Arial";

                                    try
                                    {
                                        string sizeString = startTag.GetAttribute("size", (string)null);

                                        if (sizeString != null)
                                        {
                                            // A leading + or - changes the current size and any
                                            // other value replaces it. From 12, "+2" gives 14,
                                            // "-3" gives 9 and "8" gives 8; a bare "+" or "-"
                                            // leaves the size as it was.
                                            switch (sizeString[0])
                                            {
                                                case '+':

                                                    if (sizeString.Length > 1)
                                                    {
                                                        sizeString = sizeString.Substring(1, sizeString.Length - 1);
                                                        size += Convert.ToSingle(sizeString, Converter.NumberFormatInfo);
                                                    }

                                                    break;
                                                case '-':

                                                    if (sizeString.Length > 1)
                                                    {
                                                        sizeString = sizeString.Substring(1, sizeString.Length - 1);
                                                        size -= Convert.ToSingle(sizeString, Converter.NumberFormatInfo);
                                                    }

                                                    break;
                                                default:

                                                    size = Convert.ToSingle(sizeString, Converter.NumberFormatInfo);

                                                    break;
                                            }

                                            // A size that ends at zero or below falls back to 12.
                                            // From 12, "-20" gives -8 and then 12.
                                            if (size <= 0)
                                                size = 12.0F;
                                        }
                                    }
                                    catch
                                    {
                                    }

                                    // An unparsable size, including an empty string, lands in the
                                    // empty catch and keeps the previous size. color is still
                                    // applied, because it is read after the try.
                                    color = startTag.GetAttribute("color", color);
                                    font = GetFont(name, size, bold, italic);
                                    brush = GetBrush(color);

                                    // The pen is rebuilt only while underline is on, so it picks
                                    // up the new color and size.
                                    if (underline)
                                        pen = GetPen(color, size);
                                    else
                                        pen = null;

                                    style = GetStyle(font, brush, pen);

                                    break;
                                case (short)SymbolType.A:

                                    // An a tag without href keeps the current hyperlink, including
                                    // one from an earlier a tag that is still open.
                                    url = startTag.GetAttribute("href", (string)null);

                                    if (url == null)
                                        continue;

                                    hyperlink = new Hyperlink(url);

                                    break;
                                case (short)SymbolType.Br:
                                    // The break uses the current style and link. ws is set so that
                                    // whitespace right after the break is dropped.
                                    text.AddContent("\n", style, hyperlink);
                                    ws = true;
                                    break;
                                case (short)SymbolType.P:
                                    text.AddContent("\n\n", style, hyperlink);
                                    ws = true;
                                    break;
                                case (short)SymbolType.Img:

                                    try
                                    {
                                        // A report Callback takes precedence over the Delegates.
                                        // With a Callback, its LoadImage stream is tried first,
                                        // then the path from ResolvePath if that file exists.
                                        // Without one, LoadImageDelegate is tried first, then
                                        // ResolvePathDelegate; src itself is tried as a file path
                                        // only when no path delegate is set.
                                        string src = startTag.GetAttribute("src", (string)null);

                                        if (src != null)
                                        {
                                            image = null;

                                            if (_report.Callback != null)
                                            {
                                                Stream stream = _report.Callback.LoadImage(src);

                                                if (stream != null)
                                                    image = new Image(stream);

                                                if (image == null)
                                                {
                                                    string path = _report.Callback.ResolvePath(src);

                                                    if (!string.IsNullOrEmpty(path) && File.Exists(path))
                                                        image = new Image(path);
                                                }
                                            }
                                            else
                                            {
                                                if (_report.Delegates.LoadImageDelegate != null)
                                                {
                                                    Stream stream = _report.Delegates.LoadImageDelegate.Invoke(src);

                                                    if (stream != null)
                                                        image = new Image(stream);
                                                }

                                                if (image == null)
                                                {
                                                    if (_report.Delegates.ResolvePathDelegate != null)
                                                    {
                                                        string path = _report.Delegates.ResolvePathDelegate.Invoke(src);

                                                        if (!string.IsNullOrEmpty(path) && File.Exists(path))
                                                            image = new Image(path);
                                                    }
                                                    else if (File.Exists(src))
                                                        image = new Image(src);
                                                }
                                            }

                                            if (image != null)
                                            {
                                                // Width and height stay null unless the attribute is
                                                // present. When it is, the pixel value is converted
                                                // to points, with the image's own pixel size passed
                                                // to GetAttribute as the default.
                                                float? width = null;
                                                if (startTag.ContainsAttribute("width"))
                                                    width = Converter.PixelsToPoints(startTag.GetAttribute("width", image.Width));

                                                float? height = null;
                                                if (startTag.ContainsAttribute("height"))
                                                    height = Converter.PixelsToPoints(startTag.GetAttribute("height", image.Height));

                                                Report.Text.Blocks.IImage textImage = text.AddImage(image, width, height, hyperlink);

                                                BaselineAlignment alignment = BaselineAlignment.Baseline;

                                                // The comparison is case-sensitive, and an
                                                // unrecognized align value keeps Baseline.
                                                string align = startTag.GetAttribute("align", "baseline");

                                                if (align == "baseline")
                                                    alignment = BaselineAlignment.Baseline;
                                                if (align == "top")
                                                    alignment = BaselineAlignment.Top;
                                                if (align == "middle")
                                                    alignment = BaselineAlignment.Middle;
                                                if (align == "bottom")
                                                    alignment = BaselineAlignment.Bottom;

                                                textImage.Alignment = alignment;
                                            }
                                        }

                                        // ws is cleared even when src is missing or no image was
                                        // found, as long as nothing threw. Any exception skips the
                                        // whole tag silently and leaves ws unchanged.
                                        ws = false;
                                    }
                                    catch
                                    {
                                    }

                                    break;
                            }

                            break;
                        }
                    case ElementType.EndTag:
                        {
                            EndTag endTag = (EndTag)element;
                            string tag = endTag.Name.ToLower();

                            if (!_symbols.ContainsKey(tag))
                                continue;

                            short symbol = _symbols[tag];

                            switch (symbol)
                            {
                                case (short)SymbolType.B:
                                    bold = false;
                                    font = GetFont(name, size, bold, italic);
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.I:
                                    italic = false;
                                    font = GetFont(name, size, bold, italic);
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.U:
                                    underline = false;
                                    pen = null;
                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.Font:

                                    // A closing font tag with no matching open tag is ignored, so
                                    // the stack is never popped while empty.
                                    if (stack.Count <= 0)
                                        continue;

                                    FontState state = stack.Pop();
                                    name = state.Name;
                                    size = state.Size;
                                    color = state.Color;
                                    font = GetFont(name, size, bold, italic);
                                    brush = GetBrush(color);

                                    // Bold, italic and underline keep their current values; only
                                    // name, size and color come back from the saved state.
                                    if (underline)
                                        pen = GetPen(color, size);
                                    else
                                        pen = null;

                                    style = GetStyle(font, brush, pen);
                                    break;
                                case (short)SymbolType.A:
                                    // Any closing a tag ends the link, even after several opening
                                    // a tags, because links do not nest.
                                    hyperlink = null;
                                    break;
                            }
                            break;
                        }

                    case ElementType.Content:
                    {
                        string value = ((Content)element).Text;

                        // Empty text runs are skipped, so they neither add content nor clear ws.
                        if (string.IsNullOrEmpty(value))
                            continue;

                        text.AddContent(value, style, hyperlink);
                        ws = false;
                            
                        break;
                    }

                    case ElementType.WhiteSpace:
                    {
                        // Consecutive whitespace elements give at most one space, and none at the
                        // start or right after br, p or another space.
                        if (ws)
                            continue;

                        text.AddContent(" ", style, hyperlink);
                        ws = true;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Returns a cached solid pen keyed by color and the scaled thickness. A 15-point font
        /// gives a 1-point underline.
        /// </summary>
        private Pen GetPen(Color color, float size)
        {
            size /= 15.0F; // 1, 2, 3, 4, 5, 6, 7 -> 0.067, 0.133, 0.2, 0.267, 0.333, 0.4, 0.467

            PenHashKey key = new PenHashKey(color, size);

            if (_penHash.ContainsKey(key))
                return _penHash[key];

            Pen pen = new Pen(color, size, DashStyle.Solid, LineCap.Flat, LineJoin.Miter, 10);

            _penHash.Add(key, pen);
            return pen;
        }

        /// <summary>
        /// Keeps one SolidColorBrush per color, keyed by the Color value itself.
        /// </summary>
        private Brush GetBrush(Color color)
        {
            if (_brushHash.ContainsKey(color))
                return _brushHash[color];

            SolidColorBrush brush = new SolidColorBrush(color);

            _brushHash.Add(color, brush);
            return brush;
        }

        /// <summary>
        /// The report's FontManager is asked first. Otherwise a System.Drawing font is built with
        /// Bold and Italic style flags added to Regular as needed, then wrapped, and the
        /// System.Drawing font is disposed right after the wrapper is made. Either result is cached
        /// under name, size, bold and italic, so the FontManager is asked once per combination.
        /// </summary>
        private Font GetFont(string name, float size, bool bold, bool italic)
        {
            FontHashKey key = new FontHashKey(name, size, bold, italic);

            if (_fontHash.ContainsKey(key))
                return _fontHash[key];

            Font font = null;

            if (_report.FontManager.ContainsFont(name, size, bold, italic))
                font = _report.FontManager.GetFont(name, size, bold, italic);
            else
            {
                System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
                if (bold)
                    style |= System.Drawing.FontStyle.Bold;
                if (italic)
                    style |= System.Drawing.FontStyle.Italic;

                System.Drawing.Font temp = new System.Drawing.Font(name, size, style);
                font = new Wrappers.GDIPlus.Font(temp);
                temp.Dispose();
            }

            _fontHash.Add(key, font);
            return font;
        }

        /// <summary>
        /// A Style joins font and brush, with the pen as its underline or null for none. Keys
        /// compare the three parts with Equals, so the cached objects returned by the other getters
        /// always find the same entry.
        /// </summary>
        private Style GetStyle(Font font, Brush brush, Pen pen)
        {
            StyleHashKey key = new StyleHashKey(font, brush, pen);

            if (_styleHash.ContainsKey(key))
                return _styleHash[key];

            Style style = new Style(font, brush);
            style.Underline = pen;
            _styleHash.Add(key, style);
            return style;
        }

        /// <summary>
        /// Key for the pen cache: two keys are equal when color and thickness match exactly. The
        /// hash XORs the two parts.
        /// </summary>
        private class PenHashKey
        {
            private Color _color;
            private float _size;

            public PenHashKey(Color color, float size)
            {
                _color = color;
                _size = size;
            }

            public Color Color
            {
                get { return _color; }
            }

            public float Size
            {
                get { return _size; }
            }

            public override int GetHashCode()
            {
                return _color.GetHashCode() ^ _size.GetHashCode();
            }

            public override bool Equals(object key)
            {
                if (key == null)
                    return false;
                if (key == this)
                    return true;

                if (key is PenHashKey)
                {
                    PenHashKey hashKey = (PenHashKey)key;

                    if ( _color.Equals(hashKey.Color) &&
                            _size == hashKey.Size)
                        return true;

                }

                return false;
            }
        }

        /// <summary>
        /// Key for the font cache: two keys are equal when name, size, bold and italic all match.
        /// Names are compared with string ==, which is case-sensitive, so "Arial" and "arial" are
        /// cached separately.
        /// </summary>
        private class FontHashKey
        {
            private string _name;
            private float _size;
            private bool _bold;
            private bool _italic;

            public FontHashKey(string name, float size, bool bold, bool italic)
            {
                _name = name;
                _size = size;
                _bold = bold;
                _italic = italic;
            }

            public string Name
            {
                get { return _name; }
            }

            public float Size
            {
                get { return _size; }
            }

            public bool Bold
            {
                get { return _bold; }
            }

            public bool Italic
            {
                get { return _italic; }
            }

            public override int GetHashCode()
            {
                return _name.GetHashCode() ^ _size.GetHashCode() ^ _bold.GetHashCode() ^ _italic.GetHashCode();
            }

            public override bool Equals(object key)
            {
                if (key == null)
                    return false;
                if (key == this)
                    return true;

                if (key is FontHashKey)
                {
                    FontHashKey hashKey = (FontHashKey)key;

                    if (_name == hashKey.Name &&
                            _size == hashKey.Size &&
                            _bold == hashKey.Bold &&
                            _italic == hashKey.Italic)
                        return true;

                }

                return false;
            }
        }

        /// <summary>
        /// Key for the style cache. The pen may be null: the hash leaves it out, Equals treats two
        /// null pens as equal, and a null pen never equals a non-null one.
        /// </summary>
        private class StyleHashKey
        {
            private Font _font;
            private Brush _brush;
            private Pen _pen;

            public StyleHashKey(Font font, Brush brush, Pen pen)
            {
                _font = font;
                _brush = brush;
                _pen = pen;
            }

            public Font Font
            {
                get { return _font; }
            }

            public Brush Brush
            {
                get { return _brush; }
            }

            public Pen Pen
            {
                get { return _pen; }
            }

            public override int GetHashCode()
            {
                int code = _font.GetHashCode() ^ _brush.GetHashCode();
                
                if ( _pen != null )
                    code ^= _pen.GetHashCode();
                
                return code;
            }

            public override bool Equals(object obj)
            {
                if (obj == null)
                    return false;
                if (obj == this)
                    return true;

                if (obj is StyleHashKey)
                {
                    StyleHashKey hashKey = (StyleHashKey)obj;

                    if (_font.Equals(hashKey.Font) && _brush.Equals(hashKey.Brush))
                    {
                        if (_pen == null)
                        {
                            if (hashKey.Pen != null)
                                return false;
                        }
                        else if (!_pen.Equals(hashKey.Pen))
                            return false;

                        return true;
                    }
                }

                return false;
            }
        }
    }
}
