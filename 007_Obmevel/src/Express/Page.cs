/*
 * A single report page that owns an ordered list of drawable elements and can render itself to PDF
 * or XPS on its own. The Add methods create an element bound to this page, append it and return it
 * through its interface, so callers configure it after adding. Publish builds a one-page document
 * and copies the owning report's metadata and format preferences into it. It then sizes the page
 * by size and orientation and calls Draw to paint every element onto that page's graphics before
 * generating output. Process walks the same elements for a visitor, bracketed by entry to and exit
 * from the page.
 */
using System;
using System.IO;

namespace Obmevel.Express
{
    using PDF = Obmevel.Report.Preferences.PDF;
    using XPS = Obmevel.Report.Preferences.XPS;
    using FileFormat = Obmevel.Report.FileFormat;
    using Orientation = Obmevel.Report.Orientation;

	internal class Page : IPage
	{
		/// <summary>
		/// Publish reads fonts, info and preferences from the owning report, so it must be set
		/// before publishing.
		/// </summary>
		private Report _report;

		private int _index;

		private PageSize _size;
		private Orientation _orientation;

		private ElementCollection _content;

		//-------------------------------------------------

		public Page(Report report, int index)
		{
			_report = report;

			_index = index;

			// New pages default to Letter in portrait, 612 by 792 points per the PageSize table.
			_size = PageSize.Letter;
			_orientation = Orientation.Portrait;

			_content = new ElementCollection();
		}

		//-------------------------------------------------

		public Report Report
		{
			get { return _report; }
		}

		//-------------------------------------------------

		public int Index
		{
			get { return _index; }
		}

		//-------------------------------------------------

		public PageSize Size
		{
			get { return _size; }

			set {
				// Null is rejected so that Publish can always read Width and Height.
				if (value == null) {
					throw new ArgumentNullException();
				}
				_size = value;
			}
		}

		//-------------------------------------------------

		public Orientation Orientation
		{
			get { return _orientation; }
		
			set { _orientation = value; }
		}

		//-------------------------------------------------

		public ElementCollection Content
		{
			get { return _content; }
		}

		//-------------------------------------------------

		public ILabel AddLabel()
		{
			// Each element gets this page as its owner before it is appended, so an image can
			// build destinations that point back here.
			Label element = new Label(this);
			_content.Add(element);

			return (ILabel) element;
		}

		//-------------------------------------------------

		public ILine AddLine()
		{
			Line element = new Line(this);
			_content.Add(element);

			return (ILine) element;
		}

		//-------------------------------------------------

		public IPolyline AddPolyline()
		{
			Polyline element = new Polyline(this);
			_content.Add(element);

			return (IPolyline) element;
		}

		//-------------------------------------------------

		public IPolygon AddPolygon()
		{
			Polygon element = new Polygon(this);
			_content.Add(element);

			return (IPolygon) element;
		}

		//-------------------------------------------------

		public IRectangle AddRectangle()
		{
			Rectangle element = new Rectangle(this);
			_content.Add(element);

			return (IRectangle) element;
		}
		
		//-------------------------------------------------

		public IEllipse AddEllipse()
		{
			Ellipse element = new Ellipse(this);
			_content.Add(element);

			return (IEllipse) element;
		}

		//-------------------------------------------------

		public IArc AddArc()
		{
			Arc element = new Arc(this);
			_content.Add(element);

			return (IArc) element;
		}

		//-------------------------------------------------

		public IPie AddPie()
		{
			Pie element = new Pie(this);
			_content.Add(element);

			return (IPie) element;
		}

		//-------------------------------------------------

		public IPath AddPath()
		{
			Path element = new Path(this);
			_content.Add(element);

			return (IPath) element;
		}

		//-------------------------------------------------

		public IText AddText()
		{
			Text element = new Text(this);
			_content.Add(element);

			return (IText) element;
		}

		//-------------------------------------------------

		public IImage AddImage(Obmevel.Graphics.Image image)
		{
			// The null check happens here because the Image constructor itself does not repeat it.
			if (image == null) {
				throw new ArgumentNullException("image");
			}

			Image element = new Image(this, image);
			_content.Add(element);

			return (IImage) element;
		}

		//-------------------------------------------------

		public void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			// Elements paint in insertion order, so later additions are drawn over earlier ones
			// where they overlap.
			foreach (Element element in _content) {
				element.Draw(graphics);
			}
			// Every drawn page carries the evaluation notice, as the report writer's pages do.
			Obmevel.Misc.Eval.Draw(graphics);
		}

		//-------------------------------------------------

		public void Publish(string fileName, FileFormat format)
		{
			if (fileName == null) {
				throw new ArgumentNullException("fileName");
			}

			// FileMode.Create overwrites any existing file of that name before the page is
			// written.
			FileStream stream = new FileStream(fileName, FileMode.Create);

			Publish(stream, format);	
			stream.Close();
		}

		//-------------------------------------------------

		public void Publish(Stream stream, FileFormat format)
		{
			if (stream == null) {
				throw new ArgumentNullException("stream");
			}

			// Only PDF and XPS are handled; any other format writes nothing to the stream.
			switch (format) {
				case FileFormat.PDF: {
					// The document is built with the report's TTFonts, so text on this page uses
					// the same font set as the rest of the report.
					Obmevel.PDF.Document document = new Obmevel.PDF.Document(_report.TTFonts);
					document.Partial                         = true;
					
					document.Info.Title                      = _report.Info.Title;
					document.Info.Subject                    = _report.Info.Subject;
					document.Info.Keywords                   = _report.Info.Keywords;

					// The PDF author field comes from whichever report field AuthorType selects; a
					// value outside the three cases leaves it unset.
					switch (_report.Preferences.PDF.Info.AuthorType) {
						case PDF.AuthorType.Author  : document.Info.Author = _report.Info.Author;   break;
						case PDF.AuthorType.Company : document.Info.Author = _report.Info.Company;  break;
						case PDF.AuthorType.Manager : document.Info.Author = _report.Info.Manager;  break;
					}

					// The creator is copied only when ShowCreator is true, which it is not by
					// default.
					if (_report.Preferences.PDF.Info.ShowCreator) {
						document.Info.Creator = _report.Info.Creator;
					}

					document.Info.Created                    = _report.Info.Created;
					document.Info.Modified                   = _report.Info.Modified;


					// The cast to Info is needed to reach Properties; any other IInfo
					// implementation here would throw InvalidCastException.
					foreach (var pair in ((Info) _report.Info).Properties) {
						document.Info.AddProperty(pair.Key, pair.Value);
					}


					switch (_report.Preferences.PDF.ColorSpace) {
						case PDF.ColorSpace.Gray : document.ColorSpace = Obmevel.PDF.ColorSpace.Gray; break;
						case PDF.ColorSpace.RGB  : document.ColorSpace = Obmevel.PDF.ColorSpace.RGB;  break;
						case PDF.ColorSpace.CMYK : document.ColorSpace = Obmevel.PDF.ColorSpace.CMYK; break;
					}


					// Passwords and all four permission flags are copied as they stand, null
					// passwords included.
					document.Owner                           = _report.Preferences.PDF.Encryptor.Password.Owner;
					document.User                            = _report.Preferences.PDF.Encryptor.Password.User;

					document.Permissions.Add                 = _report.Preferences.PDF.Encryptor.Permissions.Add;
					document.Permissions.Copy                = _report.Preferences.PDF.Encryptor.Permissions.Copy;
					document.Permissions.Modify              = _report.Preferences.PDF.Encryptor.Permissions.Modify;
					document.Permissions.Print               = _report.Preferences.PDF.Encryptor.Permissions.Print;


					document.ViewerPreferences.HideToolbar    = _report.Preferences.PDF.Viewer.HideToolbar;
					document.ViewerPreferences.HideMenubar    = _report.Preferences.PDF.Viewer.HideMenubar;
					document.ViewerPreferences.HideWindowUI   = _report.Preferences.PDF.Viewer.HideWindowUI;
					document.ViewerPreferences.FitWindow      = _report.Preferences.PDF.Viewer.FitWindow;
					document.ViewerPreferences.CenterWindow   = _report.Preferences.PDF.Viewer.CenterWindow;
					document.ViewerPreferences.DisplayDocTitle= _report.Preferences.PDF.Viewer.DisplayDocTitle;

					// Landscape swaps the dimensions: Letter becomes AddPage(792, 612) instead of
					// AddPage(612, 792).
					Obmevel.PDF.Page page = (_orientation == Orientation.Portrait) ? document.AddPage(_size.Width, _size.Height) : document.AddPage(_size.Height, _size.Width);
					Draw(page.Graphics);

					// Flush is called once all elements are drawn, ahead of Generate, which writes
					// the finished document to the stream.
					page.Graphics.Flush();
					document.Generate(stream);
					break;
				}
				case FileFormat.XPS: {
					// The XPS branch copies info only; the colour space, password, permission and
					// viewer settings from the PDF preferences do not apply here.
					Obmevel.XPS.Document document = new Obmevel.XPS.Document(_report.TTFonts);
					document.Partial                         = true;
					
					document.Info.Category                   = _report.Info.Category;
					document.Info.Title                      = _report.Info.Title;
					document.Info.Subject                    = _report.Info.Subject;
					document.Info.Keywords                   = _report.Info.Keywords;

					// The XPS creator field takes one of four report fields chosen by CreatorType,
					// which defaults to Creator.
					switch (_report.Preferences.XPS.Info.CreatorType) {
						case XPS.CreatorType.Creator : document.Info.Creator = _report.Info.Creator; break;
						case XPS.CreatorType.Author  : document.Info.Creator = _report.Info.Author;  break;
						case XPS.CreatorType.Company : document.Info.Creator = _report.Info.Company; break;
						case XPS.CreatorType.Manager : document.Info.Creator = _report.Info.Manager; break;
					}

					document.Info.Created                    = _report.Info.Created;
					document.Info.Modified                   = _report.Info.Modified;


					foreach (var pair in ((Info) _report.Info).Properties) {
						document.Info.AddProperty(pair.Key, pair.Value);
					}


					Obmevel.XPS.Page page = (_orientation == Orientation.Portrait) ? document.AddPage(_size.Width, _size.Height) : document.AddPage(_size.Height, _size.Width);
					Draw(page.Graphics);

					page.Graphics.Flush();
					document.Generate(stream);
					break;
				}
			}
		}

		//-------------------------------------------------

		public void Process(Visitor visitor)
		{
			// The visitor sees the page first, then each element in drawing order, then the page
			// exit.
			visitor.Process(this);

			foreach (Element element in _content) {
				element.Process(visitor);
			}

			visitor.Exit(this);
		}

	}
}
