/*
 * Holds sixteen auto-properties, each typed by its own delegate; nothing here calls them, checks
 * them or supplies a default, so each stays null until assigned.
 */
namespace Obmevel.Report
{
	/// <summary>
	/// Report's set of callbacks, each one resolving an id or path while the report is loaded,
	/// laid out or drawn.
	/// </summary>
	internal class Delegates : IDelegates
	{
		/// <summary>
		/// Every slot has a public setter, so any callback can be replaced at any time, and a null
		/// assignment is stored as given rather than rejected.
		/// </summary>
		public ResolvePathDelegate ResolvePathDelegate { get; set; }
		public GetStyleDelegate GetStyleDelegate { get; set; }
		public LoadFontDelegate LoadFontDelegate { get; set; }
		public LoadImageDelegate LoadImageDelegate { get; set; }
		public LoadMetafileDelegate LoadMetafileDelegate { get; set; }
		public OnDrawingDelegate OnDrawingDelegate { get; set; }
		public OnMergeCodeDelegate OnMergeCodeDelegate { get; set; }
		public OnTextInjectorDelegate OnTextInjectorDelegate { get; set; }
		public OnInjectorDelegate OnInjectorDelegate { get; set; }
		public OnLoadStartDelegate OnLoadStartDelegate { get; set; }
		public OnLoadEndDelegate OnLoadEndDelegate { get; set; }
		public GetDataContextDelegate GetDataContextDelegate { get; set; }
		public GetValueFormatterDelegate GetValueFormatterDelegate { get; set; }
		public GetTemplateSelectorDelegate GetTemplateSelectorDelegate { get; set; }
		public OnMetadataDelegate OnMetadataDelegate { get; set; }
		public OnHyperlinkDelegate OnHyperlinkDelegate { get; set; }
	}
}
