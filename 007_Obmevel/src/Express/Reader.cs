/*
 * Builds a Report object model from an XML document, reading it forward-only through one
 * XmlTextReader cursor. Read finds the Report element, and each LoadX method handles one element
 * kind: it reads that element's attributes, then, unless the element is empty, walks the following
 * nodes. Known child names are sent to their own loaders through a static name-to-code table, and
 * the method returns on its own end tag. Resources, styles, fonts, images, brushes and pens are
 * collected into dictionaries that Read recreates, so later elements can refer back by Id or reuse
 * equal objects. Fonts, brushes, pens and page sizes are gathered into a PropertyCollection, and
 * the matching GetX method builds the object once the element ends.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Graphics.Fonts;
using Obmevel.Utils;
using Obmevel.Utils.Inflater;

namespace Obmevel.Express
{
    using PDF = Obmevel.Report.Preferences.PDF;
    using XPS = Obmevel.Report.Preferences.XPS;
    using FontVariant = Obmevel.Report.FontVariant;
    using TextAlignment = Obmevel.Report.TextAlignment;
    using Orientation = Obmevel.Report.Orientation;

	/// <summary>
	/// All Load methods share the one _reader cursor that Read assigns. Each Load method expects
	/// the cursor on its element's start tag. Methods with a child loop leave it on that element's
	/// end tag, and attribute-only methods leave it where it was, so the caller's loop resumes
	/// right after the element. An empty element has no end tag, so those methods return before
	/// looping.
	/// </summary>
	internal class Reader : Obmevel.Report.IO.ReaderBase
	{
        /// <summary>
        /// Maps built-in font names to the codes used by GetFont's switch. A Source matching one of
        /// these names is built from the matching font class and is never looked up among
        /// resources, through the callback or as a file. Lookups use the default comparer, so names
        /// are case-sensitive, as in every table here.
        /// </summary>
        private static Dictionary<string, short> _resourceFonts;
        /// <summary>
        /// Each table from here on maps the element names one Load method cares about to a code for
        /// its switch. Code 1 is the method's own element and is used to spot its end tag. Names
        /// missing from a table are skipped, and a code means something only within its own table.
        /// </summary>
        private static Dictionary<string, short> _reportSymbols;
        private static Dictionary<string, short> _infoSymbols;
        private static Dictionary<string, short> _preferencesSymbols;
        private static Dictionary<string, short> _pdfSymbols;
        private static Dictionary<string, short> _encryptorSymbols;
        private static Dictionary<string, short> _xpsSymbols;
        private static Dictionary<string, short> _resourcesSymbols;
        private static Dictionary<string, short> _stylesSymbols;
        private static Dictionary<string, short> _styleSymbols;
        /// <summary>
        /// Brush, Highlight and Background all map to code 1, because the same brush loader serves
        /// all three elements and the end tag of whichever one started the call ends its loop.
        /// </summary>
        private static Dictionary<string, short> _brushSymbols;
        private static Dictionary<string, short> _blendSymbols;
        private static Dictionary<string, short> _bookmarksSymbols;
        private static Dictionary<string, short> _pagesSymbols;
        private static Dictionary<string, short> _pageSymbols;
        /// <summary>
        /// The three text tables differ: in the Text table Link and Block are 2 and 3, while the
        /// Link and Block tables each give their own name 1 and list the other at 2.
        /// </summary>
        private static Dictionary<string, short> _textSymbols;
        private static Dictionary<string, short> _textLinkSymbols;
        private static Dictionary<string, short> _textBlockSymbols;
        private static Dictionary<string, short> _imageSymbols;
        private static Dictionary<string, short> _labelSymbols;
        private static Dictionary<string, short> _lineSymbols;
        private static Dictionary<string, short> _polylineSymbols;
        private static Dictionary<string, short> _polygonSymbols;
        private static Dictionary<string, short> _rectangleSymbols;
        private static Dictionary<string, short> _ellipseSymbols;
        private static Dictionary<string, short> _arcSymbols;
        private static Dictionary<string, short> _pieSymbols;
        private static Dictionary<string, short> _pathSymbols;

        /// <summary>
        /// The model being filled. Info, preferences, bookmarks and pages are written into it, and
        /// its Callback, when set, resolves paths and handles merge codes and injectors.
        /// </summary>
        private Report _report;
        /// <summary>
        /// Decoded resource bytes keyed by Id. Fonts and images share this one dictionary, so an Id
        /// may be used only once across both kinds. Font entries hold inflated streams; image
        /// entries hold the Base64-decoded bytes as read.
        /// </summary>
        private Dictionary<string, MemoryStream> _resources;
        /// <summary>
        /// Styles by Id, filled while the Styles section is read. Text looks them up by its Style
        /// attribute, so a text can only use a style that appears earlier in the document.
        /// </summary>
        private Dictionary<string, Style> _styles;
        /// <summary>
        /// Font cache keyed by source plus formatted size, so every use of the same face at the
        /// same size shares one Font object.
        /// </summary>
        private Dictionary<string, Font> _fonts;
        /// <summary>
        /// Image cache keyed by source text, so repeated uses of one source, by page images or
        /// texture brushes, share one Image.
        /// </summary>
        private Dictionary<string, Obmevel.Graphics.Image> _images;
        /// <summary>
        /// Solid color brushes used as their own key. A new brush that the brush type's equality
        /// treats as equal to a cached one is dropped, and the cached instance is returned instead.
        /// </summary>
        private Dictionary<Brush, Brush> _brushes;
        /// <summary>
        /// Pens keyed by themselves in the same way, so equal pens across shapes share one
        /// instance.
        /// </summary>
        private Dictionary<Pen, Pen> _pens;
        /// <summary>
        /// Inflates font resource data. It is created once per Reader and reused across Read calls.
        /// </summary>
        private Engine _compressor;

        /// <summary>
        /// Fills every lookup table once, before any Reader is used. The capacities passed in are
        /// only starting sizes.
        /// </summary>
        static Reader()
        {
            // Codes 1 to 27 here must match the cases in GetFont's switch. A name added here
            // without a matching case leaves font null in GetFont.
            _resourceFonts = new Dictionary<string, short>(30);
            _resourceFonts.Add("Arial", 1);
            _resourceFonts.Add("ArialBold", 2);
            _resourceFonts.Add("ArialBoldItalic", 3);
            _resourceFonts.Add("ArialItalic", 4);
            _resourceFonts.Add("CourierNew", 5);
            _resourceFonts.Add("CourierNewBold", 6);
            _resourceFonts.Add("CourierNewBoldItalic", 7);
            _resourceFonts.Add("CourierNewItalic", 8);
            _resourceFonts.Add("Garamond", 9);
            _resourceFonts.Add("GaramondBold", 10);
            _resourceFonts.Add("GaramondItalic", 11);
            _resourceFonts.Add("Impact", 12);
            _resourceFonts.Add("MonotypeCorsiva", 13);
            _resourceFonts.Add("SansSerif", 14);
            _resourceFonts.Add("Symbol", 15);
            _resourceFonts.Add("Tahoma", 16);
            _resourceFonts.Add("TahomaBold", 17);
            _resourceFonts.Add("TimesNewRoman", 18);
            _resourceFonts.Add("TimesNewRomanBold", 19);
            _resourceFonts.Add("TimesNewRomanBoldItalic", 20);
            _resourceFonts.Add("TimesNewRomanItalic", 21);
            _resourceFonts.Add("Verdana", 22);
            _resourceFonts.Add("VerdanaBold", 23);
            _resourceFonts.Add("VerdanaBoldItalic", 24);
            _resourceFonts.Add("VerdanaItalic", 25);
            _resourceFonts.Add("Webdings", 26);
            _resourceFonts.Add("Wingding", 27);

            // Report section names. Report itself is code 1 and only ends LoadReport's loop; codes
            // 2 to 7 pick the section loader.
            _reportSymbols = new Dictionary<string, short>(10);
            _reportSymbols.Add("Report", 1);
            _reportSymbols.Add("Info", 2);
            _reportSymbols.Add("Preferences", 3);
            _reportSymbols.Add("Resources", 4);
            _reportSymbols.Add("Styles", 5);
            _reportSymbols.Add("Bookmarks", 6);
            _reportSymbols.Add("Pages", 7);

            _infoSymbols = new Dictionary<string, short>(5);
            _infoSymbols.Add("Info", 1);
            _infoSymbols.Add("Property", 2);

            _preferencesSymbols = new Dictionary<string, short>(5);
            _preferencesSymbols.Add("Preferences", 1);
            _preferencesSymbols.Add("PDF", 2);
            _preferencesSymbols.Add("XPS", 3);

            _pdfSymbols = new Dictionary<string, short>(5);
            _pdfSymbols.Add("PDF", 1);
            _pdfSymbols.Add("Info", 2);
            _pdfSymbols.Add("Viewer", 3);
            _pdfSymbols.Add("Encryptor", 4);

            _encryptorSymbols = new Dictionary<string, short>(5);
            _encryptorSymbols.Add("Encryptor", 1);
            _encryptorSymbols.Add("Password", 2);
            _encryptorSymbols.Add("Permissions", 3);

            _xpsSymbols = new Dictionary<string, short>(5);
            _xpsSymbols.Add("XPS", 1);
            _xpsSymbols.Add("Info", 2);

            _resourcesSymbols = new Dictionary<string, short>(5);
            _resourcesSymbols.Add("Resources", 1);
            _resourcesSymbols.Add("Font", 2);
            _resourcesSymbols.Add("Image", 3);

            _stylesSymbols = new Dictionary<string, short>(5);
            _stylesSymbols.Add("Styles", 1);
            _stylesSymbols.Add("Style", 2);

            _styleSymbols = new Dictionary<string, short>(10);
            _styleSymbols.Add("Style", 1);
            _styleSymbols.Add("Font", 2);
            _styleSymbols.Add("Brush", 3);
            _styleSymbols.Add("Highlight", 4);
            _styleSymbols.Add("Strikeout", 5);
            _styleSymbols.Add("Underline", 6);

            // Brush child element names. Codes 2 to 7 pick the Blend, Center, Radius, Focus,
            // Rectangle and Transform handlers in LoadBrush's child loop.
            _brushSymbols = new Dictionary<string, short>(10);
            _brushSymbols.Add("Brush", 1);
            _brushSymbols.Add("Highlight", 1);
            _brushSymbols.Add("Background", 1);
            _brushSymbols.Add("Blend", 2);
            _brushSymbols.Add("Center", 3);
            _brushSymbols.Add("Radius", 4);
            _brushSymbols.Add("Focus", 5);
            _brushSymbols.Add("Rectangle", 6);
            _brushSymbols.Add("Transform", 7);

            _blendSymbols = new Dictionary<string, short>(5);
            _blendSymbols.Add("Blend", 1);
            _blendSymbols.Add("Entry", 2);

            _bookmarksSymbols = new Dictionary<string, short>(5);
            _bookmarksSymbols.Add("Bookmarks", 1);
            _bookmarksSymbols.Add("Bookmark", 2);

            _pagesSymbols = new Dictionary<string, short>(5);
            _pagesSymbols.Add("Pages", 1);
            _pagesSymbols.Add("Page", 2);

            // Page child names. Code 2 updates the size, and codes 3 to 13 each add one drawing
            // object of that kind to the page.
            _pageSymbols = new Dictionary<string, short>(15);
            _pageSymbols.Add("Page", 1);
            _pageSymbols.Add("Size", 2);
            _pageSymbols.Add("Label", 3);
            _pageSymbols.Add("Line", 4);
            _pageSymbols.Add("Polyline", 5);
            _pageSymbols.Add("Polygon", 6);
            _pageSymbols.Add("Rectangle", 7);
            _pageSymbols.Add("Ellipse", 8);
            _pageSymbols.Add("Arc", 9);
            _pageSymbols.Add("Pie", 10);
            _pageSymbols.Add("Path", 11);
            _pageSymbols.Add("Text", 12);
            _pageSymbols.Add("Image", 13);

            _textSymbols = new Dictionary<string, short>(10);
            _textSymbols.Add("Text", 1);
            _textSymbols.Add("Link", 2);
            _textSymbols.Add("Block", 3);
            _textSymbols.Add("MergeCode", 4);
            _textSymbols.Add("DateTime", 5);
            _textSymbols.Add("Injector", 6);

            _textLinkSymbols = new Dictionary<string, short>(10);
            _textLinkSymbols.Add("Link", 1);
            _textLinkSymbols.Add("Block", 2);
            _textLinkSymbols.Add("MergeCode", 3);
            _textLinkSymbols.Add("DateTime", 4);
            _textLinkSymbols.Add("Injector", 5);

            _textBlockSymbols = new Dictionary<string, short>(10);
            _textBlockSymbols.Add("Block", 1);
            _textBlockSymbols.Add("Link", 2);
            _textBlockSymbols.Add("MergeCode", 3);
            _textBlockSymbols.Add("DateTime", 4);
            _textBlockSymbols.Add("Injector", 5);

            _imageSymbols = new Dictionary<string, short>(5);
            _imageSymbols.Add("Image", 1);

            _labelSymbols = new Dictionary<string, short>(5);
            _labelSymbols.Add("Label", 1);
            _labelSymbols.Add("Font", 2);
            _labelSymbols.Add("Brush", 3);

            _lineSymbols = new Dictionary<string, short>(5);
            _lineSymbols.Add("Line", 1);
            _lineSymbols.Add("Pen", 2);

            _polylineSymbols = new Dictionary<string, short>(5);
            _polylineSymbols.Add("Polyline", 1);
            _polylineSymbols.Add("Pen", 2);

            _polygonSymbols = new Dictionary<string, short>(5);
            _polygonSymbols.Add("Polygon", 1);
            _polygonSymbols.Add("Pen", 2);
            _polygonSymbols.Add("Brush", 3);

            _rectangleSymbols = new Dictionary<string, short>(5);
            _rectangleSymbols.Add("Rectangle", 1);
            _rectangleSymbols.Add("Pen", 2);
            _rectangleSymbols.Add("Brush", 3);

            _ellipseSymbols = new Dictionary<string, short>(5);
            _ellipseSymbols.Add("Ellipse", 1);
            _ellipseSymbols.Add("Pen", 2);
            _ellipseSymbols.Add("Brush", 3);

            _arcSymbols = new Dictionary<string, short>(5);
            _arcSymbols.Add("Arc", 1);
            _arcSymbols.Add("Pen", 2);

            _pieSymbols = new Dictionary<string, short>(5);
            _pieSymbols.Add("Pie", 1);
            _pieSymbols.Add("Pen", 2);
            _pieSymbols.Add("Brush", 3);

            _pathSymbols = new Dictionary<string, short>(10);
            _pathSymbols.Add("Path", 1);
            _pathSymbols.Add("Pen", 2);
            _pathSymbols.Add("Brush", 3);
            _pathSymbols.Add("MoveTo", 4);
            _pathSymbols.Add("LineTo", 5);
            _pathSymbols.Add("CurveTo", 6);
            _pathSymbols.Add("ClosePath", 7);
        }

		/// <summary>
		/// Keeps the target report and creates the inflater. The caches are left unset until Read
		/// runs, so Read must be called before any other member.
		/// </summary>
		public Reader(Report report)
		{
			_report = report;
            _compressor = new Engine();
		}

		/// <summary>
		/// Entry point. It replaces every cache with an empty one, so nothing carries over between
		/// documents, then scans nodes until Next returns false and hands each node named Report to
		/// LoadReport. Pages and bookmarks are added to the report given to the constructor, so
		/// reading twice appends to the same report.
		/// </summary>
		public void Read(XmlTextReader reader)
		{
            _reader = reader;
            _resources = new Dictionary<string, MemoryStream>(25);
            _styles = new Dictionary<string, Style>(25);
            _fonts = new Dictionary<string, Font>(25);
            _images = new Dictionary<string, Obmevel.Graphics.Image>(25);
            _brushes = new Dictionary<Brush, Brush>(25);
            _pens = new Dictionary<Pen, Pen>(25);

            while (Next())
            {
                // The name test does not check the node type. LoadReport normally consumes the
                // Report end tag, so this loop moves on past it.
                if (_reader.Name == "Report")
                    LoadReport();
			}
		}

        /// <summary>
        /// Loads the top-level sections in whatever order they occur. Order still matters for
        /// references: Resources must come before the Styles and Pages that use their Ids, and
        /// Styles before the Pages whose text cites them, because lookups see only what has been
        /// read so far.
        /// </summary>
        private void LoadReport()
        {
            // An empty Report element has no end tag, so looping here would read on into nodes
            // that belong elsewhere.
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                // Nodes whose name is not in the table are skipped, including text nodes with an
                // empty name. Names inside nested sections have already been consumed by the
                // section loaders.
                if (!_reportSymbols.ContainsKey(_reader.Name))
                    continue;

                // The indexer cannot throw here because the key was just checked.
                short kind = _reportSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (kind)
                        {
                            case 2: LoadInfo(_report.Info); break;
                            case 3: LoadPreferences(_report.Preferences); break;
                            case 4: LoadResources(); break;
                            case 5: LoadStyles(); break;
                            case 6: LoadBookmarks(); break;
                            case 7: LoadPages(); break;
                        }
                        break;
                    // Only the Report end tag stops the loop. The section loaders consume their
                    // own end tags, and a stray one just falls through.
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Report
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Each attribute falls back to the property's current value, so missing attributes leave
        /// earlier values as they are. This overload serves the report-level Info element, and the
        /// PDF and XPS overloads are picked by parameter type.
        /// </summary>
        private void LoadInfo(IInfo info)
        {
            info.Title = GetAttribute("Title", info.Title);
            info.Subject = GetAttribute("Subject", info.Subject);
            info.Author = GetAttribute("Author", info.Author);
            info.Manager = GetAttribute("Manager", info.Manager);
            info.Company = GetAttribute("Company", info.Company);
            info.Creator = GetAttribute("Creator", info.Creator);
            info.Copyright = GetAttribute("Copyright", info.Copyright);
            info.Category = GetAttribute("Category", info.Category);
            info.Keywords = GetAttribute("Keywords", info.Keywords);
            info.Comments = GetAttribute("Comments", info.Comments);
            info.Created = GetAttribute("Created", info.Created);
            info.Modified = GetAttribute("Modified", info.Created);

            // Attributes are read before this check, so an empty Info element still sets them.
            // Only non-empty ones can carry Property children.
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_infoSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _infoSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Property
                            LoadInfoProperty(info);
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Info
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// A missing Name or Value becomes an empty string, and the pair is passed to AddProperty
        /// unchanged.
        /// </summary>
        private void LoadInfoProperty(IInfo info)
        {
            string name = GetAttribute("Name", string.Empty);
            string value = GetAttribute("Value", string.Empty);

            info.AddProperty(name, value);
        }

        /// <summary>
        /// Overload for the report-level Preferences element. Its PDF and XPS children go to the
        /// overloads for those types, which are picked from the static types of preferences.PDF and
        /// preferences.XPS.
        /// </summary>
        private void LoadPreferences(IPreferences preferences)
        {
            if (_reader.IsEmptyElement) 
                return;

			while (Next())
			{
                if (!_preferencesSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _preferencesSymbols[_reader.Name];
				switch (_reader.NodeType)
				{
                    case XmlNodeType.Element:
                        switch (kind)
                        {
                            case 2: LoadPreferences(preferences.PDF); break;
                            case 3: LoadPreferences(preferences.XPS); break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Preferences
                            return;
                        break;
                }
			}
        }

        /// <summary>
        /// ColorSpace is read before the emptiness check, so it applies even to an empty PDF
        /// element. It defaults to RGB, and Enum.Parse throws ArgumentException for a name that is
        /// not a ColorSpace member, with case counted.
        /// </summary>
        private void LoadPreferences(PDF.IPreferences preferences)
		{
			preferences.ColorSpace = (PDF.ColorSpace) Enum.Parse(typeof(PDF.ColorSpace), GetAttribute("ColorSpace", "RGB"));
			
			if (_reader.IsEmptyElement) 
				return;

			while (Next())
			{
                if (!_pdfSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _pdfSymbols[_reader.Name];
				switch (_reader.NodeType)
				{
                    case XmlNodeType.Element:
                        switch (kind)
                        {
                            // This resolves to the PDF.IInfo overload, which reads only AuthorType
                            // and ShowCreator, not the general document fields.
                            case 2: LoadInfo(preferences.Info); break;
                            case 3: LoadViewer(preferences.Viewer); break;
                            case 4: LoadEncryptor(preferences.Encryptor); break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // PDF
                            return;
                        break;
                }
			}
		}

		/// <summary>
		/// AuthorType defaults to Author rather than to its current value, so leaving it out sets
		/// Author. ShowCreator keeps its current value when absent. Only attributes are read.
		/// </summary>
		private void LoadInfo(PDF.IInfo info)
		{
            info.AuthorType = (PDF.AuthorType)Enum.Parse(typeof(PDF.AuthorType), GetAttribute("AuthorType", "Author"));
			info.ShowCreator = GetAttribute("ShowCreator", info.ShowCreator);
		}

		/// <summary>
		/// Each viewer flag keeps its current value when its attribute is absent. Only attributes
		/// are read, so any children are left to LoadPreferences, which skips unknown names.
		/// </summary>
		private void LoadViewer(PDF.IViewer viewer)
		{
			viewer.HideToolbar = GetAttribute("HideToolbar", viewer.HideToolbar);
			viewer.HideMenubar = GetAttribute("HideMenubar", viewer.HideMenubar);
			viewer.HideWindowUI = GetAttribute("HideWindowUI", viewer.HideWindowUI);
			viewer.FitWindow = GetAttribute("FitWindow", viewer.FitWindow);
			viewer.CenterWindow = GetAttribute("CenterWindow", viewer.CenterWindow);
			viewer.DisplayDocTitle = GetAttribute("DisplayDocTitle", viewer.DisplayDocTitle);
		}

		/// <summary>
		/// Password and Permissions are children of Encryptor, so an empty Encryptor element
		/// changes nothing.
		/// </summary>
		private void LoadEncryptor(PDF.IEncryptor encryptor)
		{
			if (_reader.IsEmptyElement) 
				return;

			while (Next())
			{
                if (!_encryptorSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _encryptorSymbols[_reader.Name];
				switch (_reader.NodeType)
				{
					case XmlNodeType.Element:
						switch (kind)
						{
                            case 2: LoadPassword(encryptor.Password); break;
                            case 3: LoadPermissions(encryptor.Permissions); break;
						}
						break;					
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Encryptor
                            return;
                        break;
				}
			}
		}

		/// <summary>
		/// Owner and User keep their current values when absent. The strings are stored as read.
		/// </summary>
		private void LoadPassword(PDF.IPassword password)
		{
			password.Owner = GetAttribute("Owner", password.Owner);
			password.User = GetAttribute("User", password.User);
		}

		/// <summary>
		/// Each permission flag keeps its current value when its attribute is absent.
		/// </summary>
		private void LoadPermissions(PDF.IPermissions permissions)
		{
			permissions.Add = GetAttribute("Add", permissions.Add);
			permissions.Copy = GetAttribute("Copy", permissions.Copy);
			permissions.Modify = GetAttribute("Modify", permissions.Modify);
			permissions.Print = GetAttribute("Print", permissions.Print);
		}

        /// <summary>
        /// XPS preferences carry only an Info child. Unlike PDF, no attribute is read from the XPS
        /// element itself.
        /// </summary>
        private void LoadPreferences(XPS.IPreferences preferences)
        {
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_xpsSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _xpsSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Info
                            LoadInfo(preferences.Info);
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // XPS
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// CreatorType defaults to Creator and must name an XPS.CreatorType member, or Enum.Parse
        /// throws.
        /// </summary>
        private void LoadInfo(XPS.IInfo info)
        {
            info.CreatorType = (XPS.CreatorType)Enum.Parse(typeof(XPS.CreatorType), GetAttribute("CreatorType", "Creator"));
        }

        /// <summary>
        /// Reads Font and Image resources into _resources in document order, before anything that
        /// uses them.
        /// </summary>
        private void LoadResources()
        {
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_resourcesSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _resourcesSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (kind)
                        {
                            case 2: LoadFontResource(); break;
                            case 3: LoadImageResource(); break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Resources
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Stores one font resource: the element's Base64 text is decoded in chunks into a stream,
        /// rewound, inflated and saved under Id. An empty Font element is ignored before Id is
        /// checked. A missing, empty or already used Id, including one an image took, throws
        /// ArgumentException.
        /// </summary>
        private void LoadFontResource()
        {
            if (_reader.IsEmptyElement)
                return;

            string id = GetAttribute("Id", (string)null);
            if (string.IsNullOrEmpty(id) || _resources.ContainsKey(id))
                throw new ArgumentException("Id");

            MemoryStream stream = new MemoryStream();

            // Buffer for one ReadBase64 call. Its size bounds only each read, not the size of the
            // resource.
            byte[] buffer = new byte[100000];
            // ReadBase64 decodes the element's content piece by piece. Chunks are appended while
            // the reader is still on a node named Font, and zero-length reads add nothing.
            while (!_reader.EOF && _reader.Name == "Font")
            {
                int size = _reader.ReadBase64(buffer, 0, buffer.Length);
                if (size > 0)
                    stream.Write(buffer, 0, size);
            }
            // Rewinding lets Inflate read the compressed data from its first byte. The inflated
            // stream then takes the raw stream's place.
            stream.Position = 0;
            stream = _compressor.Inflate(stream);

            _resources.Add(id, stream);
        }

        /// <summary>
        /// Same as LoadFontResource, but the decoded bytes are stored without inflating, and the Id
        /// check shares the same dictionary, so a font and an image cannot share an Id.
        /// </summary>
        private void LoadImageResource()
        {
            if (_reader.IsEmptyElement)
                return;

            string id = GetAttribute("Id", (string)null);
            if (string.IsNullOrEmpty(id) || _resources.ContainsKey(id))
                throw new ArgumentException("Id");

            MemoryStream stream = new MemoryStream();

            byte[] buffer = new byte[100000];
            while (!_reader.EOF && _reader.Name == "Image")
            {
                int size = _reader.ReadBase64(buffer, 0, buffer.Length);
                if (size > 0)
                    stream.Write(buffer, 0, size);
            }

            _resources.Add(id, stream);
        }

        /// <summary>
        /// Each Style child becomes one entry in _styles. Unknown children are skipped.
        /// </summary>
        private void LoadStyles()
        {
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_stylesSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _stylesSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Style
                            LoadStyle();
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Styles
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Builds one named Style from three passes into one PropertyCollection, each pass
        /// overriding keys from the earlier ones: shorthand attributes such as Font, dotted
        /// attributes such as Font.Size, then child elements such as a Font child. Font, brush and
        /// pens are built after the end tag. Example: Font="Arial 10" with Font.Size="14" stores
        /// Source Arial and then Size 14, giving Arial at 14.
        /// </summary>
        private void LoadStyle()
        {
            // Id
            string id = GetAttribute("Id", (string)null);
            // Id must be non-empty and unique. A repeated Id throws rather than replacing the
            // earlier style.
            if (string.IsNullOrEmpty(id) || _styles.ContainsKey(id))
                throw new ArgumentException("Id");

            PropertyCollection properties = new PropertyCollection();

            // Character and word spacing
            properties.SetValue("CharSpacing", GetAttribute("CharSpacing", 0f));
            properties.SetValue("WordSpacing", GetAttribute("WordSpacing", 0f));
            
            // Font
            LoadFont("Font", properties, Converter.Split(GetAttribute("Font", (string)null)));
            // With path "Font", LoadFont reads Font.Source, Font.Size and the rest from this same
            // element, using the shorthand values as defaults.
            LoadFont("Font", "Font", properties);
            
            // Brush
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);
            
            // Highlight
            LoadBrush("Highlight", properties, Converter.Split(GetAttribute("Highlight", (string)null)));
            LoadBrush("Highlight", "Highlight", properties);
            
            // Strikeout
            LoadPen("Strikeout", properties, Converter.Split(GetAttribute("Strikeout", (string)null)));
            LoadPen("Strikeout", "Strikeout", properties);
            
            // Underline
            LoadPen("Underline", properties, Converter.Split(GetAttribute("Underline", (string)null)));
            LoadPen("Underline", "Underline", properties);

            // An empty Style element has no children or end tag. Otherwise children are read up to
            // the Style end tag, and if Next runs out first the method returns without adding the
            // style.
            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_styleSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _styleSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                // An empty path makes the loaders read plain attribute names such
                                // as Source, Size or Color from the child element.
                                case 2: LoadFont("Font", "", properties); break; // Font
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                                case 4: LoadBrush("Highlight", "", properties); break; // Highlight
                                case 5: LoadPen("Strikeout", "", properties); break; // Strikeout
                                case 6: LoadPen("Underline", "", properties); break; // Underline
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Style
                                read = false;
                            break;
                    }
                }
            }

            // With no font source stored, GetFont returns null, and the default text style's font
            // is used instead. The brush below falls back the same way.
            Font font = GetFont("Font", properties);
            if (font == null)
                font = Text.DefaultStyle.Font;
                
            Brush brush = GetBrush("Brush", properties);
            if (brush == null)
                brush = Text.DefaultStyle.Brush;

            Style style = new Style(font, brush);
            
            // Superscript is tested last, so when both flags are set the style ends up
            // Superscript. The flags can come from Subscript and Superscript attributes or from
            // words in the shorthand or Style attribute.
            if (properties.GetValue("Font.Subscript", false))
            	style.FontVariant = FontVariant.Subscript;
            if (properties.GetValue("Font.Superscript", false))
            	style.FontVariant = FontVariant.Superscript;
            	
        	// Highlight, strikeout and underline stay null when no key was set for them, so only
        	// the font and brush get defaults.
        	style.Highlight = GetBrush("Highlight", properties);
        	style.Strikeout = GetPen("Strikeout", properties);
			style.Underline = GetPen("Underline", properties);
			style.CharSpacing = properties.GetValue("CharSpacing", 0f);
			style.WordSpacing = properties.GetValue("WordSpacing", 0f);
				
			_styles.Add(id, style);
        }
        
        /// <summary>
        /// Parses the split Font shorthand: the first part is the source, the second is the size
        /// via Converter.ToPoints, and each further part sets a flag named by that part to true.
        /// Example: parts Arial, 10, Bold and Underline set Font.Source, Font.Size, Font.Bold and
        /// Font.Underline. Null or zero parts leave the collection unchanged.
        /// </summary>
        private void LoadFont(string category, PropertyCollection properties, string[] values)
		{
			if (values == null) return;
			
			int length = values.Length;
			if (length == 0) return;
			
			// category becomes the key prefix, so keys read like Font.Size.
			category += '.';
			
			properties.SetValue(category + "Source", values[0]);
				
			if (length == 1) return;
			properties.SetValue(category + "Size", Obmevel.Utils.Converter.ToPoints(values[1]));
				
			for (int i = 2; i < length; i++)
				properties.SetValue(category + values[i], true);
		}
		
		/// <summary>
		/// Reads font attributes, each prefixed by path plus a dot unless path is empty. Every key
		/// is written back with the stored value as its default, so absent attributes keep
		/// shorthand values. Size falls back to 12 and the flags to false when nothing set them,
		/// and Source may be stored as null.
		/// </summary>
		private void LoadFont(string category, string path, PropertyCollection properties)
        {
			category += '.';
			if (path != string.Empty)
				path += '.';

			// Style words are applied first, like the extra shorthand parts, so the explicit
			// Strikeout, Underline, Subscript and Superscript attributes below can still override
			// them.
			LoadFontStyle(category, properties, Converter.Split(GetAttribute(path + "Style", (string)null)));
			properties.SetValue(category + "Source", GetAttribute(path + "Source", properties.GetValue(category + "Source", (string)null)));
			properties.SetValue(category + "Size", GetAttribute(path + "Size", properties.GetValue(category + "Size", 12F)));
			properties.SetValue(category + "Strikeout", GetAttribute(path + "Strikeout", properties.GetValue(category + "Strikeout", false)));
			properties.SetValue(category + "Underline", GetAttribute(path + "Underline", properties.GetValue(category + "Underline", false)));
			properties.SetValue(category + "Subscript", GetAttribute(path + "Subscript", properties.GetValue(category + "Subscript", false)));
			properties.SetValue(category + "Superscript", GetAttribute(path + "Superscript", properties.GetValue(category + "Superscript", false)));
		}
			
		/// <summary>
		/// Each word becomes a true flag under the category prefix, so Style="Bold Italic" sets
		/// Font.Bold and Font.Italic. A null array sets nothing.
		/// </summary>
		private void LoadFontStyle(string category, PropertyCollection properties, string[] values)
		{
			if (values == null) return;
			
			foreach (string value in values)
				properties.SetValue(category + value, true);
        }

        /// <summary>
        /// Turns the Font keys into a Font, or returns null when no source was given. Resolution
        /// tries a built-in name, then a resource Id, then a path from the report callback, and
        /// finally treats the source as a file path. The result is cached by source and size, so
        /// later uses get the cached font.
        /// </summary>
        private Font GetFont(string category, PropertyCollection properties)
		{
			category += '.';
		
			string source = properties.GetValue(category + "Source", (string)null);
			if (source == null) return null;
			
			// Size falls back to 12 here as well, matching LoadFont's default, so the cache key
			// and the font agree.
			float size = properties.GetValue(category + "Size", 12F);
			
			// The key joins the source and the size formatted by Converter.ToString with 3, so
			// sizes that format alike share one cache entry.
			string key = source + ", " + Converter.ToString(size, 3);
			if (_fonts.ContainsKey(key))
				return _fonts[key];

			Font font = null;

			// Built-in names win over resources, so a resource whose Id matches a built-in font
			// name is never used as a font.
			if (_resourceFonts.ContainsKey(source)) // predefined fonts
			{
				switch (_resourceFonts[source])
				{
                    case 1: font = new Arial(size); break;
                    case 2: font = new ArialBold(size); break;
                    case 3: font = new ArialBoldItalic(size); break;
                    case 4: font = new ArialItalic(size); break;
                    case 5: font = new CourierNew(size); break;
                    case 6: font = new CourierNewBold(size); break;
                    case 7: font = new CourierNewBoldItalic(size); break;
                    case 8: font = new CourierNewItalic(size); break;
                    case 9: font = new Garamond(size); break;
                    case 10: font = new GaramondBold(size); break;
                    case 11: font = new GaramondItalic(size); break;
                    case 12: font = new Impact(size); break;
                    case 13: font = new MonotypeCorsiva(size); break;
                    case 14: font = new SansSerif(size); break;
                    case 15: font = new Symbol(size); break;
                    case 16: font = new Tahoma(size); break;
                    case 17: font = new TahomaBold(size); break;
                    case 18: font = new TimesNewRoman(size); break;
                    case 19: font = new TimesNewRomanBold(size); break;
                    case 20: font = new TimesNewRomanBoldItalic(size); break;
                    case 21: font = new TimesNewRomanItalic(size); break;
                    case 22: font = new Verdana(size); break;
                    case 23: font = new VerdanaBold(size); break;
                    case 24: font = new VerdanaBoldItalic(size); break;
                    case 25: font = new VerdanaItalic(size); break;
                    case 26: font = new Webdings(size); break;
                    case 27: font = new Wingding(size); break;                         
				}
			}
            else if (_resources.ContainsKey(source)) // resources
                font = new Font(_resources[source], size);
			else if (_report.Callback != null) // callback
				font = new Font(_report.Callback.ResolvePath(source), size);			
			else // file
				font = new Font(source, size);

			// Every font built is cached, whichever way it was resolved, so a source that fell
			// through to a file path stays that way for the rest of the read.
			_fonts.Add(key, font);

			return font;
		}

        /// <summary>
        /// Resolves an image source the way GetFont resolves a font, minus built-in names: a
        /// resource Id first, then a callback path, then a file path. Each result is cached by
        /// source. A null source makes the dictionary lookup throw ArgumentNullException.
        /// </summary>
        private Obmevel.Graphics.Image GetImage(string source)
        {
			if (_images.ContainsKey(source))
				return _images[source];			
				
			Obmevel.Graphics.Image image = null;

            if (_resources.ContainsKey(source)) // resources
                image = new Obmevel.Graphics.Image(_resources[source]);
			else if (_report.Callback != null) // callback
				image = new Obmevel.Graphics.Image(_report.Callback.ResolvePath(source));			
			else // file
				image = new Obmevel.Graphics.Image(source);
				
			_images.Add(source, image);
			
			return image;
        }

        /// <summary>
        /// The number of parts picks the brush: one part is a solid color, two a linear gradient
        /// from the first color to the second, and three add an angle parsed with the converter's
        /// number format. Any other count, zero included, sets nothing. Example: parts c1, c2 and
        /// 45 give LinearGradient from c1 to c2 at angle 45.
        /// </summary>
        private void LoadBrush(string category, PropertyCollection properties, string[] values)
        {
            if (values == null) return;
            
            category += '.';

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
                    properties.SetValue(category + "Angle", Convert.ToSingle(values[2], Obmevel.Utils.Converter.NumberFormatInfo));
                    break;
            }
        }

        /// <summary>
        /// Reads a brush from attributes prefixed by path, so path Brush reads Brush.Type and
        /// Brush.Color, or from a child element's own attributes when the path is empty. Type falls
        /// back to the stored type, else SolidColor, and Enum.Parse throws for an unknown name.
        /// Each type reads only its own keys, with stored values as defaults.
        /// </summary>
        private void LoadBrush(string category, string path, PropertyCollection properties)
        {
            category += '.';
            if (path != string.Empty)
                path += '.';

            string type = GetAttribute(path + "Type", properties.GetValue(category + "Type", "SolidColor"));
            // A solid brush with no Color attribute here changes nothing and returns at once,
            // keeping any shorthand color. With an empty path this also returns before any child
            // elements are read.
            if (type == "SolidColor" && !ContainsAttribute(path + "Color"))
                return;

            properties.SetValue(category + "Type", type);
            switch ((BrushType) Enum.Parse(typeof(BrushType), type))
            {
                case BrushType.SolidColor:
                    properties.SetValue(category + "Color", GetAttribute(path + "Color", properties.GetValue(category + "Color", Colors.Black)));
                    break;
                case BrushType.LinearGradient:
                    properties.SetValue(category + "StartColor", GetAttribute(path + "StartColor", properties.GetValue(category + "StartColor", Colors.Black)));
                    properties.SetValue(category + "EndColor", GetAttribute(path + "EndColor", properties.GetValue(category + "EndColor", Colors.Black)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle", properties.GetValue(category + "Angle", 0F)));
                    break;
                case BrushType.LinearGradientDirect:
                    // Rectangle and Transform are read first from the shorthand attribute and then
                    // from dotted attributes, so dotted values override shorthand ones, in the
                    // same pattern as font and pen.
                    LoadRectangle(category + "Rectangle", properties, Converter.Split(GetAttribute(path + "Rectangle", (string)null)));
                    LoadRectangle(category + "Rectangle", path + "Rectangle", properties);
                    LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", (string)null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
                case BrushType.RadialGradient:
                    properties.SetValue(category + "StartColor", GetAttribute(path + "StartColor", properties.GetValue(category + "StartColor", Colors.Black)));
                    properties.SetValue(category + "EndColor", GetAttribute(path + "EndColor", properties.GetValue(category + "EndColor", Colors.Black)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle", properties.GetValue(category + "Angle", 0F)));
                    // Center, Radius and Focus are each seeded with 0.5, 0.5 before the shorthand
                    // and dotted forms get a chance to set them.
                    SetPoint(category + "Center", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", (string)null)));
                    LoadPoint(category + "Center", path + "Center", properties);
                    SetPoint(category + "Radius", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Radius", properties, Converter.Split(GetAttribute(path + "Radius", (string)null)));
                    LoadPoint(category + "Radius", path + "Radius", properties);
                    SetPoint(category + "Focus", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", (string)null)));
                    LoadPoint(category + "Focus", path + "Focus", properties);
                    break;
                case BrushType.RadialGradientDirect:
                    SetPoint(category + "Center", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", (string)null)));
                    LoadPoint(category + "Center", path + "Center", properties);
                    SetPoint(category + "Radius", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Radius", properties, Converter.Split(GetAttribute(path + "Radius", (string)null)));
                    LoadPoint(category + "Radius", path + "Radius", properties);
                    SetPoint(category + "Focus", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", (string)null)));
                    LoadPoint(category + "Focus", path + "Focus", properties);
                    LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", (string)null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
                case BrushType.Texture:
                    // Source stays null unless set here or earlier. GetBrush later passes it to
                    // GetImage, which needs a non-null source.
                    properties.SetValue(category + "Source", GetAttribute(path + "Source", properties.GetValue(category + "Source", (string)null)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle", properties.GetValue(category + "Angle", 0F)));
                    SetPoint(category + "Radius", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Radius", properties, Converter.Split(GetAttribute(path + "Radius", (string)null)));
                    LoadPoint(category + "Radius", path + "Radius", properties);
                    properties.SetValue(category + "Scale", GetAttribute(path + "Scale", properties.GetValue(category + "Scale", 1F)));
                    SetPoint(category + "Offset", properties, 0.5F, 0.5F);
                    LoadPoint(category + "Offset", properties, Converter.Split(GetAttribute(path + "Offset", (string)null)));
                    LoadPoint(category + "Offset", path + "Offset", properties);
                    break;
                case BrushType.TextureDirect:
                    properties.SetValue(category + "Source", GetAttribute(path + "Source", properties.GetValue(category + "Source", (string)null)));
                    LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", (string)null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
            }

            // Children are read only for a brush element itself. With a path, the reader sits on
            // the owner element, whose children belong to the owner's own loop. Empty elements
            // have no children and no end tag.
            if (_reader.IsEmptyElement || path != string.Empty)
                return;

            while (Next())
            {
                if (!_brushSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _brushSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (kind)
                        {
                            case 2: // Blend
                                // The Blend child's entries become one ColorBlend, stored under
                                // the Blend key, where GetBrush prefers it over the start and end
                                // colors.
                                properties.SetValue(category + "Blend", LoadBlend());
                                break;
                            case 3: // Center
                                LoadPoint(category + "Center", "", properties);
                                break;
                            case 4: // Radius
                                LoadPoint(category + "Radius", "", properties);
                                break;
                            case 5: // Focus
                                LoadPoint(category + "Focus", "", properties);
                                break;
                            case 6: // Rectangle
                                LoadRectangle(category + "Rectangle", "", properties);
                                break;
                            case 7: // Transform
                                LoadMatrix(category + "Transform", "", properties); 
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // The end tag of whichever of Brush, Highlight or Background started this
                        // call ends the loop, since all three share code 1.
                        if (kind == 1) // Brush | Highlight | Background
                            return;
                        break;
                }
            }
        }
            
        /// <summary>
        /// Builds the brush named by the Type key, or returns null if no Type was stored. Solid
        /// brushes are shared: a named brush from Brushes.GetBrush for the color's text form comes
        /// first, then an equal brush from _brushes, and otherwise the new brush is cached. Every
        /// other brush type is created anew on each call.
        /// </summary>
        private Brush GetBrush(string category, PropertyCollection properties)
        {
            category += '.';
            if (properties.ContainsKey(category + "Type"))
            {
                string type = properties.GetValue(category + "Type", "SolidColor");
                switch ((BrushType) Enum.Parse(typeof(BrushType), type))
                {
                    case BrushType.SolidColor:
                        // Solid color brush
                        Color color = properties.GetValue(category + "Color", Obmevel.Graphics.Colors.Black);
                        // Brushes.GetBrush returns a brush for colors it knows by their text form.
                        // For those colors, _brushes is never consulted.
                        Brush key = Brushes.GetBrush(color.ToString());
                        if (key != null)
                            return key;

                        key = new SolidColorBrush(color);
                        if (_brushes.ContainsKey(key))
                            return _brushes[key];

                        _brushes.Add(key, key);

                        return key;
                    case BrushType.LinearGradient:
                        // Linear gradient brush
                        float angle = properties.GetValue(category + "Angle", 0F);
                        // When a Blend is present, it replaces the start and end colors.
                        ColorBlend blend = (ColorBlend) properties.GetValue(category + "Blend", (object)null);
                        if (blend != null)
                            return new LinearGradientBrush(blend, angle);

                        Color startColor = properties.GetValue(category + "StartColor", Colors.Black);
                        Color endColor = properties.GetValue(category + "EndColor", Colors.Black);
                        return new LinearGradientBrush(startColor, endColor, angle);
                    case BrushType.LinearGradientDirect:
                        // Direct linear gradient brush
                        ColorBlend blend2 = (ColorBlend) properties.GetValue(category + "Blend", (object)null);
                        if (blend2 != null)
                        {
                            Obmevel.Graphics.Rectangle rectangle = GetRectangle(category + "Rectangle", properties);
                            Matrix matrix = GetMatrix(category + "Transform", properties);
                            return new LinearGradientDirectBrush(blend2, rectangle, matrix);
                        }
                        break;
                    case BrushType.RadialGradient:
                        // Radial gradient brush
                        float angle3 = properties.GetValue(category + "Angle", 0F);
                        Point center = GetPoint(category + "Center", properties);
                        Point radius = GetPoint(category + "Radius", properties);
                        Point focus = GetPoint(category + "Focus", properties);

                        // With no Blend, a two-color radial gradient is built from StartColor and
                        // EndColor, which default to black.
                        ColorBlend blend3 = (ColorBlend) properties.GetValue(category + "Blend", (object)null);
                        if (blend3 == null)
                        {
                            Color startColor3 = properties.GetValue(category + "StartColor", Colors.Black);
                            Color endColor3 = properties.GetValue(category + "EndColor", Colors.Black);
                            return new RadialGradientBrush(startColor3, endColor3, angle3, center, radius, focus);
                        }
                        
                        return new RadialGradientBrush(blend3, angle3, center, radius, focus);
                    case BrushType.RadialGradientDirect:
                        // Direct radial gradient brush
                        ColorBlend blend4 = (ColorBlend) properties.GetValue(category + "Blend", (object)null);
                        if (blend4 != null)
                        {
                            Point center5 = GetPoint(category + "Center", properties);
                            Point radius5 = GetPoint(category + "Radius", properties);
                            Point focus5 = GetPoint(category + "Focus", properties);
                            Matrix matrix = GetMatrix(category + "Transform", properties);
                            return new RadialGradientDirectBrush(blend4, center5, radius5, focus5, matrix);
                        }
                        break;
                    case BrushType.Texture:
                        // Texture Brush
                        string source6 = properties.GetValue(category + "Source", (string)null);
                        // A texture brush without a Source reaches GetImage with null.
                        Obmevel.Graphics.Image image6 = GetImage(source6);                        
                        float angle6 = properties.GetValue(category + "Angle", 0F);
                        float scale6 = properties.GetValue(category + "Scale", 1F);
                        Point offset6 = GetPoint(category + "Offset", properties);
                        return new TextureBrush(image6, angle6, scale6, offset6);
                    case BrushType.TextureDirect:
                        // Direct texture brush
                        string source7 = properties.GetValue(category + "Source", (string)null);
                        Obmevel.Graphics.Image image7 = GetImage(source7);                        
                        Matrix matrix7 = GetMatrix(category + "Transform", properties);
                        return new TextureDirectBrush(image7, matrix7);
                }
            }

            return null;
        }

        /// <summary>
        /// Collects Entry children into a ColorBlend in document order. An empty Blend element
        /// returns null, which GetBrush treats as no blend. If the document ends before the end
        /// tag, the entries read so far are returned.
        /// </summary>
        private ColorBlend LoadBlend()
        {
            if (_reader.IsEmptyElement)
                return null;

            ColorBlend colorBlend = new ColorBlend();

            while (Next())
            {
                if (!_blendSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _blendSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Entry
                            LoadBlendEntry(colorBlend);
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Blend
                            return colorBlend;
                        break;
                }
            }

            return colorBlend;
        }

        /// <summary>
        /// A missing Color becomes black and a missing Offset becomes 0. Entries are added in the
        /// order they appear, with no sorting here.
        /// </summary>
        private void LoadBlendEntry(ColorBlend blend)
        {
            Color color = GetAttribute("Color", Colors.Black);
            float offset = GetAttribute("Offset", 0F);

            blend.Add(color, offset);
        }

        /// <summary>
        /// Positional parts are color, width via ToPoints, dash style, cap, join and miter limit,
        /// and parsing stops after the last part given. Example: parts c, 2 and Dash set Pen.Color,
        /// Pen.Width and Pen.Style, leaving cap, join and miter limit unset. Style, Cap and Join
        /// are stored as text and parsed as enums only in GetPen.
        /// </summary>
        private void LoadPen(string category, PropertyCollection properties, string[] values)
		{
			if (values == null) return;
			
			int length = values.Length;
			if (length == 0) return;
			
			category += '.';
			
			properties.SetValue(category + "Color", Color.Parse(values[0]));
				
			if (length == 1) return;
			properties.SetValue(category + "Width", Obmevel.Utils.Converter.ToPoints(values[1]));
                
			if (length == 2) return;
			properties.SetValue(category + "Style", values[2]);
				
			if (length == 3) return;
			properties.SetValue(category + "Cap", values[3]);
				
			if (length == 4) return;
			properties.SetValue(category + "Join", values[4]);
				
			if (length == 5) return;
			properties.SetValue(category + "MiterLimit", Convert.ToSingle(values[5], Obmevel.Utils.Converter.NumberFormatInfo));
		}

		/// <summary>
		/// Sets a key only when its attribute is present, so shorthand values survive and the
		/// defaults passed to GetAttribute are never used.
		/// </summary>
		private void LoadPen(string category, string path, PropertyCollection properties)
		{
			category += '.';
			if (path != string.Empty)
				path += '.';
			
			if (ContainsAttribute(path + "Color"))
    			properties.SetValue(category + "Color", GetAttribute(path + "Color", Colors.Black));
    		
    		if (ContainsAttribute(path + "Width"))
				properties.SetValue(category + "Width", GetAttribute(path + "Width", 1F));
    		
    		if (ContainsAttribute(path + "Style"))
				properties.SetValue(category + "Style", GetAttribute(path + "Style", "Solid"));
            
            if (ContainsAttribute(path + "Cap"))
				properties.SetValue(category + "Cap", GetAttribute(path + "Cap", "Flat"));

            if (ContainsAttribute(path + "Join"))
				properties.SetValue(category + "Join", GetAttribute(path + "Join", "Miter"));
    		
    		if (ContainsAttribute(path + "MiterLimit"))
    			properties.SetValue(category + "MiterLimit", GetAttribute(path + "MiterLimit", 10F));
		}

        /// <summary>
        /// Returns null unless at least one pen key was set. Otherwise any gaps are filled with
        /// black, width 1, Solid, Flat, Miter and a limit of 10. Enum.Parse throws
        /// ArgumentException for unknown style, cap or join names. Pens that the Pen type's
        /// equality treats as equal share one cached instance.
        /// </summary>
        private Pen GetPen(string category, PropertyCollection properties)
        {
            category += '.';

            if (properties.ContainsKey(category + "Color") ||
                properties.ContainsKey(category + "Width") ||
                properties.ContainsKey(category + "Style") ||
                properties.ContainsKey(category + "Cap") ||
                properties.ContainsKey(category + "Join") ||
                properties.ContainsKey(category + "MiterLimit"))
            {
                Color color = properties.GetValue(category + "Color", Colors.Black);
                float width = properties.GetValue(category + "Width", 1F);
                DashStyle dashStyle = (DashStyle) Enum.Parse(typeof(DashStyle), properties.GetValue(category + "Style", "Solid"));
                LineCap lineCap = (LineCap) Enum.Parse(typeof(LineCap), properties.GetValue(category + "Cap", "Flat"));
                LineJoin lineJoin = (LineJoin) Enum.Parse(typeof(LineJoin), properties.GetValue(category + "Join", "Miter"));
                float miterLimit = properties.GetValue(category + "MiterLimit", 10F);

                Pen pen = new Pen(color, width, dashStyle, lineCap, lineJoin, miterLimit);
                
                if (_pens.ContainsKey(pen))
                    return _pens[pen];

                _pens.Add(pen, pen);

                return pen;
            }

            return null;
        }

        /// <summary>
        /// Only top-level Bookmark elements reach this loop; LoadBookmark's recursion consumes the
        /// nested ones, which land in their parent's Content.
        /// </summary>
        private void LoadBookmarks()
        {
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_bookmarksSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _bookmarksSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Bookmark
                            LoadBookmark(_report.Bookmarks);
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Bookmarks
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Adds the bookmark before reading its children, so nesting follows document order.
        /// Reference and Caption are both required; without either, the bookmark is skipped and its
        /// children are left for the enclosing loop. Opened defaults to true.
        /// </summary>
        private void LoadBookmark(BookmarkCollection bookmarks)
        {
            string reference = GetAttribute("Reference", (string)null);
            string label = GetAttribute("Caption", (string)null);
            if (reference == null || label == null)
                return;

            bool opened = GetAttribute("Opened", true);

            Bookmark bookmark = new Bookmark(reference, label, opened);
            bookmarks.Add(bookmark);

            if (_reader.IsEmptyElement)
                return;

            // Nested bookmarks recurse into this bookmark's Content. Each nested call consumes its
            // own end tag, so the first Bookmark end tag seen here closes this bookmark. Nodes
            // with other names are ignored.
            while (Next())
            {
                if (_reader.Name != "Bookmark")
                    continue;

                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        LoadBookmark(bookmark.Content);
                        break;
                    case XmlNodeType.EndElement:
                        return;
                }
            }
        }

        /// <summary>
        /// Pages are added to the report in document order, one LoadPage call per Page element.
        /// </summary>
        private void LoadPages()
        {
            if (_reader.IsEmptyElement)
                return;

            while (Next())
            {
                if (!_pagesSymbols.ContainsKey(_reader.Name))
                    continue;

                short kind = _pagesSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (kind == 2) // Page
                            LoadPage();
                        break;
                    case XmlNodeType.EndElement:
                        if (kind == 1) // Pages
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Adds the page first, then reads its orientation, which must name an Orientation member
        /// and defaults to Portrait, and its size. Children are drawn into the page in document
        /// order. The size is applied after the Page end tag and only if a width or height was
        /// given; if Next runs out first, the method returns without applying a size.
        /// </summary>
        private void LoadPage()
        {
            IPage page = _report.AddPage();
            page.Orientation = (Orientation) Enum.Parse(typeof(Orientation), GetAttribute("Orientation", "Portrait"));

            // Size
            PropertyCollection pageProperties = new PropertyCollection();
            // Size starts from the shorthand Size attribute, then dotted Size.Width and
            // Size.Height override it, and a Size child can override both.
            LoadPageSize("Size", pageProperties, Converter.Split(GetAttribute("Size", (string)null)));
            LoadPageSize("Size", "Size", pageProperties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_pageSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _pageSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPageSize("Size", "", pageProperties); break;
                                case 3: LoadLabel(page.AddLabel()); break;
                                case 4: LoadLine(page.AddLine()); break;
                                case 5: LoadPolyline(page.AddPolyline()); break;
                                case 6: LoadPolygon(page.AddPolygon()); break;
                                case 7: LoadRectangle(page.AddRectangle()); break;
                                case 8: LoadEllipse(page.AddEllipse()); break;
                                case 9: LoadArc(page.AddArc()); break;
                                case 10: LoadPie(page.AddPie()); break;
                                case 11: LoadPath(page.AddPath()); break;
                                case 12: LoadText(page.AddText()); break;
                                // The image source is resolved, and cached, before LoadImage reads
                                // the rest of the element's attributes. A missing Source passes
                                // null to GetImage.
                                case 13: LoadImage(page.AddImage(GetImage(GetAttribute("Source", (string)null)))); break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Page
                                read = false;
                            break;
                    }
                }
            }

            // With no size keys, pageSize is null and the page keeps whatever size AddPage gave
            // it.
            PageSize pageSize = GetPageSize("Size", pageProperties);
            if (pageSize != null)
                page.Size = pageSize;
        }
        
		/// <summary>
		/// One part is a named size looked up with PageSize.GetSize, and an unknown name sets
		/// nothing. Two parts are width and height via ToPoints. Any other count is ignored.
		/// </summary>
		private void LoadPageSize(string category, PropertyCollection properties, string[] values)
        {
        	if (values == null || values.Length == 0) return;
        	
        	category += '.';		
            switch (values.Length)
            {
                case 1:
                    PageSize size = PageSize.GetSize(values[0]);
                    if (size == null) return;
                    properties.SetValue (category + "Width", size.Width);
                    properties.SetValue (category + "Height", size.Height);
                    break;
                case 2:
        			properties.SetValue(category + "Width", Obmevel.Utils.Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Height", Obmevel.Utils.Converter.ToPoints(values[1]));
                    break;
        	}
        }
        
		/// <summary>
		/// Only attributes that are present are stored. The Letter defaults passed to GetAttribute
		/// are never reached, because each read is guarded by ContainsAttribute.
		/// </summary>
		private void LoadPageSize(string category, string path, PropertyCollection properties)
        {
            category += '.';
			if (path != string.Empty)
				path += '.';
			
			if (ContainsAttribute(path + "Width"))
				properties.SetValue(category + "Width", GetAttribute(path + "Width", PageSize.Letter.Width));

			if (ContainsAttribute(path + "Height"))
				properties.SetValue(category + "Height", GetAttribute(path + "Height", PageSize.Letter.Height));
        }
        
        /// <summary>
        /// Returns null when neither dimension was set. If only one was set, the other comes from
        /// Letter: for example, only a Height gives Letter's width with that height.
        /// </summary>
        private PageSize GetPageSize(string category, PropertyCollection properties)
        {
        	category += '.';
        	
        	if (properties.ContainsKey(category + "Width") || properties.ContainsKey(category + "Height"))
        	{
				float width = properties.GetValue(category + "Width", PageSize.Letter.Width);
				float height = properties.GetValue(category + "Height", PageSize.Letter.Height);
				return new PageSize(width, height);
			}

			return null;
        }

        /// <summary>
        /// Reads a text element with mixed content. The style comes from the Style attribute when
        /// it names a known style, and otherwise stays the text's existing style; it then becomes
        /// the base style for every nested run. Alignment must name a TextAlignment member and
        /// defaults to Left, while Indent and Interval keep their current values when absent.
        /// </summary>
        private void LoadText(IText text)
        {
            text.Id = GetAttribute("Id", (string)null);
            Style textStyle = LoadStyle(text.Style);
            text.Style = textStyle;

            text.Left = GetAttribute("Left", 0F);
            text.Top = GetAttribute("Top", 0F);
            text.Angle = GetAttribute("Angle", 0F);
            text.Width = GetAttribute("Width", 0F);
            text.Alignment = (TextAlignment) Enum.Parse(typeof(TextAlignment), GetAttribute("Alignment", "Left"));
            text.Indent = GetAttribute("Indent", text.Indent);
            text.Interval = GetAttribute("Interval", text.Interval);
            text.Leader = GetAttribute("Leader", (string)null);

            if (!_reader.IsEmptyElement)
            {
                // Switching whitespace handling to All lets spaces and line breaks between runs
                // reach AddContent as Whitespace nodes. It is set to None afterwards, not back to
                // whatever it was before.
                _reader.WhitespaceHandling = WhitespaceHandling.All;

                bool read = true;
                while (read)
                {
                    if (_reader.EOF)
                        break;

                    // _reader.Read visits every node, so each text and whitespace node is turned
                    // into content here, in order.
                    _reader.Read();
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Text:
                        case XmlNodeType.Whitespace:
                            // Top-level runs carry the text's style and no hyperlink.
                            text.AddContent(_reader.Value, textStyle, (Hyperlink)null);
                            break;
                        case XmlNodeType.Element:
                            if (_textSymbols.ContainsKey(_reader.Name))
                            {
                                short kind = _textSymbols[_reader.Name];
                                switch (kind)
                                {
                                    case 2: LoadTextLink(text, textStyle); break;
                                    case 3: LoadTextBlock(text, textStyle, null); break;
                                    case 4: LoadTextMergeCode(text, textStyle, null); break;
                                    case 5: LoadTextDateTime(text, textStyle, null); break;
                                    case 6: LoadTextInjector(text, textStyle, null); break;
                                }
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the Text end tag stops the loop. Nested loaders consume their
                            // own end tags, and an element not in the table is ignored while its
                            // inner text is still added with the current style.
                            if (_textSymbols.ContainsKey(_reader.Name) && _textSymbols[_reader.Name] == 1)
                                read = false;
                            break;
                    }
                }

                _reader.WhitespaceHandling = WhitespaceHandling.None;
            }
        }

        /// <summary>
        /// Adds the link's runs with one Hyperlink built from Reference, using the Style
        /// attribute's style if it names a known style and the caller's style otherwise. Nested
        /// Block, MergeCode, DateTime and Injector content carries the same hyperlink. An empty
        /// Link adds nothing.
        /// </summary>
        private void LoadTextLink(IText text, Style style)
        {
            Hyperlink hyperlink = new Hyperlink(GetAttribute("Reference", (string)null));
            style = LoadStyle(style);

            if (_reader.IsEmptyElement)
                return;

            while (true)
            {
                if (_reader.EOF)
                    return;

                _reader.Read();
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Text:
                    case XmlNodeType.Whitespace:
                        text.AddContent(_reader.Value, style, hyperlink);
                        break;
                    case XmlNodeType.Element:
                        if (_textLinkSymbols.ContainsKey(_reader.Name))
                        {
                            short kind = _textLinkSymbols[_reader.Name];
                            switch (kind)
                            {
                                case 2: LoadTextBlock(text, style, hyperlink); break;
                                case 3: LoadTextMergeCode(text, style, hyperlink); break;
                                case 4: LoadTextDateTime(text, style, hyperlink); break;
                                case 5: LoadTextInjector(text, style, hyperlink); break;
                            }
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (_textLinkSymbols.ContainsKey(_reader.Name) && _textLinkSymbols[_reader.Name] == 1)
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Applies a style to a run of content, inheriting the caller's style and hyperlink when no
        /// known Style is given. A Link nested inside a block starts its own hyperlink from the
        /// block's style, replacing the block's hyperlink.
        /// </summary>
        private void LoadTextBlock(IText text, Style style, Hyperlink hyperlink)
        {            
			style = LoadStyle(style);

			if (_reader.IsEmptyElement) 
				return;

			while(true)
			{
				if (_reader.EOF) 
					return;
				
				_reader.Read();
				switch(_reader.NodeType)
				{
					case XmlNodeType.Text:
					case XmlNodeType.Whitespace:
                        text.AddContent(_reader.Value, style, hyperlink);
						break;
                    case XmlNodeType.Element:
                        if (_textBlockSymbols.ContainsKey(_reader.Name))
                        {
                            short kind = _textBlockSymbols[_reader.Name];
                            switch (kind)
                            {
                                // LoadTextLink takes no hyperlink parameter, so the link builds
                                // its own from its Reference attribute.
                                case 2: LoadTextLink(text, style); break;
                                case 3: LoadTextMergeCode(text, style, hyperlink); break;
                                case 4: LoadTextDateTime(text, style, hyperlink); break;
                                case 5: LoadTextInjector(text, style, hyperlink); break;
                            }
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (_textBlockSymbols.ContainsKey(_reader.Name) && _textBlockSymbols[_reader.Name] == 1)
                            return;
                        break;
				}
			}
        }

        /// <summary>
        /// With a callback, the string returned by OnMergeCode for the Name attribute is added as a
        /// run. Without a callback, the element adds nothing.
        /// </summary>
        private void LoadTextMergeCode(IText text, Style style, Hyperlink hyperlink)
        {
        	if (_report.Callback != null)
				text.AddContent(_report.Callback.OnMergeCode(GetAttribute("Name", (string)null)), style, hyperlink);
        }

        /// <summary>
        /// Formats the current local time with the Format attribute, so the value reflects when the
        /// document is read. With no Format, the null format gives DateTime's general format.
        /// </summary>
        private void LoadTextDateTime(IText text, Style style, Hyperlink hyperlink)
        {
			text.AddContent(DateTime.Now.ToString(GetAttribute("Format", (string)null)), style, hyperlink);
        }

        /// <summary>
        /// Passes the callback the text, style and hyperlink so that it can add content itself.
        /// Without a callback, nothing happens.
        /// </summary>
        private void LoadTextInjector(IText text, Style style, Hyperlink hyperlink)
        {
        	if (_report.Callback != null)
				_report.Callback.OnInjector(GetAttribute("Name", (string)null), text, style, hyperlink);
        }

        /// <summary>
        /// Places an image that LoadPage has already resolved. Position and angle default to 0, and
        /// Width keeps the image's current width when the attribute is absent. Only attributes are
        /// read.
        /// </summary>
        private void LoadImage(IImage image)
        {
            image.Id = GetAttribute("Id", (string)null);
            image.Left = GetAttribute("Left", 0F);
            image.Top = GetAttribute("Top", 0F);
            image.Angle = GetAttribute("Angle", 0F);
            image.Width = GetAttribute("Width", image.Width);
        }

        /// <summary>
        /// Uses the same three-pass scheme as LoadStyle, but only for font and brush. Unlike a
        /// style there is no fallback: without a font source Font is set to null, and without brush
        /// keys Brush is set to null.
        /// </summary>
        private void LoadLabel(ILabel label)
        {
            label.X = GetAttribute("X", 0F);
            label.Y = GetAttribute("Y", 0F);
            label.Text = GetAttribute("Text", (string)null);
            label.Angle = GetAttribute("Angle", 0F);

            PropertyCollection style = new PropertyCollection();
			LoadFont("Font", style, Converter.Split(GetAttribute("Font", (string)null)));
			LoadFont("Font", "Font", style);
			LoadBrush("Brush", style, Converter.Split(GetAttribute("Brush", (string)null)));
			LoadBrush("Brush", "Brush", style);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_labelSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _labelSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadFont("Font", "", style); break;
                                case 3: LoadBrush("Brush", "", style); break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Label
                                read = false;
                            break;
                    }                    
                }
            }
            
			label.Font = GetFont("Font", style);
			label.Brush = GetBrush("Brush", style);
        }

        /// <summary>
        /// Both endpoints default to 0. The pen comes from the shorthand Pen attribute and any
        /// child Pen elements; dotted Pen attributes on the element itself are not read here. Pen
        /// is null when neither source set a key.
        /// </summary>
        private void LoadLine(ILine line)
        {
            line.X1 = GetAttribute("X1", 0F);
            line.Y1 = GetAttribute("Y1", 0F);
            line.X2 = GetAttribute("X2", 0F);
            line.Y2 = GetAttribute("Y2", 0F);

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_lineSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _lineSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (kind == 2) // Pen
                                LoadPen("Pen", "", properties);
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Line
                                read = false;
                            break;
                    }
                }
            }

            line.Pen = GetPen("Pen", properties);
        }

        private void LoadPolyline(IPolyline polyline)
        {
            // Points comes from PointCollection.Parse on the Points attribute, which passes null
            // when the attribute is absent.
            polyline.Points = PointCollection.Parse(GetAttribute("Points", (string)null));

            PropertyCollection properties = new PropertyCollection();
            // As in LoadLine, the pen comes from the shorthand attribute and Pen children only.
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_polylineSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _polylineSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (kind == 2) // Pen
                                LoadPen("Pen", "", properties);
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Polyline
                                read = false;
                            break;
                    }
                }
            }

            polyline.Pen = GetPen("Pen", properties);
        }

        /// <summary>
        /// Pen and brush each go through all three passes. Either may end up null, which leaves a
        /// fill without an outline or an outline without a fill.
        /// </summary>
        private void LoadPolygon(IPolygon polygon)
        {
            polygon.Points = PointCollection.Parse(GetAttribute("Points", (string)null));

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_polygonSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _polygonSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPen("Pen", "", properties); break; // Pen
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Polygon
                                read = false;
                            break;
                    }
                }
            }

            polygon.Pen = GetPen("Pen", properties);
            polygon.Brush = GetBrush("Brush", properties);
        }

        /// <summary>
        /// Position, size, corner radius and angle all default to 0. Pen and brush follow the same
        /// three passes as LoadPolygon.
        /// </summary>
        private void LoadRectangle(IRectangle rectangle)
        {
            rectangle.X = GetAttribute("X", 0F);
            rectangle.Y = GetAttribute("Y", 0F);
            rectangle.Width = GetAttribute("Width", 0F);
            rectangle.Height = GetAttribute("Height", 0F);
            rectangle.Radius = GetAttribute("Radius", 0F);
            rectangle.Angle = GetAttribute("Angle", 0F);
            
            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_rectangleSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _rectangleSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPen("Pen", "", properties); break; // Pen
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Rectangle
                                read = false;
                            break;
                    }
                }
            }

            rectangle.Pen = GetPen("Pen", properties);
            rectangle.Brush = GetBrush("Brush", properties);
        }

        /// <summary>
        /// Same pattern as LoadRectangle, without a corner radius.
        /// </summary>
        private void LoadEllipse(IEllipse ellipse)
        {
            ellipse.X = GetAttribute("X", 0F);
            ellipse.Y = GetAttribute("Y", 0F);
            ellipse.Width = GetAttribute("Width", 0F);
            ellipse.Height = GetAttribute("Height", 0F);
            ellipse.Angle = GetAttribute("Angle", 0F);

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_ellipseSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _ellipseSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPen("Pen", "", properties); break; // Pen
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Ellipse
                                read = false;
                            break;
                    }
                }
            }

            ellipse.Pen = GetPen("Pen", properties);
            ellipse.Brush = GetBrush("Brush", properties);
        }

        /// <summary>
        /// An arc takes only a pen, read from the shorthand, dotted and child forms. Both the start
        /// and end angles default to 0.
        /// </summary>
        private void LoadArc(IArc arc)
        {
            arc.X = GetAttribute("X", 0F);
            arc.Y = GetAttribute("Y", 0F);
            arc.Width = GetAttribute("Width", 0F);
            arc.Height = GetAttribute("Height", 0F);
            arc.StartAngle = GetAttribute("StartAngle", 0F);
            arc.EndAngle = GetAttribute("EndAngle", 0F);
            arc.Angle = GetAttribute("Angle", 0F);

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_arcSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _arcSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (kind == 2) // Pen
                                LoadPen("Pen", "", properties);
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Arc
                                read = false;
                            break;
                    }
                }
            }

            arc.Pen = GetPen("Pen", properties);
        }

        /// <summary>
        /// Same as LoadArc, with a brush added and read in the same three passes.
        /// </summary>
        private void LoadPie(IPie pie)
        {
            pie.X = GetAttribute("X", 0F);
            pie.Y = GetAttribute("Y", 0F);
            pie.Width = GetAttribute("Width", 0F);
            pie.Height = GetAttribute("Height", 0F);
            pie.StartAngle = GetAttribute("StartAngle", 0F);
            pie.EndAngle = GetAttribute("EndAngle", 0F);
            pie.Angle = GetAttribute("Angle", 0F);

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_pieSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _pieSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPen("Pen", "", properties); break; // Pen   
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Pie
                                read = false;
                            break;
                    }
                }
            }

            pie.Pen = GetPen("Pen", properties);
            pie.Brush = GetBrush("Brush", properties);
        }

        /// <summary>
        /// Path commands are child elements, applied to the path in document order and interleaved
        /// with any Pen and Brush children. The pen and brush are set after the end tag, and
        /// missing coordinates default to 0.
        /// </summary>
        private void LoadPath(IPath path)
        {
            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen", (string)null)));
            LoadPen("Pen", "Pen", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool read = true;
                while (read)
                {
                    if (!Next()) return;
                    if (!_pathSymbols.ContainsKey(_reader.Name))
                        continue;

                    short kind = _pathSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (kind)
                            {
                                case 2: LoadPen("Pen", "", properties); break; // Pen
                                case 3: LoadBrush("Brush", "", properties); break; // Brush
                                case 4: // MoveTo
                                    {
                                        float x4 = GetAttribute("X", 0F);
                                        float y4 = GetAttribute("Y", 0F);
                                        path.MoveTo(x4, y4);
                                    }
                                    break;
                                case 5: // LineTo
                                    {
                                        float x5 = GetAttribute("X", 0F);
                                        float y5 = GetAttribute("Y", 0F);
                                        path.LineTo(x5, y5);
                                    }
                                    break;
                                case 6: // CurveTo
                                    {
                                        // CurveTo takes two control points and an end point, each
                                        // coordinate defaulting to 0.
                                        float x61 = GetAttribute("X1", 0F);
                                        float y61 = GetAttribute("Y1", 0F);
                                        float x62 = GetAttribute("X2", 0F);
                                        float y62 = GetAttribute("Y2", 0F);
                                        float x63 = GetAttribute("X3", 0F);
                                        float y63 = GetAttribute("Y3", 0F);
                                        path.CurveTo(x61, y61, x62, y62, x63, y63);
                                    }
                                    break;
                                case 7: // ClosePath
                                    // ClosePath takes no attributes and is passed straight to the
                                    // path.
                                    path.ClosePath();
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (kind == 1) // Path
                                read = false;
                            break;
                    }
                }
            }

            path.Pen = GetPen("Pen", properties);
            path.Brush = GetBrush("Brush", properties);
        }

        /// <summary>
        /// Resolves the current element's Style attribute to a style read earlier. An absent
        /// attribute or an unknown Id returns defaultValue, so nested runs inherit their parent's
        /// style.
        /// </summary>
        private Style LoadStyle(Style defaultValue)
        {
            // XmlReader.GetAttribute returns null for a missing attribute, which falls through to
            // defaultValue.
            string id = _reader.GetAttribute("Style");
            if (id != null && _styles.ContainsKey(id))
                return _styles[id];
            return defaultValue;
        }

        /// <summary>
        /// Looks up a style by Id and falls back to Text.DefaultStyle for a null or unknown Id
        /// rather than to a caller-given default.
        /// </summary>
        private Style GetStyle(string id)
        {
            if (id != null && _styles.ContainsKey(id))
                return _styles[id];
            return Text.DefaultStyle;
        }
	}
}
