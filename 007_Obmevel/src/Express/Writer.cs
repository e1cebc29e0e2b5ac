/*
 * Serializes a Report to XML through an XmlTextWriter as one Report element holding Info,
 * Preferences, Resources, Styles, Bookmarks and Pages sections, in that order. Writing takes two
 * passes over the report. First the nested Collector visitor walks it, registering each font,
 * image and style it meets and giving each a string id. Then Writer walks it as a visitor itself,
 * opening an element in each Process override and closing it in the matching Exit. Shapes and text
 * refer to shared resources only through the collector's ids, and many values equal to their
 * defaults are left out of the output.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel.Utils.Deflater;

namespace Obmevel.Express
{
    using PDF = Obmevel.Report.Preferences.PDF;
    using XPS = Obmevel.Report.Preferences.XPS;
    using FontVariant = Obmevel.Report.FontVariant;
    using TextAlignment = Obmevel.Report.TextAlignment;
    using Orientation = Obmevel.Report.Orientation;

    class Writer : Visitor
    {
        Report _report;
        /// <summary>
        /// Assigned only in Write; every Save and Process method writes through it, so they can
        /// only be used while a Write call is running.
        /// </summary>
        XmlTextWriter _writer;
        /// <summary>
        /// Deflate engine applied to embedded font data only; SaveImages writes image bytes without
        /// compression.
        /// </summary>
        Engine _compressor;

        /// <summary>
        /// Rebuilt on each Write call, so generated ids such as Font1, Image1 and Style1 restart at
        /// 1 for every document written.
        /// </summary>
        Collector _collector;

        public Writer(Report report)
        {
            _report = report;
            _compressor = new Engine();
        }

        /// <summary>
        /// Opens the document, runs the collector pass, writes all sections and then closes and
        /// flushes. The collector must finish before SaveReport, because every id lookup during
        /// saving reads the collector's dictionaries.
        /// </summary>
        public void Write(XmlTextWriter writer)
        {
			_writer = writer;
			// Output is indented with one tab per level. Process(Text) switches formatting off
			// while it writes mixed content, and Exit(Text) switches it back on.
			_writer.Formatting = Formatting.Indented;
			_writer.IndentChar = '\t';
			_writer.Indentation = 1;
			_writer.QuoteChar = '"';
			_writer.WriteStartDocument();
			_writer.WriteStartElement("Report");

            // The collector visits the whole report before anything references an id. An item it
            // never registered gets null from GetId, and the string SetAttribute overload then
            // drops that attribute.
            _collector = new Collector();
            _report.Process(_collector);

			SaveReport();

			_writer.WriteEndElement();
			_writer.WriteEndDocument();
			_writer.Flush();
        }

        /// <summary>
        /// Resources and Styles are written before Pages, so the ids that page content refers to
        /// are defined earlier in the file.
        /// </summary>
        void SaveReport()
        {
            SaveInfo();
            SavePreferences();
            SaveResources();
            SaveStyles();
            SaveBookmarks();
            SavePages();
        }

        void SaveInfo()
        {
            IInfo info = _report.Info;
            _writer.WriteStartElement("Info");
			SetAttribute("Title", info.Title);
			SetAttribute("Subject", info.Subject);
			SetAttribute("Author", info.Author);
 			SetAttribute("Manager", info.Manager);
			SetAttribute("Company", info.Company);
			SetAttribute("Creator", info.Creator);
			SetAttribute("Copyright", info.Copyright);
			SetAttribute("Category", info.Category);
			SetAttribute("Keywords", info.Keywords);
			SetAttribute("Comments", info.Comments);
			SetAttribute("Created", info.Created);
			// Modified is only written when it differs from Created; when the attribute is absent,
			// the two dates are equal.
			if (!info.Modified.Equals(info.Created))
				SetAttribute("Modified", info.Modified);
            // Custom properties are read through the concrete Info type, because IInfo as used
            // here exposes no Properties member. Each one becomes a Property child with Name and
            // Value.
            foreach (KeyValuePair<string, string> property in (info as Info).Properties)
                SaveInfoProperty(property);
            _writer.WriteEndElement();
        }

        void SaveInfoProperty(KeyValuePair<string, string> property)
        {
            _writer.WriteStartElement("Property");
			SetAttribute("Name", property.Key);
			SetAttribute("Value", property.Value);
            _writer.WriteEndElement();
        }

        void SavePreferences()
        {
            _writer.WriteStartElement("Preferences");

            SavePreferences(_report.Preferences.PDF);
            SavePreferences(_report.Preferences.XPS);

            _writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the PDF element: the colour space as an attribute, then Info and Viewer children,
        /// and an Encryptor child only when SaveEncryptor finds something to record.
        /// </summary>
        void SavePreferences(PDF.IPreferences preferences)
        {
            _writer.WriteStartElement("PDF");
            SetAttribute("ColorSpace", preferences.ColorSpace.ToString());

            SaveInfo(preferences.Info);
            SaveViewer(preferences.Viewer);
            SaveEncryptor(preferences.Encryptor);

            _writer.WriteEndElement();
        }

        void SaveInfo(PDF.IInfo info)
        {
            _writer.WriteStartElement("Info");
            SetAttribute("AuthorType", info.AuthorType.ToString());
            SetAttribute("ShowCreator", info.ShowCreator);
            _writer.WriteEndElement();
        }

        void SaveViewer(PDF.IViewer viewer)
        {
            _writer.WriteStartElement("Viewer");
            SetAttribute("HideToolbar", viewer.HideToolbar);
            SetAttribute("HideMenubar", viewer.HideMenubar);
            SetAttribute("HideWindowUI", viewer.HideWindowUI);
            SetAttribute("FitWindow", viewer.FitWindow);
            SetAttribute("CenterWindow", viewer.CenterWindow);
            SetAttribute("DisplayDocTitle", viewer.DisplayDocTitle);
            _writer.WriteEndElement();
        }

        void SaveEncryptor(PDF.IEncryptor encryptor)
        {
            // The whole Encryptor element is omitted when neither password is set and the
            // permissions are not restricted, so a missing element means no encryption settings.
            if (encryptor.Password.Owner == null && encryptor.Password.User == null && !(encryptor.Permissions as PDF.Permissions).Restricted())
                return;

            _writer.WriteStartElement("Encryptor");
            SavePassword(encryptor.Password);
            SavePermissions(encryptor.Permissions);
            _writer.WriteEndElement();
        }

        void SavePassword(PDF.IPassword password)
        {
            _writer.WriteStartElement("Password");
            SetAttribute("Owner", password.Owner);
            SetAttribute("User", password.User);
            _writer.WriteEndElement();
        }

        void SavePermissions(PDF.IPermissions permissions)
        {
            _writer.WriteStartElement("Permissions");
            SetAttribute("Add", permissions.Add);
            SetAttribute("Copy", permissions.Copy);
            SetAttribute("Modify", permissions.Modify);
            SetAttribute("Print", permissions.Print);
            _writer.WriteEndElement();
        }

        void SavePreferences(XPS.IPreferences preferences)
        {
            _writer.WriteStartElement("XPS");
            SaveInfo(preferences.Info);
            _writer.WriteEndElement();
        }

        void SaveInfo(XPS.IInfo info)
        {
            _writer.WriteStartElement("Info");
            SetAttribute("CreatorType", info.CreatorType.ToString());
            _writer.WriteEndElement();
        }

        void SaveResources()
        {
            // Resources is omitted when nothing was collected. Fonts registered by resource name
            // never enter Fonts, so a report whose only fonts are resource fonts and that has no
            // images gets no Resources element.
            if (_collector.Fonts.Count == 0 && _collector.Images.Count == 0)
                return;

            _writer.WriteStartElement("Resources");
            SaveFonts();
            SaveImages();
            _writer.WriteEndElement();
        }

        void SaveFonts()
        {
            byte[] data;
            // Each font element carries its collector id, and its text is the deflated font stream
            // in Base64.
            foreach (Font font in _collector.Fonts)
            {
                _writer.WriteStartElement("Font");
                SetAttribute("Id", _collector.GetId(font));

                // The stream is rewound first so the whole font is compressed, wherever an earlier
                // reader left the position.
                font.Stream.Position = 0;
                data = _compressor.Deflate(font.Stream).ToArray();
                _writer.WriteBase64(data, 0, data.Length);

                _writer.WriteEndElement();
            }
        }

        void SaveImages()
        {
            byte[] data;
            foreach (Obmevel.Graphics.Image image in _collector.Images)
            {
                _writer.WriteStartElement("Image");
                SetAttribute("Id", _collector.GetId(image));

                // Images are copied as raw stream bytes from the start of the stream, with no
                // compression, and then Base64-encoded like fonts.
                image.Stream.Position = 0;
                data = new byte[image.Stream.Length];
                image.Stream.Read(data, 0, data.Length);
                _writer.WriteBase64(data, 0, data.Length);

                _writer.WriteEndElement();
            }
        }

        void SaveStyles()
        {
            // Styles come in the collector's registration order, so Style1 is written first, then
            // Style2, and so on.
            if (_collector.Styles.Count == 0)
                return;

            _writer.WriteStartElement("Styles");
            foreach (Style style in _collector.Styles)
                SaveStyle(style, _collector.GetId(style));
            _writer.WriteEndElement();
        }

        /// <summary>
        /// All attributes must be written before any child element, because an XmlWriter cannot add
        /// attributes to an element once it has content. The compact forms are therefore tried
        /// first, and the child-element fallbacks come last.
        /// </summary>
        void SaveStyle(Style style, string id)
        {
            _writer.WriteStartElement("Style");
            SetAttribute("Id", id);

            // Zero spacing is the default and is left out, as is every other zero-valued optional
            // attribute in this class.
            if (style.CharSpacing != 0f)
                SetAttribute("CharSpacing", style.CharSpacing);

            if (style.WordSpacing != 0f)
                SetAttribute("WordSpacing", style.WordSpacing);

            // Each flag records whether that value was handled as an attribute. A null value also
            // counts as handled, and then nothing at all is written for it.
            bool saved1 = SaveFontAsAttribute("Font", style.Font, style.FontVariant);
            bool saved2 = SaveBrushAsAttribute("Brush", style.Brush);
            bool saved3 = SaveBrushAsAttribute("Highlight", style.Highlight);

            // Pens are always written as one attribute built from their ToString, so Strikeout and
            // Underline never become child elements.
            SavePenAsAttribute("Strikeout", style.Strikeout);
            SavePenAsAttribute("Underline", style.Underline);

            if (!saved1)
                SaveFont("Font", style.Font, style.FontVariant);

            if (!saved2)
                SaveBrush("Brush", style.Brush);

            if (!saved3)
                SaveBrush("Highlight", style.Highlight);

            _writer.WriteEndElement();
        }

        /// <summary>
        /// Builds a compact font reference of the form "id, size", optionally followed by ",
        /// Subscript" or ", Superscript". The size is formatted by Converter.ToString with 3 as its
        /// precision argument. For example, the first non-resource font in a subscript style gives
        /// "Font1, &lt;size&gt;, Subscript".
        /// </summary>
        bool SaveFontAsAttribute(string name, Font font, FontVariant fontVariant)
        {
            if (font == null)
                return true;

            string res = _collector.GetId(font) +
                         ", " + Converter.ToString(font.Size, 3);

            if (fontVariant == FontVariant.Subscript)
                res += ", Subscript";

            if (fontVariant == FontVariant.Superscript)
                res += ", Superscript";

            SetAttribute(name, res);
            return true;
        }

        /// <summary>
        /// Writes a font as a child element named by tag, holding Source, Size and the variant as a
        /// boolean attribute. Nothing is written for a null font.
        /// </summary>
        void SaveFont(string tag, Font font, FontVariant fontVariant)
        {
            if (font == null)
                return;

            _writer.WriteStartElement(tag);
            SaveFont(font, fontVariant);
            _writer.WriteEndElement();
        }

        void SaveFont(Font font, FontVariant fontVariant)
        {
            if (font == null)
                return;

            SetAttribute("Source", _collector.GetId(font));
            SetAttribute("Size", font.Size);

            if (fontVariant == FontVariant.Subscript)
                SetAttribute("Subscript", true);

            if (fontVariant == FontVariant.Superscript)
                SetAttribute("Superscript", true);
        }

        /// <summary>
        /// Returns false when the brush cannot be written as one attribute, and the caller then
        /// writes a full child element. A solid brush becomes its colour string. A linear gradient
        /// with exactly two blend entries becomes "start, end", with ", angle" added when the angle
        /// is non-zero. Every other brush, including a three-stop linear gradient, returns false.
        /// </summary>
        bool SaveBrushAsAttribute(string name, Brush brush)
        {
            if (brush == null)
                return true;

            string res = null;

            switch (brush.Type)
            {
                case BrushType.SolidColor:
                    res = (brush as SolidColorBrush).Color.ToString();
                    break;

                case BrushType.LinearGradient:
                    LinearGradientBrush br = brush as LinearGradientBrush;
                    // Only two-stop gradients fit the compact form; any other stop count leaves
                    // res null.
                    if (br.Blend.Count == 2)
                    {
                        res = br.Blend[0].Color.ToString() +
                              ", " + br.Blend[1].Color.ToString();
                        if (br.Angle != 0f)
                            res += ", " + Converter.ToString(br.Angle, 3);
                    }
                    break;
            }

            if (res == null)
                return false;

            SetAttribute(name, res);
            return true;
        }

        void SaveBrush(string tag, Brush brush)
        {
            if (brush == null)
                return;

            _writer.WriteStartElement(tag);
            SaveBrush(brush);
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Writes Type first and then type-specific attributes, omitting the defaults: angle 0,
        /// scale 1, offset (0,0), and 0.5 for each coordinate of centre, radius and focus. In each
        /// case a Blend child is written last, after all of that case's attributes.
        /// </summary>
        void SaveBrush(Brush brush)
        {
            if (brush == null)
                return;

            SetAttribute("Type", brush.Type.ToString());

            switch (brush.Type)
            {
                case BrushType.SolidColor:
                    SetAttribute("Color", (brush as SolidColorBrush).Color.ToString());
                    break;

                case BrushType.LinearGradient:
                    LinearGradientBrush brush1 = brush as LinearGradientBrush;
                    if (brush1.Angle != 0f)
                        SetAttribute("Angle", Converter.ToString(brush1.Angle, 3));

                    // Two-stop gradients store their colours as StartColor and EndColor. Any other
                    // number of stops needs the full Blend child with per-entry offsets.
                    if (brush1.Blend.Count == 2)
                    {
                        SetAttribute("StartColor", brush1.Blend[0].Color.ToString());
                        SetAttribute("EndColor", brush1.Blend[1].Color.ToString());
                    }
                    else
                        SaveBlend(brush1.Blend);
                    break;

                case BrushType.LinearGradientDirect:
                    LinearGradientDirectBrush brush2 = brush as LinearGradientDirectBrush;
                    SetAttribute("Rectangle", brush2.Rectangle.ToString());
                    SetAttribute("Transform", brush2.Transform.ToString());
                    SaveBlend(brush2.Blend);
                    break;

                case BrushType.RadialGradient:
                    RadialGradientBrush brush3 = brush as RadialGradientBrush;
                    if (brush3.Angle != 0f)
                        SetAttribute("Angle", Converter.ToString(brush3.Angle, 3));

                    // A radial value is written only when either of its coordinates differs from
                    // 0.5, so (0.5, 0.7) is written and (0.5, 0.5) is not.
                    if (brush3.Center.X != 0.5f || brush3.Center.Y != 0.5f)
                        SetAttribute("Center", brush3.Center.ToString());

                    if (brush3.Radius.X != 0.5f || brush3.Radius.Y != 0.5f)
                        SetAttribute("Radius", brush3.Radius.ToString());

                    if (brush3.Focus.X != 0.5f || brush3.Focus.Y != 0.5f)
                        SetAttribute("Focus", brush3.Focus.ToString());

                    if (brush3.Blend.Count == 2)
                    {
                        SetAttribute("StartColor", brush3.Blend[0].Color.ToString());
                        SetAttribute("EndColor", brush3.Blend[1].Color.ToString());
                    }
                    else
                        SaveBlend(brush3.Blend);
                    break;

                case BrushType.RadialGradientDirect:
                    RadialGradientDirectBrush brush4 = brush as RadialGradientDirectBrush;
                    if (brush4.Center.X != 0.5f || brush4.Center.Y != 0.5f)
                        SetAttribute("Center", brush4.Center.ToString());

                    if (brush4.Radius.X != 0.5f || brush4.Radius.Y != 0.5f)
                        SetAttribute("Radius", brush4.Radius.ToString());

                    if (brush4.Focus.X != 0.5f || brush4.Focus.Y != 0.5f)
                        SetAttribute("Focus", brush4.Focus.ToString());

                    SetAttribute("Transform", brush4.Transform.ToString());
                    SaveBlend(brush4.Blend);
                    break;

                case BrushType.Texture:
                    TextureBrush brush5 = brush as TextureBrush;
                    // The image id comes from the collector, which registers texture images
                    // through ProcessBrush during the first pass.
                    SetAttribute("Image", _collector.GetId(brush5.Image));

                    if (brush5.Angle != 0f)
                        SetAttribute("Angle", Converter.ToString(brush5.Angle, 3));

                    if (brush5.Scale != 1f)
                        SetAttribute("Scale", Converter.ToString(brush5.Scale, 3));

                    if (brush5.Offset.X != 0f || brush5.Offset.Y != 0f)
                        SetAttribute("Offset", brush5.Offset.ToString());
                    break;

                case BrushType.TextureDirect:
                    TextureDirectBrush brush6 = brush as TextureDirectBrush;
                    SetAttribute("Image", _collector.GetId(brush6.Image));
                    SetAttribute("Transform", brush6.Transform.ToString());
                    break;
            }
        }

        /// <summary>
        /// Writes nothing for a null pen; otherwise the pen's ToString becomes the whole attribute
        /// value.
        /// </summary>
        void SavePenAsAttribute(string name, Pen pen)
        {
            if (pen == null)
                return;

            SetAttribute(name, pen.ToString());
        }

        /// <summary>
        /// Element form of a pen, used by Path; the attributes and their default rules are those of
        /// SavePen(Pen) below.
        /// </summary>
        void SavePen(string tag, Pen pen)
        {
            if (pen == null)
                return;

            _writer.WriteStartElement(tag);
            SavePen(pen);
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Only colour is always written. Width 1, Solid style, Flat cap, Miter join and miter
        /// limit 10 are left out, so a reader must assume those values when an attribute is absent.
        /// </summary>
        void SavePen(Pen pen)
        {
            if (pen == null)
                return;

            SetAttribute("Color", pen.Color.ToString());

            if (pen.Width != 1f)
                SetAttribute("Width", Converter.ToString(pen.Width, 3));

            if (pen.Style != DashStyle.Solid)
                SetAttribute("Style", pen.Style.ToString());

            if (pen.Cap != LineCap.Flat)
                SetAttribute("Cap", pen.Cap.ToString());

            if (pen.Join != LineJoin.Miter)
                SetAttribute("Join", pen.Join.ToString());

            if (pen.MiterLimit != 10f)
                SetAttribute("MiterLimit", Converter.ToString(pen.MiterLimit, 3));
        }

        /// <summary>
        /// Writes one Entry child per colour stop, in the blend's own order.
        /// </summary>
        void SaveBlend(ColorBlend blend)
        {
            _writer.WriteStartElement("Blend");
            foreach (ColorBlend.Entry entry in blend)
                SaveBlendEntry(entry);
            _writer.WriteEndElement();
        }

        void SaveBlendEntry(ColorBlend.Entry entry)
        {
            _writer.WriteStartElement("Entry");
            SetAttribute("Color", entry.Color.ToString());
            SetAttribute("Offset", entry.Offset);
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Bookmarks is always written, even when empty, unlike Resources, Styles and Pages.
        /// </summary>
        void SaveBookmarks()
        {
            _writer.WriteStartElement("Bookmarks");

            foreach (Bookmark child in _report.Bookmarks)
                SaveBookmark(child);

            _writer.WriteEndElement();
        }

        void SaveBookmark(Bookmark bookmark)
        {
            _writer.WriteStartElement("Bookmark");
            SetAttribute("Reference", bookmark.Reference);
            SetAttribute("Caption", bookmark.Caption);

            // Opened is recorded only when false, so a missing attribute means the bookmark is
            // open. Children are written recursively inside their parent's element.
            if (!bookmark.Opened)
                SetAttribute("Opened", bookmark.Opened);

            foreach (Bookmark child in bookmark.Content)
                SaveBookmark(child);

            _writer.WriteEndElement();
        }

        void SavePages()
        {
            if (_report.Pages.Count == 0)
                return;

            _writer.WriteStartElement("Pages");
            // Hands this writer to the report as a visitor. Each Process override opens an element
            // that stays open until the matching Exit, so anything emitted between the two calls
            // is nested inside it.
            _report.Process(this);
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Opens the Page element; Exit(Page) closes it. Orientation is written only when it is not
        /// Portrait.
        /// </summary>
        public override void Process(Page page)
        {
            _writer.WriteStartElement("Page");

            SetAttribute("Size", page.Size.ToString());

            if (page.Orientation != Orientation.Portrait)
                SetAttribute("Orientation", page.Orientation.ToString());
        }

        public override void Exit(Page page)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Writes a Text element whose content mixes plain strings with Link and Block children.
        /// Units are buffered and flushed as one string each time the hyperlink or style changes. A
        /// Block is only ever nested inside a Link, never the other way round. For example, units
        /// "A" in the base style, "B" in another style and "C" in the base style produce A&lt;Block
        /// Style="…"&gt;B&lt;/Block&gt;C.
        /// </summary>
        public override void Process(Text text)
        {
            _writer.WriteStartElement("Text");
            SetAttribute("Id", text.Id);
            SetAttribute("Style", _collector.GetId(text.Style));

            if (text.Left != 0f)
                SetAttribute("Left", text.Left);

            if (text.Top != 0f)
                SetAttribute("Top", text.Top);

            if (text.Angle != 0f)
                SetAttribute("Angle", text.Angle);

            if (text.Width != 0f)
                SetAttribute("Width", text.Width);

            if (text.Alignment != TextAlignment.Left)
                SetAttribute("Alignment", text.Alignment.ToString());

            if (text.Indent != 0f)
                SetAttribute("Indent", text.Indent);

            if (text.Interval != 0f)
                SetAttribute("Interval", text.Interval);

            SetAttribute("Leader", text.Leader);

            // Indentation is switched off, because the whitespace it would add between inline
            // elements would become part of the text. Exit(Text) restores it.
            _writer.Formatting = Formatting.None;

            // spanOpened means a Block is open. linkOpened means a Link is open. style is the
            // style currently in effect and hlink the current hyperlink. spanExited forces the
            // Block decision to be made again after an element was closed.
            bool spanOpened = false;
            bool linkOpened = false;
            Style style = text.Style;
            Hyperlink hlink = null;
            CharBuffer content = new CharBuffer();
            bool spanExited, styleOpened;

            foreach (Text.Unit unit in text.Units)
            {
                spanExited = false;
                // A hyperlink change closes any open Block and then the open Link, in that order,
                // to keep the nesting well formed. Buffered text is flushed first, so it stays
                // inside the element it belongs to.
                if (hlink != unit.Hyperlink)
                {
                    if (content.Count > 0)
                    {
                        _writer.WriteString(content.ToString());
                        content.Clear();
                    }

                    hlink = unit.Hyperlink;

                    if (linkOpened)
                    {
                        if (spanOpened)
                        {
                            _writer.WriteEndElement();
                            spanOpened = false;
                        }

                        _writer.WriteEndElement();
                        spanExited = true;
                        linkOpened = false;
                    }

                    // Entering a link while a Block is open outside any link closes that Block
                    // first, so the Link is never nested inside a Block.
                    if (hlink != null)
                    {
                        if (spanOpened)
                        {
                            _writer.WriteEndElement();
                            spanOpened = false;
                            spanExited = true;
                        }

                        _writer.WriteStartElement("Link");
                        SetAttribute("Reference", hlink.Reference);

                        // When the style changes at a link boundary, the style is carried by the
                        // Link itself; its attribute is written only when it is not the text's
                        // base style. Clearing spanExited then stops a redundant Block from being
                        // opened inside the Link.
                        if (style != unit.Style)
                        {
                            style = unit.Style;
                            if (style != text.Style)
                                SetAttribute("Style", _collector.GetId(style));

                            spanExited = false;
                        }

                        linkOpened = true;
                    }
                }

                styleOpened = false;
                // A new Block is considered when an element was just closed or when the unit's
                // style differs. Only a style other than the text's base style opens one, so
                // base-style text is written directly inside Text or Link.
                if (spanExited || style != unit.Style)
                {
                    if (content.Count > 0)
                    {
                        _writer.WriteString(content.ToString());
                        content.Clear();
                    }

                    style = unit.Style;

                    if (spanOpened)
                    {
                        _writer.WriteEndElement();
                        spanOpened = false;
                    }

                    if (style != text.Style)
                        styleOpened = true;
                }

                if (styleOpened)
                {
                    _writer.WriteStartElement("Block");
                    SetAttribute("Style", _collector.GetId(style));
                    spanOpened = true;
                }

                // Words add their text, spaces add one space and line ends add "\n". Units of any
                // other type add nothing.
                switch (unit.Type)
                {
                    case Text.UnitType.Word:
                        content.Add((unit as Text.Word).Text.ToString());
                        break;

                    case Text.UnitType.Space:
                        content.Add(" ");
                        break;

                    case Text.UnitType.EOL:
                        content.Add("\n");
                        break;
                }
            }

            // Closes in reverse order of opening: remaining text first, then the Block, then the
            // Link. The Text element itself stays open for Exit(Text).
            if (content.Count > 0)
                _writer.WriteString(content.ToString());

            if (spanOpened)
                _writer.WriteEndElement();

            if (linkOpened)
                _writer.WriteEndElement();
        }

        public override void Exit(Text text)
        {
            _writer.WriteEndElement();
            _writer.Formatting = Formatting.Indented;
        }

        /// <summary>
        /// Width is written only when non-zero; no height attribute is written. Source is the
        /// collector's id for the image data.
        /// </summary>
        public override void Process(Image image)
        {
            _writer.WriteStartElement("Image");
            SetAttribute("Id", image.Id);

            if (image.Left != 0f)
                SetAttribute("Left", image.Left);

            if (image.Top != 0f)
                SetAttribute("Top", image.Top);

            if (image.Angle != 0f)
                SetAttribute("Angle", image.Angle);

            SetAttribute("Source", _collector.GetId(image.Value));

            if (image.Width != 0f)
                SetAttribute("Width", image.Width);
        }

        public override void Exit(Image image)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// X, Y and Text are written as given. The font uses the Normal variant, so its compact
        /// form never has a subscript or superscript suffix.
        /// </summary>
        public override void Process(Label label)
        {
            _writer.WriteStartElement("Label");

            SetAttribute("X", label.X);
            SetAttribute("Y", label.Y);
            SetAttribute("Text", label.Text);

            if (label.Angle != 0f)
                SetAttribute("Angle", label.Angle);

            bool saved1 = SaveFontAsAttribute("Font", label.Font, FontVariant.Normal);
            bool saved2 = SaveBrushAsAttribute("Brush", label.Brush);

            if (!saved1)
                SaveFont("Font", label.Font, FontVariant.Normal);

            if (!saved2)
                SaveBrush("Brush", label.Brush);
        }

        public override void Exit(Label label)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// A line has no brush; its pen is written only as an attribute, so the element has no
        /// children.
        /// </summary>
        public override void Process(Line line)
        {
            _writer.WriteStartElement("Line");
            SetAttribute("X1", line.X1);
            SetAttribute("Y1", line.Y1);
            SetAttribute("X2", line.X2);
            SetAttribute("Y2", line.Y2);
            SavePenAsAttribute("Pen", line.Pen);
        }

        public override void Exit(Line line)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// The point list is written through its own ToString as a single Points attribute.
        /// </summary>
        public override void Process(Polyline polyline)
        {
            _writer.WriteStartElement("Polyline");
            SetAttribute("Points", polyline.Points.ToString());
            SavePenAsAttribute("Pen", polyline.Pen);
        }

        public override void Exit(Polyline polyline)
        {
            _writer.WriteEndElement();
        }

        public override void Process(Polygon polygon)
        {
            _writer.WriteStartElement("Polygon");
            SetAttribute("Points", polygon.Points.ToString());
            SavePenAsAttribute("Pen", polygon.Pen);

            bool saved = SaveBrushAsAttribute("Brush", polygon.Brush);
            if (!saved)
                SaveBrush("Brush", polygon.Brush);
        }

        public override void Exit(Polygon polygon)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Radius and Angle are written only when non-zero. The brush falls back to a Brush child
        /// only when it cannot be a single attribute.
        /// </summary>
        public override void Process(Rectangle rectangle)
        {
            _writer.WriteStartElement("Rectangle");
            SetAttribute("X", rectangle.X);
            SetAttribute("Y", rectangle.Y);
            SetAttribute("Width", rectangle.Width);
            SetAttribute("Height", rectangle.Height);

            if (rectangle.Radius != 0f)
                SetAttribute("Radius", rectangle.Radius);

            if (rectangle.Angle != 0f)
                SetAttribute("Angle", rectangle.Angle);

            SavePenAsAttribute("Pen", rectangle.Pen);

            bool saved = SaveBrushAsAttribute("Brush", rectangle.Brush);
            if (!saved)
                SaveBrush("Brush", rectangle.Brush);
        }

        public override void Exit(Rectangle rectangle)
        {
            _writer.WriteEndElement();
        }

        public override void Process(Ellipse ellipse)
        {
            _writer.WriteStartElement("Ellipse");
            SetAttribute("X", ellipse.X);
            SetAttribute("Y", ellipse.Y);
            SetAttribute("Width", ellipse.Width);
            SetAttribute("Height", ellipse.Height);

            if (ellipse.Angle != 0f)
                SetAttribute("Angle", ellipse.Angle);

            SavePenAsAttribute("Pen", ellipse.Pen);

            bool saved = SaveBrushAsAttribute("Brush", ellipse.Brush);
            if (!saved)
                SaveBrush("Brush", ellipse.Brush);
        }

        public override void Exit(Ellipse ellipse)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Start and end angles are always written; only the rotation Angle is left out at zero.
        /// </summary>
        public override void Process(Arc arc)
        {
            _writer.WriteStartElement("Arc");
            SetAttribute("X", arc.X);
            SetAttribute("Y", arc.Y);
            SetAttribute("Width", arc.Width);
            SetAttribute("Height", arc.Height);
            SetAttribute("StartAngle", arc.StartAngle);
            SetAttribute("EndAngle", arc.EndAngle);

            if (arc.Angle != 0f)
                SetAttribute("Angle", arc.Angle);

            SavePenAsAttribute("Pen", arc.Pen);
        }

        public override void Exit(Arc arc)
        {
            _writer.WriteEndElement();
        }

        public override void Process(Pie pie)
        {
            _writer.WriteStartElement("Pie");
            SetAttribute("X", pie.X);
            SetAttribute("Y", pie.Y);
            SetAttribute("Width", pie.Width);
            SetAttribute("Height", pie.Height);
            SetAttribute("StartAngle", pie.StartAngle);
            SetAttribute("EndAngle", pie.EndAngle);

            if (pie.Angle != 0f)
                SetAttribute("Angle", pie.Angle);

            SavePenAsAttribute("Pen", pie.Pen);

            bool saved = SaveBrushAsAttribute("Brush", pie.Brush);
            if (!saved)
                SaveBrush("Brush", pie.Brush);
        }

        public override void Exit(Pie pie)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Pen and brush are always written as child elements here, placed before the command
        /// children, because Path has no attributes of its own to keep ahead of them.
        /// </summary>
        public override void Process(Path path)
        {
            _writer.WriteStartElement("Path");
            SavePen("Pen", path.Pen);
            SaveBrush("Brush", path.Brush);
            
            Obmevel.Graphics.Path.MoveToCommand moveTo;
            Obmevel.Graphics.Path.LineToCommand lineTo;
            Obmevel.Graphics.Path.CurveToCommand curveTo;

            // Each path command becomes one empty child element in order: MoveTo and LineTo with X
            // and Y, CurveTo with three control points, and ClosePath with no attributes. Commands
            // of any other type are skipped.
            foreach (Obmevel.Graphics.Path.ICommand command in path.Data.Commands)
            {
                switch (command.Type)
                {
                    case Obmevel.Graphics.Path.CommandType.MoveTo:
                        moveTo = command as Obmevel.Graphics.Path.MoveToCommand;
                        _writer.WriteStartElement("MoveTo");
                        SetAttribute("X", moveTo.X);
                        SetAttribute("Y", moveTo.Y);
                        _writer.WriteEndElement();
                        break;

                    case Obmevel.Graphics.Path.CommandType.LineTo:
                        lineTo = command as Obmevel.Graphics.Path.LineToCommand;
                        _writer.WriteStartElement("LineTo");
                        SetAttribute("X", lineTo.X);
                        SetAttribute("Y", lineTo.Y);
                        _writer.WriteEndElement();
                        break;

                    case Obmevel.Graphics.Path.CommandType.CurveTo:
                        curveTo = command as Obmevel.Graphics.Path.CurveToCommand;
                        _writer.WriteStartElement("CurveTo");
                        SetAttribute("X1", curveTo.X1);
                        SetAttribute("Y1", curveTo.Y1);
                        SetAttribute("X2", curveTo.X2);
                        SetAttribute("Y2", curveTo.Y2);
                        SetAttribute("X3", curveTo.X3);
                        SetAttribute("Y3", curveTo.Y3);
                        _writer.WriteEndElement();
                        break;

                    case Obmevel.Graphics.Path.CommandType.ClosePath:
                        _writer.WriteStartElement("ClosePath");
                        _writer.WriteEndElement();
                        break;
                }
            }
        }

        public override void Exit(Path path)
        {
            _writer.WriteEndElement();
        }

        /// <summary>
        /// Null or empty strings are left out entirely, which is how unresolved ids and unset info
        /// fields disappear from the output.
        /// </summary>
        void SetAttribute(string name, string value)
        {
            if (!string.IsNullOrEmpty(value))
                _writer.WriteAttributeString(name, value);
        }

        void SetAttribute(string name, int value)
        {
            _writer.WriteAttributeString(name, value.ToString());
        }

        /// <summary>
        /// Floats always pass through Converter.ToString with 3 as the precision argument, matching
        /// the explicit formatting used for angles and widths elsewhere.
        /// </summary>
        void SetAttribute(string name, float value)
        {
            _writer.WriteAttributeString(name, Converter.ToString(value, 3));
        }

        /// <summary>
        /// Booleans are written with bool.ToString, so the values are "True" and "False".
        /// </summary>
        void SetAttribute(string name, bool value)
        {
            _writer.WriteAttributeString(name, value.ToString());
        }

        /// <summary>
        /// Dates are formatted with Converter's DateTimeFormatInfo rather than the current culture.
        /// </summary>
        void SetAttribute(string name, DateTime value)
        {
            _writer.WriteAttributeString(name, Convert.ToString(value, Converter.DateTimeFormatInfo));
        }

        /// <summary>
        /// First-pass visitor that assigns ids to fonts, images and styles. Each id is made from a
        /// prefix and the 1-based list count when the item is first seen, and each item is
        /// registered once, so repeated references share one id. Its lists set the order of the
        /// Resources and Styles sections.
        /// </summary>
        class Collector : Visitor
        {
            Dictionary<Font, string> _fontIds;
            Dictionary<Obmevel.Graphics.Image, string> _imageIds;
            Dictionary<Style, string> _styleIds;

            List<Font> _fonts;
            List<Obmevel.Graphics.Image> _images;
            List<Style> _styles;

            public Collector()
            {
                // The dictionaries map each object to its id for GetId lookups, while the lists
                // keep first-seen order for output. The capacity of 25 only sizes the initial
                // storage.
                _fontIds = new Dictionary<Font, string>(25);
                _imageIds = new Dictionary<Obmevel.Graphics.Image, string>(25);
                _styleIds = new Dictionary<Style, string>(25);

                _fonts = new List<Font>();
                _images = new List<Obmevel.Graphics.Image>();
                _styles = new List<Style>();
            }

            public List<Font> Fonts
            {
                get { return _fonts; }
            }

            public List<Obmevel.Graphics.Image> Images
            {
                get { return _images; }
            }

            public List<Style> Styles
            {
                get { return _styles; }
            }

            /// <summary>
            /// Registers the text's base style and each style its units switch to. The comparison
            /// only skips lookups for runs of units with the same style; AddStyle deduplicates
            /// regardless.
            /// </summary>
            public override void Process(Text text)
            {
                Style style = text.Style;
                AddStyle(style);

                foreach (Text.Unit unit in text.Units)
                {
                    if (style != unit.Style)
                    {
                        style = unit.Style;
                        AddStyle(style);
                    }
                }
            }

            public override void Process(Image image)
            {
                AddImage(image.Value);
            }

            public override void Process(Label label)
            {
                AddFont(label.Font);
                ProcessBrush(label.Brush);
            }

            public override void Process(Polygon polygon)
            {
                ProcessBrush(polygon.Brush);
            }

            public override void Process(Rectangle rectangle)
            {
                ProcessBrush(rectangle.Brush);
            }

            public override void Process(Ellipse ellipse)
            {
                ProcessBrush(ellipse.Brush);
            }

            public override void Process(Pie pie)
            {
                ProcessBrush(pie.Brush);
            }

            public override void Process(Path path)
            {
                ProcessBrush(path.Brush);
            }

            /// <summary>
            /// Brushes matter to the collector only when they reference an image; texture brushes
            /// of either kind register theirs, and other brush types add nothing.
            /// </summary>
            void ProcessBrush(Brush brush)
            {
                if (brush == null)
                    return;

                switch (brush.Type)
                {
                    case BrushType.Texture:
                        AddImage((brush as TextureBrush).Image);
                        break;

                    case BrushType.TextureDirect:
                        AddImage((brush as TextureDirectBrush).Image);
                        break;
                }
            }

            void AddFont(Font font)
            {
                if (font == null)
					return;

				if (!_fontIds.ContainsKey(font))
				{
					// Resource fonts are identified by their ResourceName and are not added to
					// Fonts, so they are not embedded and do not advance the counter. For example,
					// a resource font followed by two other fonts yields ids Font1 and Font2 for
					// the two others.
					if (font is Obmevel.Graphics.Fonts.IResource)
						_fontIds.Add(font, (font as Obmevel.Graphics.Fonts.IResource).ResourceName);
					else
					{
						_fonts.Add(font);
						_fontIds.Add(font, "Font" + _fonts.Count);
					}
				}
            }

			void AddImage(Obmevel.Graphics.Image image)
			{
				if (image == null)
					return;

				// An image already seen keeps its first id; a new one is numbered by list
				// position, so the third distinct image is Image3.
				if (!_imageIds.ContainsKey(image))
				{
					_images.Add(image);
					_imageIds.Add(image, "Image" + _images.Count);
				}
			}

			void AddStyle(Style style)
			{
				if (style == null)
					return;

				// A style's font and brushes are registered only the first time that style is
				// seen. Pens are not visited, because nothing in them is collected.
				if (!_styleIds.ContainsKey(style))
				{
					_styles.Add(style);
					_styleIds.Add(style, "Style" + _styles.Count);

					AddFont(style.Font);
					ProcessBrush(style.Brush);
					ProcessBrush(style.Highlight);
				}
			}

            /// <summary>
            /// Returns null for a null or unregistered font, and the string SetAttribute overload
            /// then omits the attribute. The image and style overloads below behave the same way.
            /// </summary>
            public string GetId(Font font)
            {
                if (font == null)
                    return null;

                if (_fontIds.ContainsKey(font))
                    return _fontIds[font];

                return null;
            }

            public string GetId(Obmevel.Graphics.Image image)
            {
                if (image == null)
                    return null;

                if (_imageIds.ContainsKey(image))
                    return _imageIds[image];

                return null;
            }

            public string GetId(Style style)
            {
                if (style == null)
                    return null;

                if (_styleIds.ContainsKey(style))
                    return _styleIds[style];

                return null;
            }
        }
    }
}
