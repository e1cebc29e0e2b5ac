/*
 * Holds the state one reader keeps while turning an XML document into a report: the report and
 * container it works on, the XmlTextReader it pulls nodes from, and raw resource bytes. Named
 * colours, pens, brushes and fonts sit in string-keyed tables. Fonts, pens, images, brushes and
 * inline styles also sit in tables keyed by their own hash key or by colour, so each key maps to a
 * single shared instance. Instance tables start empty for every new reader, while the
 * string-to-short symbol tables are static and shared by all readers.
 */
using System.Collections.Generic;
using System.Xml;

using Obmevel.Graphics;
using Obmevel.Report.Text;

namespace Obmevel.Report.IO.XML
{
    /// <summary>Чтение отчётов из XML файлов</summary>
	internal partial class Reader
	{
		/// <summary>
		/// Report instance this reader works on.
		/// </summary>
		private Report _report;
		/// <summary>
		/// Single Container reference, distinct from the IContainer entries kept by name in
		/// _containers.
		/// </summary>
		private Container _container;
		/// <summary>
		/// XmlTextReader from System.Xml reads forward only, so each node is seen once and elements
		/// have to be handled in document order.
		/// </summary>
		private XmlTextReader _reader;
		/// <summary>
		/// Raw resource data as byte arrays keyed by string; it has no initialiser, so it is null
		/// until assigned.
		/// </summary>
		private Dictionary<string, byte[]> _resources;
        #region данные контейнера стилей
        /// <summary>
        /// String-keyed tables for colours, pens, brushes and fonts; the default string comparer is
        /// ordinal and case-sensitive, so the keys "Red" and "red" would be two separate entries.
        /// </summary>
        private Dictionary<string, Obmevel.Graphics.Color> _linkedColors = new Dictionary<string, Obmevel.Graphics.Color>();
        private Dictionary<string, Obmevel.Graphics.Pen> _linkedPens = new Dictionary<string, Obmevel.Graphics.Pen>();
        private Dictionary<string, Obmevel.Graphics.Brush> _linkedBrushes = new Dictionary<string, Obmevel.Graphics.Brush>();
        private Dictionary<string, Obmevel.Graphics.Font> _linkedFonts = new Dictionary<string, Obmevel.Graphics.Font>();
        /// <summary>
        /// Inline text styles keyed by Style.ShortHashKey; a dictionary holds one value per key, so
        /// styles with an equal key share one Style object.
        /// </summary>
        private Dictionary<Obmevel.Report.Text.Style.ShortHashKey, Obmevel.Report.Text.Style> _inlineStyles = new Dictionary<Obmevel.Report.Text.Style.ShortHashKey, Obmevel.Report.Text.Style>();
        /// <summary>
        /// Fonts keyed by Font.HashKey; pens and images below use their own HashKey types the same
        /// way, so one key yields one cached object.
        /// </summary>
        private Dictionary<Obmevel.Graphics.Font.HashKey, Obmevel.Graphics.Font> _fonts = new Dictionary<Obmevel.Graphics.Font.HashKey, Obmevel.Graphics.Font>();
        /// <summary>
        /// The colour value itself is the key, so at most one Brush is kept per colour and two
        /// lookups with the same colour find the same Brush.
        /// </summary>
        private Dictionary<Obmevel.Graphics.Color, Obmevel.Graphics.Brush> _brushes = new Dictionary<Obmevel.Graphics.Color, Obmevel.Graphics.Brush>();
        private Dictionary<Obmevel.Graphics.Pen.HashKey, Obmevel.Graphics.Pen> _pens = new Dictionary<Obmevel.Graphics.Pen.HashKey, Obmevel.Graphics.Pen>();
        private Dictionary<Obmevel.Graphics.Image.HashKey, Obmevel.Graphics.Image> _images = new Dictionary<Obmevel.Graphics.Image.HashKey, Obmevel.Graphics.Image>();
        /// <summary>
        /// Metafiles and containers are keyed by plain strings rather than by a hash key.
        /// </summary>
        private Dictionary<string, Obmevel.Graphics.Metafile> _metafiles = new Dictionary<string, Obmevel.Graphics.Metafile>();
        private Dictionary<string, IContainer> _containers = new Dictionary<string, IContainer>();
        /// <summary>
        /// Named text styles and the text, table, grid, flow, list and tree patterns each have
        /// their own string-keyed table, so one name can appear in two kinds without clashing.
        /// </summary>
        private Dictionary<string, Obmevel.Report.Text.Style> _styles = new Dictionary<string, Obmevel.Report.Text.Style>();
        private Dictionary<string, Obmevel.Report.Text.Pattern> _textPatterns = new Dictionary<string, Obmevel.Report.Text.Pattern>();
        private Dictionary<string, Obmevel.Report.Table.Pattern> _tablePatterns = new Dictionary<string, Obmevel.Report.Table.Pattern>();
        private Dictionary<string, Obmevel.Report.Grid.Pattern> _gridPatterns = new Dictionary<string, Obmevel.Report.Grid.Pattern>();
        private Dictionary<string, Obmevel.Report.Flow.Pattern> _flowPatterns = new Dictionary<string, Obmevel.Report.Flow.Pattern>();
        private Dictionary<string, Obmevel.Report.List.Pattern> _listPatterns = new Dictionary<string, Obmevel.Report.List.Pattern>();
        private Dictionary<string, Obmevel.Report.Tree.Pattern> _treePatterns = new Dictionary<string, Obmevel.Report.Tree.Pattern>();
        #endregion

		/// <summary>
		/// Static string-to-short tables, one per element kind; being static, they are shared by
		/// every Reader instance, and with no initialiser each is null until assigned.
		/// </summary>
		private static Dictionary<string, short>
			_reportSymbols,
			_fragmentSymbols, _infoSymbols, _preferencesSymbols, _attachmentsSymbols, _pdfSymbols, _encryptorSymbols, _xpsSymbols, _resourcesSymbols,
			_colorsSymbols, _pensSymbols, _brushesSymbols, _fontsSymbols, _stylesSymbols, _styleSymbols, _brushSymbols, _blendSymbols,
			_patternsSymbols,
			_textPatternSymbols, _tablePatternSymbols, _tableHeaderPatternSymbols, _tableFooterPatternSymbols, _tableDividerPatternSymbols,
			_tableRowPatternSymbols, _tableCellPatternSymbols,
			_gridPatternSymbols, _gridHeaderPatternSymbols, _gridFooterPatternSymbols, _gridDividerPatternSymbols, _gridColumnPatternSymbols,
			_gridRowPatternSymbols, _gridCellPatternSymbols,
			_flowPatternSymbols, _flowColumnPatternSymbols,
			_listPatternSymbols,
			_treePatternSymbols, _treeNodePatternSymbols, _treeCaptionPatternSymbols,
			_bookmarksSymbols,
			_bodySymbols, _sectionsSymbols, _sectionSymbols, _pageNumberingSymbols,
			_headerSymbols, _footerSymbols, _stationerySymbols, _decorationSymbols, _pageSymbols,
			_segmentSymbols, _segmentHeaderSymbols, _segmentFooterSymbols,
			_quickTextSymbols, _quickImageSymbols, _quickListSymbols,
			_quickTableSymbols, _quickTableHeaderSymbols, _quickTableFooterSymbols, _quickTableDividerSymbols, _quickTableRowSymbols, _quickTableTextCellSymbols, _quickTableImageCellSymbols, _quickTableContainerCellSymbols,
			_textSymbols, _textTabsSymbols, _textBodySymbols, _textLinkSymbols, _textBlockSymbols, _textFirstLetterSymbols, _boldTextSymbols, _italicTextSymbols, _underlinedTextSymbols,
			_imageSymbols,
			_metafileSymbols,
			_ruleSymbols,
			_groupSymbols,
			_chainSymbols,
			_bandSymbols,
			_bandHeaderSymbols, _bandFooterSymbols, _bandDividerSymbols,
			_tableSymbols, _tableHeaderSymbols, _tableFooterSymbols, _tableDividerSymbols, _tableRowSymbols, _tableCellSymbols,
			_gridSymbols, _gridHeaderSymbols, _gridFooterSymbols, _gridDividerSymbols, _gridColumnSymbols, _gridRowSymbols, _gridCellSymbols,
			_flowSymbols, _flowColumnSymbols,
			_listSymbols, _listItemSymbols,
			_treeSymbols, _treeNodeSymbols, _treeCaptionSymbols,
			_siteSymbols,
			_labelSymbols,
			_lineSymbols, _polylineSymbols, _polygonSymbols, _rectangleSymbols, _ellipseSymbols, _arcSymbols, _pieSymbols, _pathSymbols, _canvasSymbols, _rotatorSymbols,
			_containerSymbols, _conditionSymbols,
			_tocSymbols, _tocLevelSymbols, _indexSymbols, _indexAlphabetSymbols, _indexLevelSymbols;
		/// <summary>
		/// Borders table has the same string-to-short type as the tables above but is declared on
		/// its own.
		/// </summary>
		private static Dictionary<string, short>
			_bordersSymbols;
		/// <summary>
		/// Corners table, also string-to-short and declared separately.
		/// </summary>
		private static Dictionary<string, short>
			_cornersSymbols;
		/// <summary>
		/// Inflater engine from Obmevel.Compression.Flate, held per reader instance.
		/// </summary>
		private Obmevel.Compression.Flate.Inflater.Engine _flateCompressor;
	}
}
