using System.Collections.Generic;
using System.IO;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Text;

namespace Obmevel.Report.IO
{
    internal partial class Reader : ReaderBase
    {

        /// <summary>
        /// Static, so one table serves every Reader instance rather than being rebuilt per load.
        /// </summary>
        private static Dictionary<string, short> _resourceFonts;

        /// <summary>
        /// Each table maps the names valid inside one kind of element to short codes. The tables
        /// are static, so changing one changes lookups for every reader.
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
        /// Per-load state starts here. These fields belong to one reader instance, unlike the
        /// static tables above.
        /// </summary>
        private Report _report;
        private Group _group;
        /// <summary>
        /// Resource streams are kept by name so later references within the same load can reach
        /// them.
        /// </summary>
        private Dictionary<string, MemoryStream> _resources;
        /// <summary>
        /// Styles, fonts, images and metafiles are cached by name so a repeated reference resolves
        /// to the same object within one load.
        /// </summary>
        private Dictionary<string, Style> _styles;
        private Dictionary<string, Font> _fonts;
        private Dictionary<string, Image> _images;
        private Dictionary<string, Metafile> _metafiles;
        /// <summary>
        /// Keyed by the brush itself, so a brush that compares equal to one already read can be
        /// replaced by the stored instance; Brush equality and hashing decide what gets shared.
        /// </summary>
        private Dictionary<Brush, Brush> _brushes;
        /// <summary>
        /// Pens are shared the same way as brushes, so Pen equality and hashing decide which pens
        /// collapse to one instance.
        /// </summary>
        private Dictionary<Pen, Pen> _pens;
        /// <summary>
        /// One compressor instance is held per reader rather than created for each use.
        /// </summary>
        private Obmevel.Utils.Inflater.Engine _compressor;
    }
}
