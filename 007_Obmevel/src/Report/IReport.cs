/*
 * Top-level report contract. It exposes the managers for resources, styles, patterns, figures,
 * bookmarks, headings and targets, along with the sections, the table of contents and the index.
 * It also has members to measure, load, save, publish, rasterize and print the report.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Collections;

using Obmevel.Drawing;
using Obmevel.Report.Style;
using Obmevel.Report.Text;
using Obmevel.Report.Shape;
using Obmevel.Report.Bookmark;
using Obmevel.Report.Target;

using Obmevel.Report.Projection;

namespace Obmevel.Report
{
	// public
	public interface IReport
	{
		/// <summary>
		/// Each Process method matches one event below in arguments and return type; for example,
		/// ProcessThumbnailEvent and OnThumbnail both take a bitmap, a page number and a total page
		/// count and return bool.
		/// </summary>
		string ProcessMergeCodeEvent(string name);
		IBlock ProcessContainerEvent(string name);
		void ProcessAdvancedDrawEvent(IArea area, IGraphics graphics);
		IMetadata ProcessMetadataEvent(string type, string name);
		void ProcessProjectionEvent(Projection.IProjection projection);
		bool ProcessThumbnailEvent(Bitmap bitmap, int pageNumber, int totalPages);

		event MergeCodeEventHandler OnMergeCode;
		event ContainerEventHandler OnContainer;
		event AdvancedDrawEventHandler OnAdvancedDraw;
		event MetadataEventHandler OnMetadata;
		event ProjectionEventHandler OnProjection;
		event ThumbnailEventHandler OnThumbnail;
		
		IInfo Info { get; }
		IMetadata Metadata { set; get; }
		
		/// <summary>
		/// ImageBackground.UpdateResources resolves an image Source through this when it is set,
		/// and uses Source as a plain file path when it is null.
		/// </summary>
		IPathResolver PathResolver { set; get; }

		Preferences.IPreferences Preferences { get; }
		Resources.IResourceManager ResourceManager { get; }
		Patterns.IPatternManager PatternManager { get; }
		Style.IStyleManager StyleManager { get; }
		Figure.IFigureManager FigureManager { get; }
		Bookmark.IBookmarkManager BookmarkManager { get; }
		Heading.IHeadingManager HeadingManager { get; }
		Target.ITargetManager TargetManager { get; }

		TOC.ITOC TOC { set; get; }
		Index.IIndex Index { set; get; }

		Section.ISectionCollection Sections { get; }
		Section.ISection AddSection();

		IDestination Destination(string targetName);
		IDestination Destination(ITarget target);
		IDestination Destination(IText text, int position);

		/// <summary>
		/// Takes the graphics to measure with and returns the resulting projection.
		/// </summary>
		IProjection Measure(IGraphics graphics);
		void BuildTOC();
		void BuildIndex();

		/// <summary>
		/// The XmlTextReader and XmlTextWriter overloads take no format, while the others pick one
		/// from InputFormat or OutputFormat.
		/// </summary>
		void Load(XmlTextReader reader);
		void Load(string fileName, InputFormat format);
		void Load(Stream stream, InputFormat format);
		void Load(TextReader reader, InputFormat format);

		void Save(XmlTextWriter writer);
		void Save(string fileName, OutputFormat format);
		void Save(Stream stream, OutputFormat format);
		void Save(TextWriter writer, OutputFormat format);

		void Publish(string fileName);
		void Publish(Stream stream);

		void Rasterize();
		void Print();
		void Print(string printerName);

		void Reset();

		Obmevel.Drawing.IFontProvider GetFontProvider();
		void ScanStyles(Hashtable hash);
	}
}
