/*
 * Gives the partial Reader class its static name tables and its per-object fields. The static
 * constructor runs once, before Reader is first used, and fills one Dictionary per element kind by
 * passing names to Symbols, which numbers them from 1 in the order given. Each table thus turns a
 * tag name into a short code. The same name can carry different codes in different tables, so a
 * code means something only together with the table it came from. The instance fields hold a
 * report, a group, name-keyed stores for resources, styles, fonts, images and metafiles, brush and
 * pen dictionaries, and an engine of the Inflater type.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Text;

namespace Obmevel.Report.IO
{
    using Image = Obmevel.Graphics.Image;
    using Metafile = Obmevel.Graphics.Metafile;

    internal partial class Reader : ReaderBase
    {

        /// <summary>
        /// Built with Symbols like the element tables, but here the first name is an ordinary entry
        /// rather than an enclosing element, so it also gets code 1.
        /// </summary>
        private static Dictionary<string, short> _resourceFonts;

        /// <summary>
        /// Each table is keyed with the default string comparer, which is case-sensitive, so a name
        /// spelled with different case finds no entry.
        /// </summary>
        private static Dictionary<string, short> _reportSymbols;
        private static Dictionary<string, short> _fragmentSymbols;
        private static Dictionary<string, short> _infoSymbols;
        private static Dictionary<string, short> _preferencesSymbols;
        private static Dictionary<string, short> _pdfSymbols;
        private static Dictionary<string, short> _encryptorSymbols;
        private static Dictionary<string, short> _xpsSymbols;
        private static Dictionary<string, short> _resourcesSymbols;
        private static Dictionary<string, short> _stylesSymbols;
        private static Dictionary<string, short> _styleSymbols;
        private static Dictionary<string, short> _brushSymbols;
        private static Dictionary<string, short> _blendSymbols;
        private static Dictionary<string, short> _bookmarksSymbols;
        private static Dictionary<string, short> _bodySymbols;
        private static Dictionary<string, short> _metadataSymbols;
        private static Dictionary<string, short> _sectionsSymbols;
        private static Dictionary<string, short> _sectionSymbols;
        private static Dictionary<string, short> _headerSymbols;
        private static Dictionary<string, short> _footerSymbols;
        private static Dictionary<string, short> _watermarkSymbols;
        private static Dictionary<string, short> _decorationSymbols;
        private static Dictionary<string, short> _textSymbols;
        private static Dictionary<string, short> _textBlockSymbols;
        private static Dictionary<string, short> _textDropCapSymbols;
        private static Dictionary<string, short> _textBinderSymbols;
        private static Dictionary<string, short> _textImageSymbols;
        private static Dictionary<string, short> _textMetafileSymbols;
        private static Dictionary<string, short> _textPlotSymbols;
        private static Dictionary<string, short> _imageSymbols;
        private static Dictionary<string, short> _metafileSymbols;
        private static Dictionary<string, short> _frameSymbols;
        private static Dictionary<string, short> _groupSymbols;
        private static Dictionary<string, short> _gridSymbols;
        private static Dictionary<string, short> _gridColumnSymbols;
        private static Dictionary<string, short> _gridHeaderSymbols;
        private static Dictionary<string, short> _gridFooterSymbols;
        private static Dictionary<string, short> _gridRowTemplateSymbols;
        private static Dictionary<string, short> _gridRowSymbols;
        private static Dictionary<string, short> _gridCellSymbols;
        private static Dictionary<string, short> _slotSymbols;
        private static Dictionary<string, short> _slotCellSymbols;
        private static Dictionary<string, short> _listSymbols;
        private static Dictionary<string, short> _listItemTemplateSymbols;
        private static Dictionary<string, short> _listItemSymbols;
        private static Dictionary<string, short> _treeSymbols;
        private static Dictionary<string, short> _treeNodeSymbols;
        private static Dictionary<string, short> _flowSymbols;
        private static Dictionary<string, short> _flowColumnSymbols;
        private static Dictionary<string, short> _siteSymbols;
        private static Dictionary<string, short> _canvasSymbols;
        private static Dictionary<string, short> _repeaterSymbols;
        private static Dictionary<string, short> _repeaterItemTemplateSymbols;
        private static Dictionary<string, short> _pageNumberSymbols;
        private static Dictionary<string, short> _pageReferenceSymbols;
        private static Dictionary<string, short> _labelSymbols;
        private static Dictionary<string, short> _lineSymbols;
        private static Dictionary<string, short> _polylineSymbols;
        private static Dictionary<string, short> _polygonSymbols;
        private static Dictionary<string, short> _rectangleSymbols;
        private static Dictionary<string, short> _ellipseSymbols;
        private static Dictionary<string, short> _arcSymbols;
        private static Dictionary<string, short> _pieSymbols;
        private static Dictionary<string, short> _pathSymbols;
        private static Dictionary<string, short> _bordersSymbols;
        private static Dictionary<string, short> _cornersSymbols;

        /// <summary>
        /// The numbers are the ones the loaders switch on: 1 is the element itself, and its
        /// children follow in the order each loader's cases list them.
        /// </summary>
        static Reader()
        {
            // There are 27 names, coded 1 to 27 in listed order: the fourth name gets 4 and the
            // last gets 27.
            _resourceFonts = Symbols("Arial", "ArialBold", "ArialBoldItalic", "ArialItalic", "CourierNew",
                "CourierNewBold", "CourierNewBoldItalic", "CourierNewItalic", "Garamond", "GaramondBold",
                "GaramondItalic", "Impact", "MonotypeCorsiva", "SansSerif", "Symbol", "Tahoma", "TahomaBold",
                "TimesNewRoman", "TimesNewRomanBold", "TimesNewRomanBoldItalic", "TimesNewRomanItalic", "Verdana",
                "VerdanaBold", "VerdanaBoldItalic", "VerdanaItalic", "Webdings", "Wingding");

            // Traced through Symbols: Report=1, Info=2, Preferences=3, Resources=4, Styles=5,
            // Bookmarks=6, Sections=7.
            _reportSymbols = Symbols("Report", "Info", "Preferences", "Resources", "Styles", "Bookmarks", "Sections");
            // Unlike the report table it has Body but no Info, Preferences, Bookmarks or Sections,
            // and Resources is 2 here against 4 there.
            _fragmentSymbols = Symbols("Fragment", "Resources", "Styles", "Body");
            _infoSymbols = Symbols("Info", "Property");
            // The two export entries get PDF=2 and XPS=3.
            _preferencesSymbols = Symbols("Preferences", "PDF", "XPS");
            // Info is 2 here and also 2 in the report table, but only because both lists put it
            // second.
            _pdfSymbols = Symbols("PDF", "Info", "Viewer", "Encryptor");
            _encryptorSymbols = Symbols("Encryptor", "Password", "Permissions");
            _xpsSymbols = Symbols("XPS", "Info");
            _resourcesSymbols = Symbols("Resources", "Font", "Image", "Metafile");
            _stylesSymbols = Symbols("Styles", "Style");
            _styleSymbols = Symbols("Style", "Font", "Brush", "Highlight", "Strikeout", "Underline");
            // Every element read as a brush ends on its own tag.
            _brushSymbols = Symbols("Brush", "Blend", "Center", "Radius", "Focus", "Rectangle", "Transform");
            // Dictionary.Add throws on a name already present, so these two extra keys work only
            // because the list above has no Highlight or Background. Both get code 1, the same as
            // Brush, so they resolve like the brush element itself.
            _brushSymbols.Add("Highlight", 1);
            _brushSymbols.Add("Background", 1);
            // Entry=2.
            _blendSymbols = Symbols("Blend", "Entry");
            _bookmarksSymbols = Symbols("Bookmarks", "Bookmark");
            _metadataSymbols = Symbols("Metadata", "Property");
            // Children start at Text=2, Image=3 and Group=4, and Metadata is last at 20.
            _bodySymbols = Symbols("Body", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Metadata");
            _sectionsSymbols = Symbols("Sections", "Section");
            // Here Header=8, Footer=9, Watermark=10, Decoration=11, and Image=13, whereas Image is
            // 3 in the resources table.
            _sectionSymbols = Symbols("Section", "Size", "Alignment", "Borders", "Spacings", "Paddings", "Background",
                "Header", "Footer", "Watermark", "Decoration", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree",
                "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame",
                "Gap", "Injector", "Foreground", "Metadata");
            // The header, footer, watermark and decoration tables list the same children in the
            // same order, so each child has one code across all four, for example Label=15. Unlike
            // body, they include shapes such as Line and Path and have no PageBreak or Gap.
            _headerSymbols = Symbols("Header", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "Label", "Line", "Polyline", "Polygon", "Rectangle", "Ellipse", "Arc", "Pie", "Path", "Metafile", "Frame", "Injector", "Metadata");
            _footerSymbols = Symbols("Footer", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "Label", "Line", "Polyline", "Polygon", "Rectangle", "Ellipse", "Arc", "Pie", "Path", "Metafile", "Frame", "Injector", "Metadata");
            _watermarkSymbols = Symbols("Watermark", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "Label", "Line", "Polyline", "Polygon", "Rectangle", "Ellipse", "Arc", "Pie", "Path", "Metafile", "Frame", "Injector", "Metadata");
            _decorationSymbols = Symbols("Decoration", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "Label", "Line", "Polyline", "Polygon", "Rectangle", "Ellipse", "Arc", "Pie", "Path", "Metafile", "Frame", "Injector", "Metadata");
            // PDF is 16 here, counted as Text=1, Binding=2, Spacings=3, DropCap=4, Leader=5,
            // Block=6, Binder=7 and so on. In the preferences table PDF is 2.
            _textSymbols = Symbols("Text", "Binding", "Spacings", "DropCap", "Leader", "Block", "Binder", "Spacer",
                "Image", "Metafile", "Plot", "LRM", "RLM", "LRE", "RLE", "PDF", "LRO", "RLO", "MergeCode", "DateTime",
                "Injector", "Metadata");
            _textDropCapSymbols = Symbols("DropCap", "Spacings");
            // Shares most names with the text table but starts with Block, so codes shift: Binder
            // is 2 here and 7 in the text table.
            _textBlockSymbols = Symbols("Block", "Binder", "Spacer", "Image", "Metafile", "Plot", "LRM", "RLM", "LRE",
                "RLE", "PDF", "LRO", "RLO", "MergeCode", "DateTime", "Injector");
            // Binding=2, the same as in the image and metafile tables of text runs.
            _textBinderSymbols = Symbols("Binder", "Binding");
            _textImageSymbols = Symbols("Image", "Binding", "Spacings");
            _textMetafileSymbols = Symbols("Metafile", "Binding", "Spacings");
            _textPlotSymbols = Symbols("Plot", "Spacings");
            _imageSymbols = Symbols("Image", "Binding", "Spacings", "Metadata");
            _metafileSymbols = Symbols("Metafile", "Binding", "Spacings", "Metadata");
            // Data=3.
            _frameSymbols = Symbols("Frame", "Spacings", "Data", "Metadata");
            _groupSymbols = Symbols("Group", "Alignment", "Borders", "Spacings", "Paddings", "Background", "Text",
                "Image", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber",
                "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Foreground", "Metadata");
            // Column=7, Header=8, Footer=9, RowTemplate=10, Row=11.
            _gridSymbols = Symbols("Grid", "Binding", "Borders", "Spacings", "Paddings", "Background", "Column", "Header",
                "Footer", "RowTemplate", "Row", "Injector", "Foreground", "Metadata");
            _gridColumnSymbols = Symbols("Column", "Spacings", "Metadata");
            // Its first name matches the first name of the page header table, so the name alone
            // does not tell which of the two tables applies.
            _gridHeaderSymbols = Symbols("Header", "Row", "Metadata");
            _gridFooterSymbols = Symbols("Footer", "Row", "Metadata");
            _gridRowTemplateSymbols = Symbols("RowTemplate", "Spacings", "Cell", "Metadata");
            _gridRowSymbols = Symbols("Row", "Spacings", "Cell", "Metadata");
            // Has no Spacings, so after Borders=3 it runs Paddings=4, Background=5, Text=6. The
            // slot cell table below inserts Spacings=4 and shifts the rest by one.
            _gridCellSymbols = Symbols("Cell", "Alignment", "Borders", "Paddings", "Background", "Text", "Image", "Group",
                "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference",
                "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Foreground", "Metadata");
            _slotSymbols = Symbols("Slot", "Borders", "Spacings", "Paddings", "Background", "Cell", "Injector",
                "Foreground", "Metadata");
            // Same names as the grid cell table plus Spacings, so Text is 7 here against 6 there.
            _slotCellSymbols = Symbols("Cell", "Alignment", "Borders", "Spacings", "Paddings", "Background", "Text",
                "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber",
                "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Foreground", "Metadata");
            // ItemTemplate=5, Item=6.
            _listSymbols = Symbols("List", "Binding", "Spacings", "Bullets", "ItemTemplate", "Item", "Injector", "Metadata");
            _listItemTemplateSymbols = Symbols("ItemTemplate", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Metadata");
            _listItemSymbols = Symbols("Item", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Metadata");
            // Lines=3 comes before the content entries, and Node sits at 17, among them.
            _treeSymbols = Symbols("Tree", "Spacings", "Lines", "Text", "Image", "Group", "Grid", "Slot", "List", "Flow",
                "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Node", "Metafile", "Frame",
                "Gap", "Injector", "Metadata");
            _treeNodeSymbols = Symbols("Node", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site",
                "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector",
                "Metadata");
            // Column=3, and ColumnBreak=17 follows PageBreak=16.
            _flowSymbols = Symbols("Flow", "Spacings", "Column", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree",
                "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "ColumnBreak", "Metafile",
                "Frame", "Gap", "Injector", "Metadata");
            _flowColumnSymbols = Symbols("Column", "Alignment", "Borders", "Spacings", "Paddings", "Background",
                "Foreground", "Metadata");
            _siteSymbols = Symbols("Site", "Borders", "Spacings", "Paddings", "Background", "Text", "Image", "Group",
                "Grid", "Slot", "List", "Tree", "Flow", "Canvas", "Repeater", "PageNumber", "PageReference", "Label",
                "Line", "Polyline", "Polygon", "Rectangle", "Ellipse", "Arc", "Pie", "Path", "Metafile", "Frame",
                "Injector", "Foreground", "Metadata");
            // With 41 names, codes run from Canvas=1 to Metadata=41. The drawing verbs sit in the
            // middle, for example StartShape=33, MoveTo=34 and EndShape=38.
            _canvasSymbols = Symbols("Canvas", "Spacings", "Font", "ResetFont", "Brush", "ResetBrush", "Pen", "ResetPen",
                "CharSpacing", "AlternateFill", "SaveClip", "RestoreClip", "SaveState", "RestoreState", "Transform",
                "StartHyperlink", "EndHyperlink", "HyperlinkArea", "String", "Rectangle", "RoundRect", "Line", "Lines",
                "Polygon", "Ellipse", "Arc", "Pie", "Chord", "Curve", "ClosedCurve", "Bezier", "Beziers", "StartShape",
                "MoveTo", "LineTo", "CurveTo", "ClosePath", "EndShape", "Image", "Injector", "Metadata");
            // ItemTemplate=4.
            _repeaterSymbols = Symbols("Repeater", "Binding", "Spacings", "ItemTemplate", "Injector", "Metadata");
            _repeaterItemTemplateSymbols = Symbols("ItemTemplate", "Text", "Image", "Group", "Grid", "Slot", "List", "Tree", "Flow", "Site", "Canvas", "Repeater", "PageNumber", "PageReference", "PageBreak", "Metafile", "Frame", "Gap", "Injector", "Metadata");
            _pageNumberSymbols = Symbols("PageNumber", "Spacings", "Metadata");
            _pageReferenceSymbols = Symbols("PageReference", "Spacings", "Metadata");
            _labelSymbols = Symbols("Label", "Font", "Brush", "Metadata");
            _lineSymbols = Symbols("Line", "Pen", "Metadata");
            _polylineSymbols = Symbols("Polyline", "Pen", "Metadata");
            _polygonSymbols = Symbols("Polygon", "Pen", "Brush", "Metadata");
            _rectangleSymbols = Symbols("Rectangle", "Pen", "Brush");
            _ellipseSymbols = Symbols("Ellipse", "Pen", "Brush");
            _arcSymbols = Symbols("Arc", "Pen");
            _pieSymbols = Symbols("Pie", "Pen", "Brush");
            // MoveTo is 4 here but 34 in the canvas table, so codes from the two tables cannot be
            // compared.
            _pathSymbols = Symbols("Path", "Pen", "Brush", "MoveTo", "LineTo", "CurveTo", "ClosePath");
            // Left=2, Right=3, Top=4, Bottom=5, Corners=6.
            _bordersSymbols = Symbols("Borders", "Left", "Right", "Top", "Bottom", "Corners");
            // TopLeft=2, TopRight=3, BottomLeft=4, BottomRight=5.
            _cornersSymbols = Symbols("Corners", "TopLeft", "TopRight", "BottomLeft", "BottomRight");
        }

        /// <summary>
        /// Gives each name its 1-based position, so Symbols("A", "B") yields A=1 and B=2. An empty
        /// argument list returns an empty table. A repeated name makes Dictionary.Add throw, and
        /// inside the static constructor that surfaces as a TypeInitializationException.
        /// </summary>
        private static Dictionary<string, short> Symbols(params string[] names)
        {
            // Sizing by the name count means the table does not have to grow while it is being
            // filled.
            var symbols = new Dictionary<string, short>(names.Length);
            // The index is a short so that i + 1 fits the short value type with only a cast.
            for (short i = 0; i < names.Length; i++)
                symbols.Add(names[i], (short)(i + 1));
            return symbols;
        }

        /// <summary>
        /// Instance fields, unlike the tables above, so each Reader object keeps its own copies.
        /// </summary>
        private Report _report;
        private Group _group;
        /// <summary>
        /// Keyed by string and holding in-memory streams.
        /// </summary>
        private Dictionary<string, MemoryStream> _resources;
        /// <summary>
        /// Styles, fonts, images and metafiles are each kept in a separate table keyed by string,
        /// so the same key can appear in several of them without clashing.
        /// </summary>
        private Dictionary<string, Style> _styles;
        private Dictionary<string, Font> _fonts;
        private Dictionary<string, Image> _images;
        private Dictionary<string, Metafile> _metafiles;
        /// <summary>
        /// Keys and values share a type, so a lookup by one brush returns a stored brush. Which
        /// brushes count as the same key depends on Brush's own Equals and GetHashCode, which is
        /// reference identity unless Brush overrides them.
        /// </summary>
        private Dictionary<Brush, Brush> _brushes;
        /// <summary>
        /// Same pattern as the brush dictionary, with key matching left to Pen's equality.
        /// </summary>
        private Dictionary<Pen, Pen> _pens;
        private Obmevel.Utils.Inflater.Engine _compressor;
    }
}
