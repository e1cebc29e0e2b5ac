/*
 * Turns an HTML-like stream into styled text runs, images and bulleted lists inside a report
 * container. Load pulls elements one at a time from a Reader and tracks the current font name,
 * size index, style flags, color and hyperlink as local state. Text goes into the current text
 * block, which is created only when something is first written to it. Start and end tags change
 * that state: font tags save and restore it on a stack, and paragraph and div tags save the style
 * flags and close the current block. GetStyle, GetFont and GetBrush cache what they build in
 * per-instance dictionaries, so a combination seen again returns the same object.
 */
using System;

using System.IO;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Text;
using Obmevel.Utils;
using Obmevel.Report.List;
using Obmevel.HTML;

namespace Obmevel.Parsers
{
    public class HTMLParser
    {
        /// <summary>
        /// Runs once per type and fills the tag table shared by every parser. Keys are lowercase
        /// because Load lowercases tag names before lookup. Any tag not listed here fails the
        /// ContainsKey check and is ignored, along with its attributes.
        /// </summary>
        static HTMLParser()
        {
            _symbols = new Dictionary<string, short>(100);
            _symbols.Add("b", Bold);
            _symbols.Add("i", Italic);
            _symbols.Add("u", Udnerline);
            _symbols.Add("font", Font);
            _symbols.Add("a", Href);
            _symbols.Add("br", Break);
            _symbols.Add("p", Paragraph);
            _symbols.Add("div", Div);
            _symbols.Add("img", Images);
            _symbols.Add("ul", UnorderedList);
            _symbols.Add("ol", OrderedList);
            _symbols.Add("li", ListItem);
        }

        #region / *** public methods *** /

        /// <summary>
        /// Each instance gets its own caches, so style, font and brush objects are reused within
        /// one parser but not across parsers. The base size 3 is an index into _fontSizes, not a
        /// point size; index 3 maps to 12 points.
        /// </summary>
        public HTMLParser()
        {
            _brushHash = new Dictionary<Obmevel.Graphics.Color, Obmevel.Graphics.Brush>(25);
            _fontHash = new Dictionary<Obmevel.Graphics.Font.HashKey, Obmevel.Graphics.Font>(25);
            _styleHash = new Dictionary<Report.Text.Style.ShortHashKey, Report.Text.Style>(25);

            _baseFontSize = 3;
        }

        /// <summary>
        /// Reads the stream until the Reader returns null, then closes the StreamReader, which also
        /// closes the stream passed in. Content is appended to the given container in document
        /// order.
        /// </summary>
        public void Load(IContainer container, FileStream stream)
        {
            // set up initial values
            string curFontName = _fontName;
            // Holds an HTML size index, nominally 0 to 7. GetFont clamps it and converts it to
            // points.
            float curFontSize = _baseFontSize;
            FontStyle curFontStyle = FontStyle.Regular;
            Color curColor = Colors.Black;

            Report.Text.Style curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), GetBrush(curColor));
            Hyperlink curHyperlink = null;

            // Every text block created below, including list item text, gets these spacings and
            // this interval.
            Report.Text.Pattern textPattern = new Report.Text.Pattern();
            textPattern.Spacings.All = 5;
            textPattern.Interval = 2;

            IText curText = null;

            Report.List.Pattern listPattern = new Report.List.Pattern();
            listPattern.Spacings.All = 5;
            // The bullet style is fixed to red Arial and does not follow the current font or
            // color.
            listPattern.Bullets.Style = new Report.Text.Style(Fonts.Arial, Brushes.Red);

            Report.List.IList curList = null;

            // saved states
            Stack<FontState> fontStates = new Stack<FontState>();
            // Saves the bold, italic and underline flags at each paragraph or div open, so the
            // matching close can restore them.
            Stack<FontStyle> fontExStates = new Stack<FontStyle>();

            StreamReader reader = new StreamReader(stream);
            Reader parser = new Reader(reader);
            // True when the last output was a space, a line break or the start of a block.
            // Whitespace is then dropped, so leading whitespace is skipped and runs of whitespace
            // collapse to a single space.
            bool space = true;

            // read through contents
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
                    case ElementType.Content:
                        string text = ((Content)element).Text;
                        // Null or empty content adds nothing and leaves the whitespace state
                        // unchanged.
                        if (text != null && text != string.Empty)
                        {
                            // The block is created on first use, so an empty paragraph adds no
                            // text object to the container.
                            if (curText == null)
                            {
                                curText = container.AddText();
                                textPattern.Apply(curText);
                            }

                            curText.AddContent(text, curStyle, curHyperlink);
                            space = false;
                        }
                        break;

                    case ElementType.WhiteSpace:
                        // Only the first whitespace element after visible output is written. For
                        // example, "a  \n b" produces "a b".
                        if (space == false)
                        {
                            if (curText == null)
                            {
                                curText = container.AddText();
                                textPattern.Apply(curText);
                            }

                            curText.AddContent(' ', curStyle, curHyperlink);
                            space = true;
                        }
                        break;

                    case ElementType.StartTag:
                        StartTag startTag = (StartTag)element;
                        // Lowercasing makes tag matching case-insensitive, so <B> and <b> are
                        // handled the same way.
                        string startName = startTag.Name.ToLower();

                        if (_symbols.ContainsKey(startName))
                        {
                            int tagType = _symbols[startName];

                            switch (tagType)
                            {
                                case Bold:
                                    // Style flags are set and cleared, not counted. With
                                    // <b><b>x</b>y, the single </b> clears bold, so y is not bold.
                                    curFontStyle |= FontStyle.Bold;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Italic:
                                    curFontStyle |= FontStyle.Italic;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Udnerline:
                                    curFontStyle |= FontStyle.Underline;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Font:
                                    // Only name, size and color are saved. The style flags are
                                    // handled separately by the b, i and u tags and by paragraph
                                    // and div tags.
                                    fontStates.Push(new FontState(curFontName, curFontSize, curColor));

                                    curFontName = startTag.GetAttribute("face", curFontName);
                                    // If both attributes are present, "name" is read second and
                                    // wins over "face".
                                    curFontName = startTag.GetAttribute("name", curFontName);
                                    // An empty name, "Symbol" or "System" falls back to the
                                    // default font name.
                                    if (curFontName == "" || curFontName == "Symbol" || curFontName == "System") curFontName = _fontName;

                                    try
                                    {
                                        // A signed value is relative to the base index 3 and a
                                        // bare number is absolute. "+2" gives 5 (18 pt), "-1"
                                        // gives 2 (10 pt) and "+9" gives 12, which GetFont clamps
                                        // to 7 (36 pt). A lone "+" or "-" leaves the size
                                        // unchanged. A non-numeric value throws, the empty catch
                                        // swallows it, and the previous size is kept.
                                        string size = startTag.GetAttribute("size", string.Empty);
                                        if (!String.IsNullOrEmpty(size))
                                        {
                                            switch (size[0])
                                            {
                                                case '+':
                                                    if (size.Length > 1)
                                                    {
                                                        size = size.Substring(1, size.Length - 1);
                                                        curFontSize = _baseFontSize + Convert.ToInt32(size);
                                                    }
                                                    break;

                                                case '-':
                                                    if (size.Length > 1)
                                                    {
                                                        size = size.Substring(1, size.Length - 1);
                                                        curFontSize = _baseFontSize - Convert.ToInt32(size);
                                                    }
                                                    break;

                                                default:
                                                    curFontSize = Convert.ToInt32(size);
                                                    break;
                                            }
                                        }
                                    }
                                    catch { }

                                    // Without a color attribute the current color is kept. The
                                    // style is rebuilt even when nothing changed, and the caches
                                    // return the existing objects in that case.
                                    curColor = startTag.GetAttribute("color", curColor);
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), GetBrush(curColor));
                                    break;

                                case Href:
                                    // The link replaces any open one rather than stacking. A
                                    // closing </a> clears all links, including an outer one.
                                    curHyperlink = new Report.Text.Hyperlink(startTag.GetAttribute("href", string.Empty));
                                    break;

                                case Break:
                                    if (curText == null)
                                    {
                                        curText = container.AddText();
                                        textPattern.Apply(curText);
                                    }

                                    // The line break is written into the current block and does
                                    // not start a new one. Setting space afterwards drops
                                    // whitespace that follows the break.
                                    curText.AddContent("\n", curStyle, curHyperlink);
                                    space = true;
                                    break;

                                case Paragraph:
                                case Div:
                                    // The flags are saved but not reset, so formatting open before
                                    // a paragraph carries into it. Clearing curText makes the next
                                    // output start a new block in the container.
                                    fontExStates.Push(curFontStyle);

                                    curHyperlink = null;
                                    curText = null;
                                    space = true;
                                    break;

                                case Images:
                                    try
                                    {
                                        string s = startTag.GetAttribute("src", string.Empty);
                                        // If loading the image or reading its attributes throws,
                                        // the empty catch skips the image and parsing continues.
                                        Obmevel.Graphics.Image image = new Obmevel.Graphics.Image(s);

                                        // Width and height default to the image's own dimensions
                                        // and are treated as pixels, then converted to points.
                                        float w = Converter.PixelsToPoints(startTag.GetAttribute("width", image.Width));
                                        float h = Converter.PixelsToPoints(startTag.GetAttribute("height", image.Height));
                                        ImageAlignment align = Report.ImageAlignment.Bottom;

                                        // The comparison is case-sensitive, and any value not
                                        // listed keeps Bottom alignment.
                                        string a = startTag.GetAttribute("align", "bottom");
                                        if (a == "top") align = Report.ImageAlignment.Top;
                                        if (a == "middle") align = Report.ImageAlignment.Middle;
                                        if (a == "bottom") align = Report.ImageAlignment.Bottom;
                                        if (a == "left") align = Report.ImageAlignment.Left;
                                        if (a == "right") align = Report.ImageAlignment.Right;

                                        image.Preferences.Compressor = Obmevel.Graphics.Image.Compressors.JPEG;
                                        if (curText == null)
                                        {
                                            curText = container.AddText();
                                            textPattern.Apply(curText);
                                        }

                                        curText.AddContent(image, new Size(w, h), align, curHyperlink);
										// Space is set to false so that whitespace after an image
										// is written rather than dropped.
										space = false;
                                        
                                   }
                                    catch { }

                                    break;

                                case UnorderedList:
                                    // The list is added to the container itself, not to the
                                    // current list item. A nested <ul> therefore starts a new
                                    // top-level list and replaces curList.
                                    curList = container.AddList();
                                    listPattern.Apply(curList);

                                    curList.Bullets.Type = BulletType.BlackCircle;

                                    curText = null;
                                    space = true;
                                    break;

                                case OrderedList:
                                    curList = container.AddList();
                                    listPattern.Apply(curList);

                                    curList.Bullets.Type = BulletType.Decimal;
                                    // Ordered lists use decimal bullets with this template, while
                                    // unordered lists keep the template from the pattern.
                                    curList.Bullets.Template = "{0}.";

                                    curText = null;
                                    space = true;
                                    break;

                                case ListItem:
                                    // A list item outside any open list is ignored, and its
                                    // content goes on in whatever block is current.
                                    if (curList != null)
                                    {
                                        // Each item gets its own text block, which receives all
                                        // content until the next item or the end of the list.
                                        curText = curList.AddItem().AddText();
                                        textPattern.Apply(curText);
                                        space = true;
                                    }
                                    break;
                            }
                        }
                        break;

                    case ElementType.EndTag:
                        EndTag endTag = (EndTag)element;
                        string endName = endTag.Name.ToLower();

                        if (_symbols.ContainsKey(endName))
                        {
                            int tagType = _symbols[endName];

                            switch (tagType)
                            {
                                case Bold:
                                    curFontStyle &= ~FontStyle.Bold;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Italic:
                                    curFontStyle &= ~FontStyle.Italic;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Udnerline:
                                    curFontStyle &= ~FontStyle.Underline;
                                    curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), curStyle.Brush);
                                    break;

                                case Font:
                                    // An unmatched </font> is ignored. A matched one restores
                                    // name, size and color but keeps the current style flags.
                                    if (fontStates.Count > 0)
                                    {
                                        FontState state = fontStates.Pop();
                                        curFontName = state.Name;
                                        curFontSize = state.Size;
                                        curColor = state.Color;

                                        curStyle = GetStyle(GetFont(curFontName, curFontSize, curFontStyle), GetBrush(curColor));
                                    }
                                    break;

                                case Href:
                                    curHyperlink = null;
                                    break;

                                case Paragraph:
                                case Div:
                                    // Restores the flags saved by the matching open tag. An
                                    // unmatched close resets them to Regular.
                                    if (fontExStates.Count > 0) curFontStyle = fontExStates.Pop(); else curFontStyle = FontStyle.Regular;

                                    curHyperlink = null;
                                    curText = null;
                                    space = true;
                                    break;

                                case UnorderedList:
                                case OrderedList:
                                    // There is no </li> case, so item text stays current until the
                                    // next <li> or the end of the list. After the list ends,
                                    // content starts a fresh block in the container.
                                    curList = null;
                                    curText = null;
                                    space = true;
                                    break;
                            }
                        }
                        break;
                }
            }
        }

        #endregion

        #region / *** private methods *** /

        /// <summary>
        /// Returns one shared Style for each font and brush pair, keyed by ShortHashKey. This works
        /// because GetFont and GetBrush themselves return cached instances.
        /// </summary>
        private Report.Text.Style GetStyle(Obmevel.Graphics.Font font, Graphics.Brush brush)
        {
            Report.Text.Style.ShortHashKey key = new Report.Text.Style.ShortHashKey(font, brush);

            if (_styleHash.ContainsKey(key))
            {
                return _styleHash[key];
            }
            else
            {
                Report.Text.Style style = new Report.Text.Style(font, brush);
                _styleHash.Add(key, style);

                return style;
            }
        }

        /// <summary>
        /// Returns one SolidColorBrush per color, created the first time that color is requested.
        /// </summary>
        private Obmevel.Graphics.Brush GetBrush(Obmevel.Graphics.Color color)
        {
            if (_brushHash.ContainsKey(color))
            {
                return _brushHash[color];
            }
            else
            {
                SolidColorBrush brush = new SolidColorBrush(color);
                _brushHash.Add(color, brush);

                return brush;
            }
        }

        /// <summary>
        /// Clamps the size index to 0..7 and truncates it toward zero before the table lookup. For
        /// example, 2.7 becomes index 2 (10 pt) and -4 becomes index 0 (6 pt). The cache key uses
        /// the resulting point size, so different indexes that clamp to the same value share one
        /// font.
        /// </summary>
        private Obmevel.Graphics.Font GetFont(string name, float size, FontStyle style)
        {
            if (size < 0) size = 0;
            if (size > 7) size = 7;

            size = _fontSizes[(int)size];

            Obmevel.Graphics.Font.HashKey key = new Obmevel.Graphics.Font.HashKey(name, size, style);

            if (_fontHash.ContainsKey(key))
            {
                return _fontHash[key];
            }
            else
            {
                Obmevel.Graphics.Font font = new Obmevel.Graphics.Font(name, size, style);
                _fontHash.Add(key, font);

                return font;
            }
        }

        #endregion

        #region / *** privates *** /

        /// <summary>
        /// These codes are the values in the tag table and the labels in Load's switches, so each
        /// one must stay distinct.
        /// </summary>
        private const short Bold = 1;
        private const short Italic = 2;
        private const short Udnerline = 3;
        private const short Font = 4;
        private const short Href = 5;
        private const short Break = 6;
        private const short Paragraph = 7;
        private const short Div = 8;
        private const short Images = 9;
        private const short UnorderedList = 10;
        private const short OrderedList = 11;
        private const short ListItem = 12;

        /// <summary>
        /// Used for the initial font and as the fallback for rejected font names.
        /// </summary>
        private const string _fontName = "Arial";

        private Dictionary<Graphics.Color, Graphics.Brush> _brushHash;
        private Dictionary<Graphics.Font.HashKey, Graphics.Font> _fontHash;
        private Dictionary<Report.Text.Style.ShortHashKey, Report.Text.Style> _styleHash;

        /// <summary>
        /// Base index that relative font sizes such as "+1" and "-2" are added to or subtracted
        /// from.
        /// </summary>
        private int _baseFontSize;
        /// <summary>
        /// Point sizes indexed by HTML size index 0 through 7. GetFont clamps its input to this
        /// range before indexing.
        /// </summary>
        private static int[] _fontSizes = new int[] { 6, 8, 10, 12, 14, 18, 24, 36 };

        /// <summary>
        /// Shared by all instances and written only by the static constructor.
        /// </summary>
        private static Dictionary<string, short> _symbols;

        #endregion
    }
}
