/*
 * Reads a report from its XML form: Read scans an XmlTextReader and hands each Report or Fragment
 * element to a loader. Each loader walks its children by looking names up in a static symbol
 * table, dispatches on start tags and returns when an end tag maps to 1. Settings are copied from
 * attributes onto objects the report already holds, base64 resources are decoded into a per-read
 * id map, and styles are collected in a PropertyCollection before becoming Style objects. GetFont,
 * GetImage and GetMetafile resolve names through that map, the report's callback or its delegates,
 * and cache each result.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Graphics.Fonts;
using Obmevel.Report.Preferences;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.XPS;
using Obmevel.Report.Text;
using Obmevel.Utils;
using Obmevel.Utils.Inflater;
using ColorSpace = Obmevel.Report.Preferences.PDF.ColorSpace;

namespace Obmevel.Report.IO
{
    using Image = Obmevel.Graphics.Image;
    using Metafile = Obmevel.Graphics.Metafile;

    internal partial class Reader
    {
        /// <summary>
        /// Binds the reader to the report it fills and creates the Engine whose Inflate unpacks
        /// compressed font and metafile resources.
        /// </summary>
        public Reader(Report report)
        {
            this._report = report;
            this._compressor = new Engine();
        }


        /// <summary>
        /// Chains to the report-only constructor so the inflater still exists, then also keeps the
        /// group passed in.
        /// </summary>
        public Reader(Report report, Group group) : this(report)
        {
            this._group = group;
        }

        /// <summary>
        /// Each call starts with fresh lookup tables, so resource ids, style ids and cached fonts,
        /// images and metafiles from an earlier Read are not seen by this one. The initial capacity
        /// of 25 only presizes the tables and does not limit them.
        /// </summary>
        public void Read(XmlTextReader reader)
        {
            this._reader = reader;

            this._resources = new Dictionary<string, MemoryStream>(25);
            this._styles = new Dictionary<string, Style>(25);
            this._fonts = new Dictionary<string, Font>(25);
            this._images = new Dictionary<string, Image>(25);
            this._metafiles = new Dictionary<string, Metafile>(25);
            this._brushes = new Dictionary<Brush, Brush>(25);
            this._pens = new Dictionary<Pen, Pen>(25);

            // Both names are tested on every node, so one input can hold Report and Fragment
            // elements in any order, and each is loaded when the scan reaches it.
            while (this.Next())
            {
                if (this._reader.Name == "Report")
                {
                    this.LoadReport();
                }
                if (this._reader.Name == "Fragment")
                {
                    this.LoadFragment();
                }
            }
        }

        /// <summary>
        /// Fills the report from a Report element: its data context first, then Info, Preferences,
        /// Resources, Styles, Bookmarks and Sections children in whatever order they appear.
        /// </summary>
        private void LoadReport()
        {
            // The data context is loaded while the reader still sits on the start tag, before any
            // child is read. It replaces the report's value only when one was found, so a report
            // without one keeps its existing context.
            var context = this.LoadDataContext();
            if (context != null)
            {
                this._report.DataContext = context;
            }
            // A self-closing element has no children and never produces an end tag, so the loop
            // below would otherwise run past it into the rest of the input.
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                // Names missing from the table, such as text or unknown elements, are passed over
                // without stopping the loop.
                if (!Reader._reportSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._reportSymbols[this._reader.Name];
                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadInfo(this._report.Info);
                                break;
                            case 3:
                                this.LoadPreferences(this._report.Preferences);
                                break;
                            case 4:
                                this.LoadResources();
                                break;
                            case 5:
                                this.LoadStyles();
                                break;
                            case 6:
                                this.LoadBookmarks();
                                break;
                            case 7:
                                this.LoadSections();
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // The table value 1 marks this element's own closing tag, which ends the
                        // load and leaves the reader there for the caller's loop.
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }


        /// <summary>
        /// Loads a Fragment: only resources, styles and a body, with no data context, info or
        /// preferences. The end-tag and skip rules match LoadReport.
        /// </summary>
        private void LoadFragment()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._fragmentSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._fragmentSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadResources();
                                break;
                            case 3:
                                this.LoadStyles();
                                break;
                            case 4:
                                this.LoadBody();
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Copies document properties from the element's attributes, passing each current value as
        /// the fallback, then adds one custom property for each child that maps to 2.
        /// </summary>
        private void LoadInfo(IInfo info)
        {
            info.Title = this.GetAttribute("Title", info.Title);
            info.Subject = this.GetAttribute("Subject", info.Subject);
            info.Author = this.GetAttribute("Author", info.Author);
            info.Manager = this.GetAttribute("Manager", info.Manager);
            info.Company = this.GetAttribute("Company", info.Company);
            info.Creator = this.GetAttribute("Creator", info.Creator);
            info.Copyright = this.GetAttribute("Copyright", info.Copyright);
            info.Category = this.GetAttribute("Category", info.Category);
            info.Keywords = this.GetAttribute("Keywords", info.Keywords);
            info.Comments = this.GetAttribute("Comments", info.Comments);
            info.Created = this.GetAttribute("Created", info.Created);
            info.Modified = this.GetAttribute("Modified", info.Created);

            // Attributes were read above while the reader was still on the start tag; only after
            // that can an empty element return early.
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._infoSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._infoSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadInfoProperty(info);
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// An absent Name or Value is passed to AddProperty as an empty string, not as null.
        /// </summary>
        private void LoadInfoProperty(IInfo info)
        {
            var name = this.GetAttribute("Name", String.Empty);
            var value = this.GetAttribute("Value", String.Empty);
            info.AddProperty(name, value);
        }

        /// <summary>
        /// Dispatches the PDF and XPS child elements to the overloads for those preference types. A
        /// Preferences element with no children leaves both untouched.
        /// </summary>
        private void LoadPreferences(Obmevel.Report.Preferences.IPreferences preferences)
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._preferencesSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._preferencesSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadPreferences(preferences.PDF);
                                break;
                            case 3:
                                this.LoadPreferences(preferences.XPS);
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Enum.Parse throws ArgumentException when the ColorSpace text names no member, and it
        /// matches case-sensitively. A missing attribute is read as "RGB".
        /// </summary>
        private void LoadPreferences(Obmevel.Report.Preferences.PDF.IPreferences preferences)
        {
            preferences.ColorSpace = (ColorSpace) Enum.Parse(typeof(ColorSpace),
                this.GetAttribute("ColorSpace", "RGB"));

            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._pdfSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._pdfSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadInfo(preferences.Info);
                                break;
                            case 3:
                                this.LoadViewer(preferences.Viewer);
                                break;
                            case 4:
                                this.LoadEncryptor(preferences.Encryptor);
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Unlike the other info loaders, this reads only attributes and never moves the reader, so
        /// a self-closing element and one with children are handled the same way.
        /// </summary>
        private void LoadInfo(Obmevel.Report.Preferences.PDF.IInfo info)
        {
            // The default "Author" is parsed like a given value, so an unknown name throws
            // ArgumentException instead of falling back.
            info.AuthorType = (AuthorType) Enum.Parse(typeof(AuthorType),
                this.GetAttribute("AuthorType", "Author"));
            info.ShowCreator = this.GetAttribute("ShowCreator", info.ShowCreator);
        }

        /// <summary>
        /// Each viewer flag passes its current value as the fallback. The method reads attributes
        /// only and leaves the reader on the start tag.
        /// </summary>
        private void LoadViewer(IViewer viewer)
        {
            viewer.HideToolbar = this.GetAttribute("HideToolbar", viewer.HideToolbar);
            viewer.HideMenubar = this.GetAttribute("HideMenubar", viewer.HideMenubar);
            viewer.HideWindowUI = this.GetAttribute("HideWindowUI", viewer.HideWindowUI);
            viewer.FitWindow = this.GetAttribute("FitWindow", viewer.FitWindow);
            viewer.CenterWindow = this.GetAttribute("CenterWindow", viewer.CenterWindow);
            viewer.DisplayDocTitle = this.GetAttribute("DisplayDocTitle", viewer.DisplayDocTitle);
        }

        /// <summary>
        /// Reads the Password and Permissions children. Neither is required, and a self-closing
        /// Encryptor changes nothing.
        /// </summary>
        private void LoadEncryptor(IEncryptor encryptor)
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._encryptorSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._encryptorSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadPassword(encryptor.Password);
                                break;
                            case 3:
                                this.LoadPermissions(encryptor.Permissions);
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Owner and User are read the same way, with the current values passed as fallbacks.
        /// </summary>
        private void LoadPassword(IPassword password)
        {
            password.Owner = this.GetAttribute("Owner", password.Owner);
            password.User = this.GetAttribute("User", password.User);
        }

        /// <summary>
        /// Reads the four permission attributes, again passing the current values as fallbacks.
        /// </summary>
        private void LoadPermissions(IPermissions permissions)
        {
            permissions.Add = this.GetAttribute("Add", permissions.Add);
            permissions.Copy = this.GetAttribute("Copy", permissions.Copy);
            permissions.Modify = this.GetAttribute("Modify", permissions.Modify);
            permissions.Print = this.GetAttribute("Print", permissions.Print);
        }

        /// <summary>
        /// Looks only for the Info child (table value 2); any other mapped start tag is ignored.
        /// </summary>
        private void LoadPreferences(Obmevel.Report.Preferences.XPS.IPreferences preferences)
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._xpsSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._xpsSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (symbol == 2)
                        {
                            this.LoadInfo(preferences.Info);
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// An unknown CreatorType name makes Enum.Parse throw, and a missing attribute is read as
        /// "Creator".
        /// </summary>
        private void LoadInfo(Obmevel.Report.Preferences.XPS.IInfo info)
        {
            info.CreatorType = (CreatorType) Enum.Parse(typeof(CreatorType),
                this.GetAttribute("CreatorType", "Creator"));
        }

        /// <summary>
        /// Collects embedded binary resources under their ids for GetFont, GetImage and
        /// GetMetafile. Resources must therefore appear before the styles and content that name
        /// them, or those names go down the callback and delegate paths instead.
        /// </summary>
        private void LoadResources()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._resourcesSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._resourcesSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2:
                                this.LoadFontResource();
                                break;
                            case 3:
                                this.LoadImageResource();
                                break;
                            case 4:
                                this.LoadMetafileResource();
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// An empty element holds no data and is skipped before its Id is checked, so an empty
        /// entry neither registers its id nor throws.
        /// </summary>
        private void LoadFontResource()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }

            // Fonts, images and metafiles share one id space, so an image reusing a font's id also
            // throws here.
            string id = this.GetAttribute("Id", (string) null);
            if (string.IsNullOrEmpty(id) || this._resources.ContainsKey(id))
            {
                throw new ArgumentException("Id");
            }

            var stream = new MemoryStream();
            // ReadBase64 decodes the element's base64 text into the buffer one chunk at a time and
            // returns 0 once the content is used up. For example, 250000 decoded bytes arrive in
            // three passes of 100000, 100000 and 50000.
            var buffer = new byte[100000];

            int count;
            while ((count = this._reader.ReadBase64(buffer, 0, buffer.Length)) > 0)
            {
                stream.Write(buffer, 0, count);
            }
            // Inflate reads the packed data from the start, so the position goes back to 0 after
            // writing. The inflated stream it returns replaces the packed one in the table.
            stream.Position = 0;
            stream = this._compressor.Inflate(stream);
            this._resources.Add(id, stream);
        }

        /// <summary>
        /// Images follow the font path but are stored as decoded, with no inflate step.
        /// </summary>
        private void LoadImageResource()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }

            string id = this.GetAttribute("Id", (string) null);
            if (string.IsNullOrEmpty(id) || this._resources.ContainsKey(id))
            {
                throw new ArgumentException("Id");
            }

            var stream = new MemoryStream();
            var buffer = new byte[100000];

            int count;
            while ((count = this._reader.ReadBase64(buffer, 0, buffer.Length)) > 0)
            {
                stream.Write(buffer, 0, count);
            }
            this._resources.Add(id, stream);
        }

        /// <summary>
        /// Metafiles follow the font path exactly: decode, rewind and inflate before storing under
        /// the id.
        /// </summary>
        private void LoadMetafileResource()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }

            string id = this.GetAttribute("Id", (string) null);
            if (string.IsNullOrEmpty(id) || this._resources.ContainsKey(id))
            {
                throw new ArgumentException("Id");
            }

            var stream = new MemoryStream();
            var buffer = new byte[100000];

            int count;
            while ((count = this._reader.ReadBase64(buffer, 0, buffer.Length)) > 0)
            {
                stream.Write(buffer, 0, count);
            }
            stream.Position = 0;
            stream = this._compressor.Inflate(stream);
            this._resources.Add(id, stream);
        }

        /// <summary>
        /// Loads a style for each child that maps to 2; other mapped names and plain content are
        /// skipped.
        /// </summary>
        private void LoadStyles()
        {
            if (this._reader.IsEmptyElement)
            {
                return;
            }
            while (this.Next())
            {
                if (!Reader._stylesSymbols.ContainsKey(this._reader.Name))
                {
                    continue;
                }
                var symbol = Reader._stylesSymbols[this._reader.Name];

                switch (this._reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (symbol == 2)
                        {
                            this.LoadStyle();
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1)
                        {
                            return;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Builds one style in three layers written to the same property keys, so later layers
        /// override earlier ones: the short attribute (such as Font), then dotted attributes (such
        /// as Font.Size), then child elements. Only after that are the properties turned into a
        /// font, brushes and pens.
        /// </summary>
        private void LoadStyle()
        {
            string id = this.GetAttribute("Id", (string) null);
            // An id already loaded in this Read throws. Ids already present in the report itself
            // are checked only at the end.
            if (string.IsNullOrEmpty(id) || this._styles.ContainsKey(id))
            {
                throw new ArgumentException("Id");
            }

            var properties = new PropertyCollection();
            properties.SetValue("CharSpacing", this.GetAttribute("CharSpacing", (float) 0));
            properties.SetValue("WordSpacing", this.GetAttribute("WordSpacing", (float) 0));

            // The first call splits a short value such as Font="X 10 Bold" into keys. The second
            // reads Font.Style, Font.Source, Font.Size and similar attributes, using what the
            // first call set as fallbacks.
            this.LoadFont("Font", properties, Converter.Split(this.GetAttribute("Font", (string) null)));
            this.LoadFont("Font", "Font", properties);

            this.LoadBrush("Brush", properties, Converter.Split(this.GetAttribute("Brush", (string) null)));
            this.LoadBrush("Brush", "Brush", properties);

            this.LoadBrush("Highlight", properties, Converter.Split(this.GetAttribute("Highlight", (string) null)));
            this.LoadBrush("Highlight", "Highlight", properties);

            // Pen values are split with the Groups option, unlike the font and brush values above.
            // Both Load calls come from the other part of this class.
            this.LoadPen("Strikeout", properties,
                Converter.Split(this.GetAttribute("Strikeout", (string) null), Converter.SplitOptions.Groups));
            this.LoadPen("Strikeout", "Strikeout", properties);

            this.LoadPen("Underline", properties,
                Converter.Split(this.GetAttribute("Underline", (string) null), Converter.SplitOptions.Groups));
            this.LoadPen("Underline", "Underline", properties);

            // Child elements are read after every attribute, so a child Font element overrides
            // Font attributes on the Style tag. Its attributes are read without a prefix because
            // the path argument is empty.
            if (!this._reader.IsEmptyElement)
            {
                bool loop = true;
                while (loop)
                {
                    // When the input ends before the closing tag, the method returns here and the
                    // style is not added.
                    if (!this.Next())
                    {
                        return;
                    }
                    if (!Reader._styleSymbols.ContainsKey(this._reader.Name))
                    {
                        continue;
                    }
                    var symbol = Reader._styleSymbols[this._reader.Name];

                    switch (this._reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    this.LoadFont("Font", "", properties);
                                    break;
                                case 3:
                                    this.LoadBrush("Brush", "", properties);
                                    break;
                                case 4:
                                    this.LoadBrush("Highlight", "", properties);
                                    break;
                                case 5:
                                    this.LoadPen("Strikeout", "", properties);
                                    break;
                                case 6:
                                    this.LoadPen("Underline", "", properties);
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1)
                            {
                                loop = false;
                            }
                            break;
                    }
                }
            }

            // GetFont returns null only when no Source was set by any layer, and then the default
            // text style's font is used. The brush falls back to the default brush the same way.
            var font = this.GetFont("Font", properties);
            if (font == null)
            {
                font = Text.Text.DefaultStyle.Font;
            }
            var brush = this.GetBrush("Brush", properties);
            if (brush == null)
            {
                brush = Text.Text.DefaultStyle.Brush;
            }
            var style = new Style(font, brush);
            // Superscript is checked second, so when both flags are true the style ends up
            // superscript.
            if (properties.GetValue("Font.Subscript", false))
            {
                style.FontVariant = FontVariant.Subscript;
            }
            if (properties.GetValue("Font.Superscript", false))
            {
                style.FontVariant = FontVariant.Superscript;
            }
            // Highlight, strikeout and underline keep whatever GetBrush and GetPen return, so they
            // stay null when those give null; only font and brush have defaults.
            style.Highlight = this.GetBrush("Highlight", properties);
            style.Strikeout = this.GetPen("Strikeout", properties);
            style.Underline = this.GetPen("Underline", properties);
            style.CharSpacing = properties.GetValue("CharSpacing", (float) 0);
            style.WordSpacing = properties.GetValue("WordSpacing", (float) 0);

            // Every style goes into this read's table, but the report keeps an earlier style with
            // the same id. A fragment therefore cannot replace a report style by reusing its name.
            this._styles.Add(id, style);
            if (!this._report.Styles.ContainsKey(id))
            {
                this._report.Styles.Add(id, style);
            }
        }

        /// <summary>
        /// Reads a split short form by position: the first item is the source, the second the size
        /// through Converter.ToPoints, and each later item becomes a flag set to true. For example,
        /// ["X", "10", "Bold", "Italic"] sets Font.Source, Font.Size, Font.Bold and Font.Italic.
        /// </summary>
        private void LoadFont(string category, PropertyCollection properties, string[] values)
        {
            if (values == null)
            {
                return;
            }
            var count = values.Length;

            if (count == 0)
            {
                return;
            }
            // Appending the dot here makes every key below take the form "Category.Name", which
            // GetFont and the Subscript and Superscript checks in LoadStyle rely on.
            category += ".";

            properties.SetValue(category + "Source", values[0]);

            if (count == 1)
            {
                return;
            }
            properties.SetValue(category + "Size", Converter.ToPoints(values[1]));

            for (int i = 2; i < count; i++)
            {
                properties.SetValue(category + values[i], true);
            }
        }

        /// <summary>
        /// Reads font attributes into the category's keys, passing existing values as fallbacks, so
        /// it only overrides what the element states. The path selects prefixed names like
        /// "Font.Size" on a Style tag, or bare names like "Size" when it is empty.
        /// </summary>
        private void LoadFont(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "")
            {
                path += ".";
            }
            // Each space-separated Style word is set to true. Words are only added, so a flag that
            // is already true stays true.
            this.LoadFontStyle(category, properties, Converter.Split(this.GetAttribute(path + "Style", (string) null)));

            properties.SetValue(category + "Source",
                this.GetAttribute(path + "Source", properties.GetValue(category + "Source", (string) null)));
            // When no layer gave a size, 12 is used here, the same fallback GetFont applies.
            properties.SetValue(category + "Size",
                this.GetAttribute(path + "Size", properties.GetValue(category + "Size", (float) 12)));
            properties.SetValue(category + "Strikeout",
                this.GetAttribute(path + "Strikeout", properties.GetValue(category + "Strikeout", false)));
            properties.SetValue(category + "Underline",
                this.GetAttribute(path + "Underline", properties.GetValue(category + "Underline", false)));

            properties.SetValue(category + "Subscript",
                this.GetAttribute(path + "Subscript", properties.GetValue(category + "Subscript", false)));
            properties.SetValue(category + "Superscript",
                this.GetAttribute(path + "Superscript", properties.GetValue(category + "Superscript", false)));
        }

        /// <summary>
        /// Each word becomes a true flag under the category, for example "Bold" giving "Font.Bold".
        /// A null list adds nothing.
        /// </summary>
        private void LoadFontStyle(string category, PropertyCollection properties, string[] values)
        {
            if (values == null)
            {
                return;
            }
            foreach (var item in values)
            {
                properties.SetValue(category + item, true);
            }
        }

        /// <summary>
        /// Turns the collected Source and Size into a Font and caches it by both values. When no
        /// source was set it returns null without caching anything.
        /// </summary>
        private Font GetFont(string category, PropertyCollection properties)
        {
            category += ".";
            var source = properties.GetValue(category + "Source", (string) null);
            if (source == null)
            {
                return null;
            }
            var size = properties.GetValue(category + "Size", (float) 12);
            // The size is written with Converter.ToString using 3 as its second argument, so the
            // same source at sizes 10 and 12 makes two keys and two fonts, and repeated requests
            // at one size share one object.
            var key = source + ", " + Converter.ToString(size, 3);
            if (this._fonts.ContainsKey(key))
            {
                return this._fonts[key];
            }

            Font font = null;
            // Built-in font classes come first, so a name in this table is never looked up among
            // embedded resources or the callback.
            if (Reader._resourceFonts.ContainsKey(source))
            {
                switch (Reader._resourceFonts[source])
                {
                    case 1:
                        font = new Arial(size);
                        break;
                    case 2:
                        font = new ArialBold(size);
                        break;
                    case 3:
                        font = new ArialBoldItalic(size);
                        break;
                    case 4:
                        font = new ArialItalic(size);
                        break;
                    case 5:
                        font = new CourierNew(size);
                        break;
                    case 6:
                        font = new CourierNewBold(size);
                        break;
                    case 7:
                        font = new CourierNewBoldItalic(size);
                        break;
                    case 8:
                        font = new CourierNewItalic(size);
                        break;
                    case 9:
                        font = new Garamond(size);
                        break;
                    case 10:
                        font = new GaramondBold(size);
                        break;
                    case 11:
                        font = new GaramondItalic(size);
                        break;
                    case 12:
                        font = new Impact(size);
                        break;
                    case 13:
                        font = new MonotypeCorsiva(size);
                        break;
                    case 14:
                        font = new SansSerif(size);
                        break;
                    case 15:
                        font = new Symbol(size);
                        break;
                    case 16:
                        font = new Tahoma(size);
                        break;
                    case 17:
                        font = new TahomaBold(size);
                        break;
                    case 18:
                        font = new TimesNewRoman(size);
                        break;
                    case 19:
                        font = new TimesNewRomanBold(size);
                        break;
                    case 20:
                        font = new TimesNewRomanBoldItalic(size);
                        break;
                    case 21:
                        font = new TimesNewRomanItalic(size);
                        break;
                    case 22:
                        font = new Verdana(size);
                        break;
                    case 23:
                        font = new VerdanaBold(size);
                        break;
                    case 24:
                        font = new VerdanaBoldItalic(size);
                        break;
                    case 25:
                        font = new VerdanaItalic(size);
                        break;
                    case 26:
                        font = new Webdings(size);
                        break;
                    case 27:
                        font = new Wingdings(size);
                        break;
                    case 28:
                        font = new Calibri(size);
                        break;
                    case 29:
                        font = new CalibriBold(size);
                        break;
                    case 30:
                        font = new CalibriBoldItalic(size);
                        break;
                    case 31:
                        font = new CalibriItalic(size);
                        break;
                    case 32:
                        font = new Georgia(size);
                        break;
                    case 33:
                        font = new GeorgiaBold(size);
                        break;
                    case 34:
                        font = new GeorgiaBoldItalic(size);
                        break;
                    case 35:
                        font = new GeorgiaItalic(size);
                        break;
                    case 36:
                        font = new SegoeUI(size);
                        break;
                    case 37:
                        font = new SegoeUIBold(size);
                        break;
                    case 38:
                        font = new SegoeUIBoldItalic(size);
                        break;
                    case 39:
                        font = new SegoeUIItalic(size);
                        break;
                }
            }
            else if (this._resources.ContainsKey(source))
            {
                font = new Font(this._resources[source], size);
            }
            else if (this._report.Callback != null)
            {
                var stream = this._report.Callback.LoadFont(source);
                if (stream != null)
                {
                    font = new Font(stream, size);
                }
                if (font == null)
                {
                    font = new Font(this._report.Callback.ResolvePath(source), size);
                }
            }
            else
            {
                // Without a callback, the load delegate is tried first, then the path delegate,
                // and finally the source text itself is used as a path.
                if (this._report.Delegates.LoadFontDelegate != null)
                {
                    var stream = this._report.Delegates.LoadFontDelegate(source);
                    if (stream != null)
                    {
                        font = new Font(stream, size);
                    }
                }
                if (font == null)
                {
                    if (this._report.Delegates.ResolvePathDelegate != null)
                    {
                        font = new Font(this._report.Delegates.ResolvePathDelegate(source), size);
                    }
                    else
                    {
                        font = new Font(source, size);
                    }
                }
            }

            // The key cannot already be present, since an earlier hit returned above.
            this._fonts.Add(key, font);
            return font;
        }

        /// <summary>
        /// Resolves an image name in the same order as GetFont, but path-based images are built
        /// only when the file exists. When nothing matches, null is cached, so the same name is not
        /// looked up again during this Read.
        /// </summary>
        private Image GetImage(string source)
        {
            // Null or empty names return null without touching the cache.
            if (string.IsNullOrEmpty(source))
            {
                return null;
            }
            if (this._images.ContainsKey(source))
            {
                return this._images[source];
            }

            Image image = null;
            if (this._resources.ContainsKey(source))
            {
                image = new Image(this._resources[source]);
            }
            else if (this._report.Callback != null)
            {
                var data = this._report.Callback.LoadImage(source);
                if (data != null)
                {
                    image = new Image(data);
                }
                if (image == null)
                {
                    // A null or empty resolved path, or one that points to no file, leaves the
                    // image null instead of throwing.
                    var path = this._report.Callback.ResolvePath(source);
                    if (!string.IsNullOrEmpty(path))
                    {
                        if (File.Exists(path))
                        {
                            image = new Image(path);
                        }
                    }
                }
            }
            else
            {
                if (this._report.Delegates.LoadImageDelegate != null)
                {
                    var data = this._report.Delegates.LoadImageDelegate(source);
                    if (data != null)
                    {
                        image = new Image(data);
                    }
                }
                if (image == null)
                {
                    if (this._report.Delegates.ResolvePathDelegate != null)
                    {
                        var path = this._report.Delegates.ResolvePathDelegate(source);
                        if (!string.IsNullOrEmpty(path))
                        {
                            if (File.Exists(path))
                            {
                                image = new Image(path);
                            }
                        }
                    }
                    else if (File.Exists(source))
                    {
                        image = new Image(source);
                    }
                }
            }
            this._images.Add(source, image);
            return image;
        }

        /// <summary>
        /// Uses the same lookup and file-existence checks as GetImage, including caching null for a
        /// name that resolves to nothing, but it does not test for an empty name before the cache
        /// lookup.
        /// </summary>
        private Metafile GetMetafile(string source)
        {
            if (this._metafiles.ContainsKey(source))
            {
                return this._metafiles[source];
            }

            Metafile metafile = null;
            if (this._resources.ContainsKey(source))
            {
                metafile = new Metafile(this._resources[source]);
            }
            else if (this._report.Callback != null)
            {
                var data = this._report.Callback.LoadMetafile(source);
                if (data != null)
                {
                    metafile = new Metafile(data);
                }
                if (metafile == null)
                {
                    var path = this._report.Callback.ResolvePath(source);
                    if (!string.IsNullOrEmpty(path))
                    {
                        if (File.Exists(path))
                        {
                            metafile = new Metafile(path);
                        }
                    }
                }
            }
            else
            {
                if (this._report.Delegates.LoadMetafileDelegate != null)
                {
                    var data = this._report.Delegates.LoadMetafileDelegate(source);
                    if (data != null)
                    {
                        metafile = new Metafile(data);
                    }
                }
                if (metafile == null)
                {
                    if (this._report.Delegates.ResolvePathDelegate != null)
                    {
                        var path = this._report.Delegates.ResolvePathDelegate(source);
                        if (!string.IsNullOrEmpty(path))
                        {
                            if (File.Exists(path))
                            {
                                metafile = new Metafile(path);
                            }
                        }
                    }
                    else if (File.Exists(source))
                    {
                        metafile = new Metafile(source);
                    }
                }
            }

            this._metafiles.Add(source, metafile);
            return metafile;
        }

        /// <summary>
        /// Turns a split brush value into typed keys by how many items it has: one color makes a
        /// solid brush, two make a linear gradient from start to end, and a third sets the gradient
        /// angle. For example, [a, b, "45"] stores both colors and Angle 45. Null, empty or longer
        /// lists leave the properties unchanged.
        /// </summary>
        private void LoadBrush(string category, PropertyCollection properties, string[] values)
        {
            if (values == null)
            {
                return;
            }
            category += ".";
            switch (values.Length)
            {
                case 1:
                    properties.SetValue(category + "Type", "SolidColor");
                    properties.SetValue(category + "Color", Color.Parse(values[0]));
                    break;

                case 2:
                    properties.SetValue(category + "Type", "LinearGradient");
                    properties.SetValue(category + "StartColor", Color.Parse(values[0]));
                    properties.SetValue(category + "EndColor", Color.Parse(values[1]));
                    break;

                case 3:
                    properties.SetValue(category + "Type", "LinearGradient");
                    properties.SetValue(category + "StartColor", Color.Parse(values[0]));
                    properties.SetValue(category + "EndColor", Color.Parse(values[1]));
                    // The angle is parsed with Converter.NumberFormatInfo instead of the current
                    // culture. Convert.ToSingle throws FormatException on text that is not a
                    // number.
                    properties.SetValue(category + "Angle", Convert.ToSingle(values[2], Converter.NumberFormatInfo));
                    break;
            }
        }
    }
}
