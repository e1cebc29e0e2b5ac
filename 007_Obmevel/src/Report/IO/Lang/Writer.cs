/*
 * Turns an in-memory report into a sequence of statements that rebuild the same report when they
 * are run. The statements are written through an IProvider, which fixes the target language. A
 * Write overload prepares the output and resets the per-run state. It then calls SaveReport, which
 * walks info, preferences, resources, styles, figures, bookmarks and sections in that order, each
 * Save method handing narrower parts to more specific ones. The walk shares numbering counters, a
 * set of declared variables, a style-to-name map and a map of saved bitmaps. Most kinds reuse one
 * fixed variable name, so nested containers restore it through a stack written into the output,
 * and settings left at their default are mostly skipped.
 */
using System;
using System.Text;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using Obmevel.Utils;
using Obmevel.Drawing;
using Obmevel.Drawing.Imaging.Converters;
using Obmevel.Drawing.Imaging.Compressors;
using Obmevel.Drawing.Imaging.Rasterizers;
using Obmevel.Report.Resources;
using Obmevel.Report.Bookmark;
using Obmevel.Report.Style;
using Obmevel.Report.Figure;
using Obmevel.Report.Shape;
using Obmevel.Report.Shape.Commands;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Report.TOC;
using Obmevel.Report.Index;
using Obmevel.Report.Band;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Flow;
using Obmevel.Report.Table;
using Obmevel.Report.Grid;
using Obmevel.Report.Section;
using Obmevel.Report.Target;
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.Printing;

namespace Obmevel.Report.IO.Lang
{
	/// <summary>
	/// Вид объекта, формирующего отчёт в виде текста на определённом языке
	/// программирования.
	/// </summary>
	public class Writer : IWriter
	{
		/// <summary>
		/// The report being written. It must be set through Report before any Write call, because
		/// SaveReport and most helpers read it directly, for example to compare against the style
		/// manager's default style.
		/// </summary>
		private IReport _report;
		/// <summary>
		/// Formats every expression and writes every statement and comment. Write also asks it for
		/// the output encoding, and SaveImage asks it for the folder that bitmaps go into, so it
		/// must be set before writing.
		/// </summary>
		private IProvider _provider;
		/// <summary>
		/// Filled by the report's ScanStyles at the start of SaveStyles. Only the values are read,
		/// and each is cast to IStyle before being written.
		/// </summary>
		private Hashtable _styles;
		/// <summary>
		/// Maps each written style object to its generated variable name, such as style1. Later
		/// steps pass this map to the provider whenever they emit a Style property, and
		/// SaveTextBody reads it directly, so styles must be written before any content.
		/// </summary>
		private Hashtable _styleNames;
		/// <summary>
		/// Maps each System.Drawing.Image that has already been saved to disk in this run to the
		/// img variable that loads it. A bitmap shared by several atoms or blocks is therefore
		/// written to a file and loaded only once.
		/// </summary>
		private Hashtable _nativeImages;
		/// <summary>
		/// Holds the type names whose shared variable, such as text, table or hyperlink, has
		/// already been declared in the output. The first use in a run declares the variable with a
		/// null value, and every later use only assigns to it.
		/// </summary>
		private Hashtable _types;
		/// <summary>
		/// Per-kind counters for numbered variable names. Slot 0 counts fonts, 1 resource images, 2
		/// colors, 3 styles, 4 report figures, 5 bookmark levels and 6 loaded bitmaps. Each counter
		/// is pre-incremented, so the first name of every kind ends in 1.
		/// </summary>
		private int[] _indexes;
		/// <summary>
		/// Current nesting depth, passed only to WriteComment so that comment lines follow the
		/// report structure. Every increment in a method is paired with a decrement in the same
		/// method, which keeps the depth balanced after each helper returns.
		/// </summary>
		private int _indent;

		/// <summary>
		/// Leaves every field empty. The working tables are created by Write(TextWriter), so the
		/// same Writer can be reused and each run starts from clean counters and an empty
		/// declaration set.
		/// </summary>
		public Writer()
		{
			_report = null;
			_provider = null;
			_styles = null;
			_styleNames = null;
			_nativeImages = null;
			_types = null;
			_indexes = null;
			_indent = 0;
		}

		/// <summary>
		/// Отчёт, формируемый объектом.
		/// </summary>
		public IReport Report
		{
			get
			{
				return _report;
			}
			set
			{
				_report = value;
			}
		}

		/// <summary>
		/// Поставщик данных, фиксирующий язык программирования.
		/// </summary>
		public IProvider Provider
		{
			get
			{
				return _provider;
			}
			set
			{
				_provider = value;
			}
		}

		/// <summary>
		/// Формирует отчёт в файл.
		/// </summary>
		/// <param name="fileName">Имя файла.</param>
		public void Write(string fileName)
		{
			StreamWriter writer = null;
			
			// The provider may choose the encoding. When it returns null, StreamWriter falls back
			// to its own default, UTF-8 without a byte order mark, and the false argument below
			// opens the file for overwriting rather than appending.
			Encoding encoding = _provider.GetEncoding();
			if (encoding != null)
				writer = new StreamWriter(fileName, false, encoding);
			else
				writer = new StreamWriter(fileName, false);
			Write(writer);
			// Close flushes the buffered statements to the file and releases it. The file is
			// complete only after this call.
			writer.Close();
		}

		/// <summary>
		/// Формирует отчёт в поток.
		/// </summary>
		/// <param name="stream">Поток.</param>
		public void Write(Stream stream)
		{
			StreamWriter writer = null;

			Encoding encoding = _provider.GetEncoding();
			if (encoding != null)
				writer = new StreamWriter(stream, encoding);
			else
				writer = new StreamWriter(stream);
			Write(writer);
			// Closing the StreamWriter also closes the caller's stream, so the stream cannot be
			// used after Write returns.
			writer.Close();
		}

		/// <summary>
		/// Формирует отчёт с помощью объекта класса TextWriter.
		/// </summary>
		/// <param name="writer">Объект класса TextWriter.</param>
		public void Write(TextWriter writer)
		{
			// Every statement and comment below goes through the provider, so it must receive the
			// writer before anything is emitted.
			_provider.Writer = writer;
			// The working tables are recreated on every call rather than in the constructor.
			// Repeated Write calls therefore do not carry declared variables, style names, saved
			// bitmaps or counters from one output into the next.
			_styles = new Hashtable();
			_styleNames = new Hashtable();
			_nativeImages = new Hashtable();
			_types = new Hashtable();
			_indexes = new int[10];
			_indent = 0;
			// The whole output comes from this single walk. It depends on Report and Provider
			// having been set.
			SaveReport();
		}

		/// <summary>
		/// Формирует описание отчёта.
		/// </summary>
		private void SaveReport()
		{
			// Declares the report variable. Every later statement refers to it by the literal name
			// report, either directly or through a property chain such as report.Info.
			_provider.WriteComment("Report", _indent);
			_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Report", "report"),
				_provider.FormatConstructor("Obmevel.Report.Report"));
			_indent++;
			// Order matters. Styles are written before figures, bookmarks and sections because
			// those steps look up generated names in _styleNames. Sections come last, and their
			// text bodies add targets and headings on managers declared by the report variable
			// above.
			SaveInfo();
			SavePreferences();
			SaveResources();
			SaveStyles();
			SaveFigures();
			SaveBookmarks();
			SaveSections();
			_indent--;
		}

		/// <summary>
		/// Формирует метаинформацию об отчёте.
		/// </summary>
		private void SaveInfo()
		{
			_provider.WriteComment("Info", _indent);
			Obmevel.Report.IInfo info = _report.Info;
			// factoryName is the provider's rendering of report.Info. All twelve metadata fields
			// are assigned even when empty, unlike most other settings in this class, which are
			// written only when they differ from a default.
			string factoryName = _provider.FormatProperty("report", "Info");
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Title"),
				_provider.FormatValue(info.Title));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Subject"),
				_provider.FormatValue(info.Subject));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Author"),
				_provider.FormatValue(info.Author));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Manager"),
				_provider.FormatValue(info.Manager));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Company"),
				_provider.FormatValue(info.Company));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Creator"),
				_provider.FormatValue(info.Creator));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Copyright"),
				_provider.FormatValue(info.Copyright));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Category"),
				_provider.FormatValue(info.Category));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Keywords"),
				_provider.FormatValue(info.Keywords));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Comments"),
				_provider.FormatValue(info.Comments));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Created"),
				_provider.FormatValue(info.Created));
			_provider.WriteStatement(_provider.FormatProperty(factoryName, "Modified"),
				_provider.FormatValue(info.Modified));
		}

		/// <summary>
		/// Формирует предпочтения для отчёта.
		/// </summary>
		private void SavePreferences()
		{
			// PDF settings and printing settings are independent and share no state. They are
			// written one after the other under the report's Preferences.
			SavePDFPreferences();
			SavePrintingPreferences();
		}

		/// <summary>
		/// Формирует предпочтения для PDF-формата.
		/// </summary>
		private void SavePDFPreferences()
		{
			_provider.WriteComment("PDFPreferences", _indent);
			Obmevel.Report.Preferences.PDF.IPreferences pdf = _report.Preferences.PDF;
			// Names report.Preferences.PDF. The four helpers below each append their own
			// sub-property (Info, Options, Viewer or Encryptor) to this prefix before assigning
			// anything.
			string factoryName = _provider.FormatProperty(
				_provider.FormatProperty("report", "Preferences"), "PDF");
			// The indent change only nests the comment lines written by the four helpers. The
			// statements themselves carry no indentation from this class.
			_indent++;
			SaveInfo(pdf, factoryName);
			SaveOptions(pdf, factoryName);
			SaveViewer(pdf, factoryName);
			SaveEncryptor(pdf, factoryName);
			_indent--;
		}

		/// <summary>
		/// Формирует метаинформацию о PDF-файле.
		/// </summary>
		/// <param name="preferences">Предпочтения.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveInfo(Obmevel.Report.Preferences.PDF.IPreferences preferences, string objectName)
		{
			_provider.WriteComment("Info", _indent);
			Obmevel.Report.Preferences.PDF.IInfo info = preferences.Info;
			objectName = _provider.FormatProperty(objectName, "Info");
			// Only the Manager and Company author types produce a statement. Any other AuthorType
			// value leaves the property unwritten.
			switch (info.AuthorType)
			{
				case AuthorType.Manager:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "AuthorType"),
						"Obmevel.Report.Preferences.PDF.AuthorType.Manager");
					break;
				case AuthorType.Company:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "AuthorType"),
						"Obmevel.Report.Preferences.PDF.AuthorType.Company");
					break;
			}
			// Boolean flags in this section are written only when true, so a false flag is
			// represented by the absence of a statement.
			if (info.ShowCreator)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "ShowCreator"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Формирует опции для PDF-файла.
		/// </summary>
		/// <param name="preferences">Предпочтения.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveOptions(Obmevel.Report.Preferences.PDF.IPreferences preferences, string objectName)
		{
			_provider.WriteComment("Options", _indent);
			Obmevel.Report.Preferences.PDF.IOptions options = preferences.Options;
			objectName = _provider.FormatProperty(objectName, "Options");
			// Each option produces an assignment only when it is set. Unset options leave no
			// statement, so the generated code never touches those properties.
			if (options.EmbedBasicFonts)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "EmbedBasicFonts"),
					_provider.FormatValue(true));
			if (options.SubsetFonts)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "SubsetFonts"),
					_provider.FormatValue(true));
			if (options.Compress)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Compress"),
					_provider.FormatValue(true));
			if (options.Encode)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Encode"),
					_provider.FormatValue(true));
			if (options.Encrypt)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Encrypt"),
					_provider.FormatValue(true));
			if (options.AddUnicodeMap)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "AddUnicodeMap"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Фоормирует предпочтения для режима просмотра PDF-файла.
		/// </summary>
		/// <param name="preferences">Предпочтения.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveViewer(Obmevel.Report.Preferences.PDF.IPreferences preferences, string objectName)
		{
			_provider.WriteComment("Viewer", _indent);
			Obmevel.Report.Preferences.PDF.IViewer viewer = preferences.Viewer;
			objectName = _provider.FormatProperty(objectName, "Viewer");
			// Viewer flags follow the same rule as the options: only true values become
			// statements.
			if (viewer.HideToolbar)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HideToolbar"),
					_provider.FormatValue(true));
			if (viewer.HideMenubar)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HideMenubar"),
					_provider.FormatValue(true));
			if (viewer.HideWindowUI)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HideWindowUI"),
					_provider.FormatValue(true));
			if (viewer.FitWindow)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "FitWindow"),
					_provider.FormatValue(true));
			if (viewer.CenterWindow)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "CenterWindow"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Формирует предпочтения для шифров.
		/// </summary>
		/// <param name="preferences">Предпочтения.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveEncryptor(Obmevel.Report.Preferences.PDF.IPreferences preferences, string objectName)
		{
			_provider.WriteComment("Encyptor", _indent);
			Obmevel.Report.Preferences.PDF.IEncryptor encryptor = preferences.Encryptor;
			objectName = _provider.FormatProperty(objectName, "Encryptor");
			// Owner and User are always written, even when empty. The permission flags below are
			// written only when they are granted.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Owner"),
				_provider.FormatValue(encryptor.Owner));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "User"),
				_provider.FormatValue(encryptor.User));
			// Permissions are assigned on the Encryptor object itself, not on a nested property.
			// The indent change only nests their comment line.
			_indent++;
			SavePermissions(encryptor, objectName);
			_indent--;
		}

		/// <summary>
		/// Формирует разрешения для шифров.
		/// </summary>
		/// <param name="encryptor">Шифр.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePermissions(Obmevel.Report.Preferences.PDF.IEncryptor encryptor, string objectName)
		{
			_provider.WriteComment("Permissions", _indent);
			// Each permission is emitted only when it is granted. A denied permission writes
			// nothing.
			if (encryptor.Add)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Add"),
					_provider.FormatValue(true));
			if (encryptor.Copy)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Copy"),
					_provider.FormatValue(true));
			if (encryptor.Modify)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Modify"),
					_provider.FormatValue(true));
			if (encryptor.Print)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Print"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Формирует предпочтения отчёта для печати.
		/// </summary>
		private void SavePrintingPreferences()
		{
			_provider.WriteComment("PrintingPreferences", _indent);
			Obmevel.Report.Preferences.Printing.IPreferences printing = _report.Preferences.Printing;
			// Names report.Preferences.Printing. Each of the four switches below writes at most
			// one enumeration assignment.
			string factoryName = _provider.FormatProperty(
				_provider.FormatProperty("report", "Preferences"), "Printing");
			// Custom is the only paper size that also writes an explicit width and height. For
			// every named size, PaperWidth and PaperHeight are not written.
			switch (printing.PaperSize)
			{
				case PaperSize.Auto:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Auto");
					break;
				case PaperSize.Custom:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Custom");
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperWidth"),
						_provider.FormatValue(printing.PaperWidth));
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperHeight"),
						_provider.FormatValue(printing.PaperHeight));
					break;
				case PaperSize.Letter:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Letter");
					break;
				case PaperSize.Legal:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Legal");
					break;
				case PaperSize.Tabloid:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Tabloid");
					break;
				case PaperSize.Ledger:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Ledger");
					break;
				case PaperSize.Statement:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Statement");
					break;
				case PaperSize.Executive:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Executive");
					break;
				case PaperSize.Folio:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Folio");
					break;
				case PaperSize.Quarto:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.Quarto");
					break;
				case PaperSize.A5:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.A5");
					break;
				case PaperSize.A4:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.A4");
					break;
				case PaperSize.A3:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperSize"),
						"Obmevel.Report.Preferences.Printing.PaperSize.A3");
					break;
			}
			// Orientation values other than the three listed write nothing.
			switch (printing.PaperOrientation)
			{
				case PaperOrientation.Auto:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperOrientation"),
						"Obmevel.Report.Preferences.Printing.PaperOrientation.Auto");
					break;
				case PaperOrientation.Portrait:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperOrientation"),
						"Obmevel.Report.Preferences.Printing.PaperOrientation.Portrait");
					break;
				case PaperOrientation.Landscape:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperOrientation"),
						"Obmevel.Report.Preferences.Printing.PaperOrientation.Landscape");
					break;
			}
			// Only the five listed alignments produce a statement.
			switch (printing.PaperAlignment)
			{
				case PaperAlignment.Center:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperAlignment"),
						"Obmevel.Report.Preferences.Printing.PaperAlignment.Center");
					break;
				case PaperAlignment.LeftTop:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperAlignment"),
						"Obmevel.Report.Preferences.Printing.PaperAlignment.LeftTop");
					break;
				case PaperAlignment.RightTop:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperAlignment"),
						"Obmevel.Report.Preferences.Printing.PaperAlignment.RightTop");
					break;
				case PaperAlignment.RightBottom:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperAlignment"),
						"Obmevel.Report.Preferences.Printing.PaperAlignment.RightBottom");
					break;
				case PaperAlignment.LeftBottom:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "PaperAlignment"),
						"Obmevel.Report.Preferences.Printing.PaperAlignment.LeftBottom");
					break;
			}
			// Only Low and Medium quality are written. Any other value writes no Quality
			// statement.
			switch (printing.Quality)
			{
				case Quality.Low:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "Quality"),
						"Obmevel.Report.Preferences.Printing.Quality.Low");
					break;
				case Quality.Medium:
					_provider.WriteStatement(_provider.FormatProperty(factoryName, "Quality"),
						"Obmevel.Report.Preferences.Printing.Quality.Medium");
					break;
			}
		}

		/// <summary>
		/// Формирует ресурсы отчёта (шрифты, образцы и цвета).
		/// </summary>
		private void SaveResources()
		{
			_provider.WriteComment("Resources", _indent);
			Obmevel.Report.Resources.IResourceManager resources = _report.ResourceManager;
			// All fonts, images and colors are added through the same ResourceManager object,
			// which this string names.
			string factoryName = _provider.FormatProperty("report", "ResourceManager");
			_indent++;
			_provider.WriteComment("Fonts", _indent);
			_indent++;
			IFontCollection fonts = resources.Fonts;
			// Fonts become font1, font2 and so on, in collection order, using slot 0 of _indexes.
			for (int i = 0, imax = fonts.Size; i < imax; i++)
				SaveFont(fonts[i], factoryName);
			_indent--;
			_provider.WriteComment("Images", _indent);
			_indent++;
			IImageCollection images = resources.Images;
			// Resource images use slot 1, so they become image1, image2 and so on. They never
			// clash with the plain image variable used for image blocks.
			for (int i = 0, imax = images.Size; i < imax; i++)
				SaveImage(images[i], factoryName);
			_indent--;
			_provider.WriteComment("Colors", _indent);
			_indent++;
			IColorCollection colors = resources.Colors;
			// Colors use slot 2 and become color1, color2 and so on.
			for (int i = 0, imax = colors.Size; i < imax; i++)
				SaveColor(colors[i], factoryName);
			_indent--;
			_indent--;
			// The three Update calls are written only after every font, image and color has been
			// added, so the generated code refreshes each manager once with the full set.
			_provider.WriteComment("Update resources", _indent);
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "UpdateFonts"));
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "UpdateImages"));
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "UpdateColors"));
		}

		/// <summary>
		/// Формирует информацию о шрифте.
		/// </summary>
		/// <param name="font">Шрифт.</param>
		/// <param name="factoryName">Имя объекта, фабрики шрифтов.</param>
		private void SaveFont(Obmevel.Report.Resources.IFont font, string factoryName)
		{
			_provider.WriteComment("Font", _indent);
			// Pre-increment makes the first font font1. The counter lives for the whole Write
			// call, so font names never repeat within one output.
			string objectName = "font" + ++_indexes[0];
			// Declares a new typed variable initialised from AddFont, then sets the font's file
			// name, name and style on it. All three are written even when empty.
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Resources.IFont", objectName),
				_provider.FormatMethod(factoryName, "AddFont"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "FileName"),
				_provider.FormatValue(font.FileName));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(font.Name));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
				_provider.FormatValue(font.Style));
		}

		/// <summary>
		/// Формирует информацию об образце.
		/// </summary>
		/// <param name="image">Образец.</param>
		/// <param name="factoryName">Имя объекта, фабрики образцов.</param>
		private void SaveImage(Obmevel.Report.Resources.IImage image, string factoryName)
		{
			_provider.WriteComment("Image", _indent);
			// Names follow slot 1. The Source text passes through the provider's EscapeString
			// before it is formatted as a value, which is the same order used for other free text.
			string objectName = "image" + ++_indexes[1];
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Resources.IImage", objectName),
				_provider.FormatMethod(factoryName, "AddImage"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Source"),
				_provider.FormatValue(_provider.EscapeString(image.Source)));
		}

		/// <summary>
		/// Формирует информацию о цвете.
		/// </summary>
		/// <param name="color">Цвет.</param>
		/// <param name="factoryName">Имя объекта, фабрики цветов.</param>
		private void SaveColor(Obmevel.Report.Resources.IColor color, string factoryName)
		{
			_provider.WriteComment("Color", _indent);
			// Names follow slot 2. The color's name is always written.
			string objectName = "color" + ++_indexes[2];
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Resources.IColor", objectName),
				_provider.FormatMethod(factoryName, "AddColor"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(color.Name));
			// Transparent is treated as "no color" and skipped, so only a real color value is
			// assigned.
			if (color.Value != Color.Transparent)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Color"),
					_provider.FormatValue(color.Value));
		}

		/// <summary>
		/// Формирует стили.
		/// </summary>
		private void SaveStyles()
		{
			_provider.WriteComment("Styles", _indent);
			string factoryName = _provider.FormatProperty("report", "StyleManager");
			// Asks the report to collect every style it uses into the _styles table, which was
			// emptied at the start of Write.
			_report.ScanStyles(_styles);
			// The default style is never declared. Elsewhere, any property equal to the default
			// style is left unwritten, so it needs no variable.
			if (_styles.Contains(_report.StyleManager.DefaultStyle))
				_styles.Remove(_report.StyleManager.DefaultStyle);
			_indent++;
			// A Hashtable has no defined enumeration order, so the numbering of style variables
			// follows hash order rather than the report's order.
			IDictionaryEnumerator enumerator = _styles.GetEnumerator();
			enumerator.Reset();
			int index = 0;
			while (enumerator.MoveNext())
			{
				IStyle style = (IStyle)enumerator.Value;
				// SaveStyle records each style in _styleNames before any section content is
				// written, so later lookups find it.
				SaveStyle(style, factoryName);
				index++;
			}
			_indent--;
			// UpdateStyles is written once, after all AddStyle calls.
			_provider.WriteComment("Update styles", _indent);
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "UpdateStyles"));
		}

		/// <summary>
		/// Формирует стиль.
		/// </summary>
		/// <param name="style">Стиль.</param>
		/// <param name="factoryName">Имя объекта, фабрики стилей.</param>
		private void SaveStyle(IStyle style, string factoryName)
		{
			_provider.WriteComment("Style", _indent);
			// Example: with two styles already written, slot 3 becomes 3 and this style's variable
			// is style3.
			string objectName = "style" + ++_indexes[3];
			// Registering here lets SaveTextBody and the provider turn the style object back into
			// its variable name. Hashtable.Add throws on a duplicate key, so a style that reached
			// this method twice would stop the write.
			_styleNames.Add(style, objectName);
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Style.IStyle", objectName),
				_provider.FormatMethod(factoryName, "AddStyle"));
			// The generated style's Name is set to the variable name itself, such as style3, not
			// to any name the original style carried.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(objectName));
			SaveFont(style, objectName);
			// Only the superscript and subscript variants are written. Other values produce
			// nothing.
			switch (style.FontVariant)
			{
				case FontVariant.Superscript:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "FontVariant"),
						"Obmevel.Report.FontVariant.Superscript");
					break;
				case FontVariant.Subscript:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "FontVariant"),
						"Obmevel.Report.FontVariant.Subscript");
					break;
			}
			// The brush, pen and spacings helpers each return early when their part is absent, so
			// a bare style writes only its declaration, its name and possibly its font.
			SaveBrush(style, objectName);
			SavePen(style, objectName);
			SaveSpacings(style, objectName);
		}

		/// <summary>
		/// Формирует шрифт.
		/// </summary>
		/// <param name="style">Стиль.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveFont(IStyle style, string objectName)
		{
			if (style == null)
				return;
			LocalFont localFont = style.LocalFont;
			System.Drawing.Font font = style.Font;
			if (font == null && localFont == null)
				return;
			// When both kinds are present, the LocalFont wins and the System.Drawing.Font is not
			// written.
			if (localFont != null)
			{
				// For both font kinds the constructor receives name, size and style, in that
				// order.
				_provider.WriteStatement(_provider.FormatProperty(objectName, "LocalFont"),
					_provider.FormatConstructor("Obmevel.Drawing.LocalFont",
					_provider.FormatParameters(new string[] {
					_provider.FormatValue(localFont.Name), _provider.FormatValue(localFont.Size),
					_provider.FormatValue(localFont.Style) })));
			}
			else
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Font"),
					_provider.FormatConstructor("System.Drawing.Font",
					_provider.FormatParameters(new string[] {
					_provider.FormatValue(font.Name), _provider.FormatValue(font.Size),
					_provider.FormatValue(font.Style) })));
			}
		}

		/// <summary>
		/// Формирует заливку.
		/// </summary>
		/// <param name="style">Стиль.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveBrush(IStyle style, string objectName)
		{
			if (style == null)
				return;
			Brush brush = style.Brush;
			if (brush == null)
				return;
			else if (brush is SolidBrush)
			{
				// Only a SolidBrush is written, as a constructor taking its color. Any other brush
				// type produces no statement.
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Brush"),
					_provider.FormatConstructor("System.Drawing.SolidBrush",
					_provider.FormatValue(((SolidBrush)brush).Color)));
			}
		}

		/// <summary>
		/// Формирует перо.
		/// </summary>
		/// <param name="style">Стиль.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePen(IStyle style, string objectName)
		{
			if (style == null)
				return;
			Pen pen = style.Pen;
			if (pen == null)
				return;
			// From here on, objectName refers to the Pen property, so the assignments below set
			// members of the newly constructed pen.
			objectName = _provider.FormatProperty(objectName, "Pen");
			// Color and width go to the constructor. Caps, miter limit, join and dash style are
			// written afterwards only for the values the checks below single out.
			_provider.WriteStatement(objectName,
				_provider.FormatConstructor("System.Drawing.Pen",
				_provider.FormatParameters(new string[] {
				_provider.FormatValue(pen.Color), _provider.FormatValue(pen.Width) })));
			// Only StartCap is examined. When it is Round or Square, the same cap is written to
			// both StartCap and EndCap. Any other start cap writes neither.
			switch (pen.StartCap)
			{
				case LineCap.Round:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "StartCap"),
						"System.Drawing.Drawing2D.LineCap.Round");
					_provider.WriteStatement(_provider.FormatProperty(objectName, "EndCap"),
						"System.Drawing.Drawing2D.LineCap.Round");
					break;
				case LineCap.Square:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "StartCap"),
						"System.Drawing.Drawing2D.LineCap.Square");
					_provider.WriteStatement(_provider.FormatProperty(objectName, "EndCap"),
						"System.Drawing.Drawing2D.LineCap.Square");
					break;
			}
			// 10 is the miter limit of a newly created System.Drawing.Pen, so only a different
			// value needs a statement.
			if (pen.MiterLimit != 10.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "MiterLimit"),
					_provider.FormatValue(pen.MiterLimit));
			// Only the Round and Bevel joins are written.
			switch (pen.LineJoin)
			{
				case LineJoin.Round:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "LineJoin"),
						"System.Drawing.Drawing2D.LineJoin.Round");
					break;
				case LineJoin.Bevel:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "LineJoin"),
						"System.Drawing.Drawing2D.LineJoin.Bevel");
					break;
			}
			// Only the four listed dash patterns are written. Solid and any other value write
			// nothing.
			switch (pen.DashStyle)
			{
				case DashStyle.Dash:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "DashStyle"),
						"System.Drawing.Drawing2D.DashStyle.Dash");
					break;
				case DashStyle.Dot:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "DashStyle"),
						"System.Drawing.Drawing2D.DashStyle.Dot");
					break;
				case DashStyle.DashDot:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "DashStyle"),
						"System.Drawing.Drawing2D.DashStyle.DashDot");
					break;
				case DashStyle.DashDotDot:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "DashStyle"),
						"System.Drawing.Drawing2D.DashStyle.DashDotDot");
					break;
			}
		}

		/// <summary>
		/// Формирует интервалы.
		/// </summary>
		/// <param name="style">Стиль.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveSpacings(IStyle style, string objectName)
		{
			if (style == null)
				return;
			Obmevel.Report.Style.ISpacings spacings = style.Spacings;
			if (spacings == null)
				return;
			// When the character, word and tab spacings are all zero there is nothing to write.
			if (spacings.Char == 0.0f && spacings.Word == 0.0f && spacings.Tab == 0.0f)
				return;
			objectName = _provider.FormatProperty(objectName, "Spacings");
			// The shortest form is chosen. Example: Char, Word and Tab all equal to 2 give the
			// single argument 2, while Char 1, Word 2 and Tab 0 give the array {1, 2, 0}, always
			// in Char, Word, Tab order.
			if (spacings.Char == spacings.Word && spacings.Char == spacings.Tab)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Style.Spacings",
					_provider.FormatValue(spacings.Char)));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Style.Spacings",
					_provider.FormatValue(new float[] { spacings.Char, spacings.Word, spacings.Tab })));
			}
		}

		/// <summary>
		/// Формирует графические вставки.
		/// </summary>
		private void SaveFigures()
		{
			_provider.WriteComment("Figures", _indent);
			IFigureManager figures = _report.FigureManager;
			string factoryName = _provider.FormatProperty("report", "FigureManager");
			_indent++;
			// Report-level figures are numbered figure1, figure2 and so on from slot 4, in
			// collection order.
			IFigureCollection figureCollection = figures.Figures;
			for (int i = 0, imax = figureCollection.Size; i < imax; i++)
				SaveFigure(figureCollection[i], factoryName);
			_indent--;
			// UpdateFigures is written once, after every figure has been added.
			_provider.WriteComment("Update figures", _indent);
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "UpdateFigures"));
		}

		/// <summary>
		/// Формирует графическую вставку.
		/// </summary>
		/// <param name="figure">Графическая вставка.</param>
		/// <param name="factoryName">Имя объекта, фабрики графических вставок.</param>
		private void SaveFigure(Obmevel.Report.Figure.IFigure figure, string factoryName)
		{
			_provider.WriteComment("Figure", _indent);
			// Unlike the figure elements inside shapes, which share one variable, each report
			// figure gets its own numbered variable. Element writers in the loop below add to it.
			string objectName = "figure" + ++_indexes[4];
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Figure.IFigure", objectName),
				_provider.FormatMethod(factoryName, "AddFigure"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(figure.Name));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(figure.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(figure.Height));
			_indent++;
			IElementCollection content = figure.Content;
			for (int i = 0, imax = content.Size; i < imax; i++)
			{
				IElement element = content[i];
				// Each element is dispatched on its Type tag and cast to the matching interface.
				// Kinds with no case here, such as canvas, text or nested figures, are skipped.
				// Every element writer receives this figure's variable as its factory.
				switch (element.Type)
				{
					case ElementType.Label:
						SaveLabel((ILabel)element, objectName);
						break;
					case ElementType.Line:
						SaveLine((ILine)element, objectName);
						break;
					case ElementType.Polyline:
						SavePolyline((IPolyline)element, objectName);
						break;
					case ElementType.Rectangle:
						SaveRectangle((IRectangle)element, objectName);
						break;
					case ElementType.RoundRect:
						SaveRoundRect((IRoundRect)element, objectName);
						break;
					case ElementType.Arc:
						SaveArc((IArc)element, objectName);
						break;
					case ElementType.Pie:
						SavePie((IPie)element, objectName);
						break;
					case ElementType.Chord:
						SaveChord((IChord)element, objectName);
						break;
					case ElementType.Ellipse:
						SaveEllipse((IEllipse)element, objectName);
						break;
					case ElementType.Path:
						SavePath((IPath)element, objectName);
						break;
				}
			}
			_indent--;
		}

		/// <summary>
		/// Формирует закладки.
		/// </summary>
		private void SaveBookmarks()
		{
			_provider.WriteComment("Bookmarks", _indent);
			IBookmarkManager bookmarks = _report.BookmarkManager;
			string factoryName = _provider.FormatProperty("report", "BookmarkManager");
			_indent++;
			Obmevel.Report.Bookmark.ILevelCollection levels = bookmarks.Levels;
			// Only bookmark levels are written, each as bmLevelN from slot 5. No update call
			// follows them.
			for (int i = 0, imax = levels.Size; i < imax; i++)
				SaveLevel(levels[i], factoryName);
			_indent--;
		}

		/// <summary>
		/// Формирует информацию о уровне.
		/// </summary>
		/// <param name="level">Уровень закладки.</param>
		/// <param name="factoryName">Имя объекта, фабрики уровней закладок.</param>
		private void SaveLevel(Obmevel.Report.Bookmark.ILevel level, string factoryName)
		{
			_provider.WriteComment("Level", _indent);
			string objectName = "bmLevel" + ++_indexes[5];
			_provider.WriteStatement(_provider.FormatObject(
				"Obmevel.Report.Bookmark.ILevel", objectName),
				_provider.FormatMethod(factoryName, "AddLevel"));
			// Opened is written only when true.
			if (level.Opened)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Opened"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Формирует секции.
		/// </summary>
		private void SaveSections()
		{
			_provider.WriteComment("Stack", _indent);
			// Declares the stack variable in the output. Container writers push their own variable
			// onto it so it can be restored after nested content has reused the same name.
			_provider.WriteStatement(_provider.FormatObject("System.Collections.Stack", "stack"),
				_provider.FormatConstructor("System.Collections.Stack"));
			_provider.WriteComment("Sections", _indent);
			// Sections are added directly to the report variable.
			string factoryName = "report";
			_indent++;
			ISectionCollection sections = _report.Sections;
			for (int i = 0, imax = sections.Size; i < imax; i++)
				SaveSection(sections[i], factoryName);
			_indent--;
			// UpdateTargets comes after every section because SaveTextBody adds targets to the
			// TargetManager while it writes each text.
			_provider.WriteComment("Update targets", _indent);
			_provider.WriteStatement(_provider.FormatMethod(
				_provider.FormatProperty(factoryName, "TargetManager"), "UpdateTargets"));
		}

		/// <summary>
		/// Формирует информацию о секции.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="factoryName">Имя объекта, фабрики секций.</param>
		private void SaveSection(Obmevel.Report.Section.ISection section, string factoryName)
		{
			_provider.WriteComment("Section", _indent);
			// Every section reuses the single variable named section.
			string objectName = "section";
			// The first use in this run declares the variable with a null value, and later
			// sections only reassign it. This keeps the generated code free of duplicate
			// declarations. Every fixed-name writer below follows the same pattern.
			if (!_types.Contains("Obmevel.Report.Section.ISection"))
			{
				_types.Add("Obmevel.Report.Section.ISection", "Obmevel.Report.Section.ISection");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Section.ISection",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddSection"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(section.Name));
			// Custom also writes PageWidth and PageHeight. A value with no case writes no PageSize
			// statement.
			switch (section.PageSize)
			{
				case Obmevel.Report.PageSize.Custom:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Custom");
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageWidth"),
						_provider.FormatValue(section.PageWidth));
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageHeight"),
						_provider.FormatValue(section.PageHeight));
					break;
				case Obmevel.Report.PageSize.Letter:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Letter");
					break;
				case Obmevel.Report.PageSize.Legal:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Legal");
					break;
				case Obmevel.Report.PageSize.Tabloid:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Tabloid");
					break;
				case Obmevel.Report.PageSize.Ledger:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Ledger");
					break;
				case Obmevel.Report.PageSize.Statement:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Statement");
					break;
				case Obmevel.Report.PageSize.Executive:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Executive");
					break;
				case Obmevel.Report.PageSize.Folio:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Folio");
					break;
				case Obmevel.Report.PageSize.Quarto:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.Quarto");
					break;
				case Obmevel.Report.PageSize.A5:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.A5");
					break;
				case Obmevel.Report.PageSize.A4:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.A4");
					break;
				case Obmevel.Report.PageSize.A3:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageSize"),
						"Obmevel.Report.PageSize.A3");
					break;
			}
			// Only Landscape is written.
			switch (section.PageOrientation)
			{
				case Obmevel.Report.PageOrientation.Landscape:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "PageOrientation"),
						"Obmevel.Report.PageOrientation.Landscape");
					break;
			}
			if (section.MirrorMode)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "MirrorMode"),
					_provider.FormatValue(true));
			// Section-level page settings use create false, so a null or all-zero value leaves
			// nothing in the output.
			if (section.PageSpacings != null)
				SaveSpacings(objectName, "PageSpacings", section.PageSpacings, false);
			if (section.PageBorders != null)
				SaveBorders(objectName, "PageBorders", section.PageBorders, false);
			if (section.PagePaddings != null)
				SavePaddings(objectName, "PagePaddings", section.PagePaddings, false);
			if (section.PageBackground != null)
				SaveBackground(objectName, "PageBackground", section.PageBackground, false);
			// Page and line numbering are written unconditionally. Both helpers read their
			// argument's properties without a null check, so the section must supply both objects.
			SavePageNumbering(objectName, section.PageNumbering);
			SaveLineNumbering(objectName, section.LineNumbering);
			// Headers, footers, stationeries and decorations are all added to the section
			// variable, in that order, with their comments nested one level deeper.
			_indent++;
			IHeaderCollection headers = section.Headers;
			for (int i = 0, imax = headers.Size; i < imax; i++)
				SaveHeader(headers[i], objectName);
			IFooterCollection footers = section.Footers;
			for (int i = 0, imax = footers.Size; i < imax; i++)
				SaveFooter(footers[i], objectName);
			IStationeryCollection stationeries = section.Stationeries;
			for (int i = 0, imax = stationeries.Size; i < imax; i++)
				SaveStationery(stationeries[i], objectName);
			IDecorationCollection decorations = section.Decorations;
			for (int i = 0, imax = decorations.Size; i < imax; i++)
				SaveDecoration(decorations[i], objectName);
			_indent--;
			// Block content passes no factory type, so the section variable is not reassigned from
			// the stack after nested containers.
			SaveBlockCollection(section.Content, objectName, null);
		}

		/// <summary>
		/// Формирует определение верхнего колонтитула.
		/// </summary>
		/// <param name="header">Верхний колонтитул.</param>
		/// <param name="factoryName">Имя объекта, фабрики верхних колонтитулов.</param>
		private void SaveHeader(Obmevel.Report.Section.IHeader header, string factoryName)
		{
			_provider.WriteComment("Header", _indent);
			string objectName = "header";
			if (!_types.Contains("Obmevel.Report.Section.IHeader"))
			{
				_types.Add("Obmevel.Report.Section.IHeader", "Obmevel.Report.Section.IHeader");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Section.IHeader",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddHeader"));
			// A zero height is left unwritten.
			if (header.Height != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(header.Height));
			// Header content is an element collection written with no factory type, so header is
			// not restored after nested containers.
			SaveElementCollection(header.Content, objectName, null);
		}

		/// <summary>
		/// Формирует определение нижнего колонтитула.
		/// </summary>
		/// <param name="footer">Нижний колонтитул.</param>
		/// <param name="factoryName">Имя объекта, фабрики нижних колонтитулов.</param>
		private void SaveFooter(Obmevel.Report.Section.IFooter footer, string factoryName)
		{
			_provider.WriteComment("Footer", _indent);
			string objectName = "footer";
			if (!_types.Contains("Obmevel.Report.Section.IFooter"))
			{
				_types.Add("Obmevel.Report.Section.IFooter", "Obmevel.Report.Section.IFooter");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Section.IFooter",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddFooter"));
			// Same rule as the header: a zero height is omitted.
			if (footer.Height != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(footer.Height));
			SaveElementCollection(footer.Content, objectName, null);
		}

		/// <summary>
		/// Формирует определение канцелярии.
		/// </summary>
		/// <param name="stationery">Канцелярия.</param>
		/// <param name="factoryName">Имя объекта, фабрики канцелярий.</param>
		private void SaveStationery(Obmevel.Report.Section.IStationery stationery, string factoryName)
		{
			_provider.WriteComment("Stationery", _indent);
			string objectName = "stationery";
			if (!_types.Contains("Obmevel.Report.Section.IStationery"))
			{
				_types.Add("Obmevel.Report.Section.IStationery", "Obmevel.Report.Section.IStationery");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Section.IStationery",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddStationery"));
			// A stationery carries only content. No other property of it is read.
			SaveElementCollection(stationery.Content, objectName, null);
		}

		/// <summary>
		/// Формирует определение фона.
		/// </summary>
		/// <param name="decoration">Фон.</param>
		/// <param name="factoryName">Имя объекта, фабрики фонов.</param>
		private void SaveDecoration(Obmevel.Report.Section.IDecoration decoration, string factoryName)
		{
			_provider.WriteComment("Decoration", _indent);
			string objectName = "decoration";
			if (!_types.Contains("Obmevel.Report.Section.IDecoration"))
			{
				_types.Add("Obmevel.Report.Section.IDecoration", "Obmevel.Report.Section.IDecoration");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Section.IDecoration", objectName),
					_provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddDecoration"));
			// Rear is emitted only when true and Relative only when false. Example: a decoration
			// with Rear false and Relative true produces neither statement.
			if (decoration.Rear)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Rear"),
					_provider.FormatValue(decoration.Rear));
			if (!decoration.Relative)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Relative"),
					_provider.FormatValue(decoration.Relative));
			// Only the Even and Odd master ranges are written.
			switch (decoration.MasterRange)
			{
				case MasterRange.Even:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "MasterRange"),
						"Obmevel.Report.MasterRange.Even");
					break;
				case MasterRange.Odd:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "MasterRange"),
						"Obmevel.Report.MasterRange.Odd");
					break;
			}
			IRangeCollection ranges = decoration.Ranges;
			// Each range becomes one AddRange call on the decoration variable.
			for (int i = 0, imax = ranges.Size; i < imax; i++)
				SaveRange(ranges[i], objectName);
			SaveElementCollection(decoration.Content, objectName, null);
		}
		
		/// <summary>
		/// Формирует информацию о диапазоне.
		/// </summary>
		/// <param name="range">Диапазон.</param>
		/// <param name="factoryName">Имя объекта, фабрики диапазонов.</param>
		private void SaveRange(Obmevel.Report.Section.IRange range, string factoryName)
		{
			// Start and End are formatted separately and passed as two parameters. No variable is
			// created for the range.
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "AddRange",
				_provider.FormatParameters(new string[] {
				_provider.FormatValue(range.Start), _provider.FormatValue(range.End) })));
		}

		/// <summary>
		/// Формирует информацию о пагинации.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="pn">Пагинация.</param>
		private void SavePageNumbering(string objectName, Obmevel.Report.Section.IPageNumbering pn)
		{
			// From here on every assignment targets the PageNumbering property of the current
			// section variable.
			objectName = _provider.FormatProperty(objectName, "PageNumbering");
			if (pn.Visible)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Visible"),
					_provider.FormatValue(true));
			// Only the four letter and roman formats are written. Other formats write nothing.
			switch (pn.Format)
			{
				case PageNumberFormat.SmallLetters:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Format"),
						"Obmevel.Report.PageNumberFormat.SmallLetters");
					break;
				case PageNumberFormat.BigLetters:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Format"),
						"Obmevel.Report.PageNumberFormat.BigLetters");
					break;
				case PageNumberFormat.SmallRoman:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Format"),
						"Obmevel.Report.PageNumberFormat.SmallRoman");
					break;
				case PageNumberFormat.BigRoman:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Format"),
						"Obmevel.Report.PageNumberFormat.BigRoman");
					break;
			}
			// Template is always written, even when empty.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Template"),
				_provider.FormatValue(pn.Template));
			// Position is written only for Top. Alignment is written only for Left and Center,
			// under the property name Align.
			switch (pn.Position)
			{
				case PageNumberPosition.Top:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Position"),
						"Obmevel.Report.PageNumberPosition.Top");
					break;
			}
			switch (pn.Alignment)
			{
				case PageNumberAlignment.Left:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Align"),
						"Obmevel.Report.PageNumberAlignment.Left");
					break;
				case PageNumberAlignment.Center:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Align"),
						"Obmevel.Report.PageNumberAlignment.Center");
					break;
			}
			// First matters only when numbering restarts. Example: Continue false with First 5
			// writes First = 5 and Continue = false, while Continue true writes neither, whatever
			// First holds.
			if (!pn.Continue && pn.First != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "First"),
					_provider.FormatValue(pn.First));
			if (!pn.Continue)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Continue"),
					_provider.FormatValue(false));
			// SkipFirst is written only when it is false.
			if (!pn.SkipFirst)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "SkipFirst"),
					_provider.FormatValue(false));
			if (pn.OffsetX != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetX"),
					_provider.FormatValue(pn.OffsetX));
			if (pn.OffsetY != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetY"),
					_provider.FormatValue(pn.OffsetY));
			// A non-default style is written by passing the provider both the style and
			// _styleNames, the map filled by SaveStyles.
			if (pn.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, pn.Style));
		}

		/// <summary>
		/// Формирует информацию о нумерации строк.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="ln">Нумерация строк.</param>
		private void SaveLineNumbering(string objectName, Obmevel.Report.Section.ILineNumbering ln)
		{
			objectName = _provider.FormatProperty(objectName, "LineNumbering");
			if (ln.Visible)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Visible"),
					_provider.FormatValue(true));
			// Same restart rule as page numbering: First is written only when Continue is false
			// and First is not 1.
			if (!ln.Continue && ln.First != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "First"),
					_provider.FormatValue(ln.First));
			if (!ln.Continue)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Continue"),
					_provider.FormatValue(false));
			if (ln.OffsetX != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetX"),
					_provider.FormatValue(ln.OffsetX));
			if (ln.OffsetY != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetY"),
					_provider.FormatValue(ln.OffsetY));
			if (ln.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, ln.Style));
		}

		/// <summary>
		/// Формирует информацию о странице.
		/// </summary>
		/// <param name="page">Страница.</param>
		/// <param name="factoryName">Имя объекта, фабрики страниц.</param>
		private void SavePage(Obmevel.Report.Section.IPage page, string factoryName)
		{
			_provider.WriteComment("Page", _indent);
			// SavePage is reached from SaveBlockCollection for a page-container block, and all
			// pages share this one variable.
			string objectName = "page";
			if (!_types.Contains("Obmevel.Report.Section.IPage"))
			{
				_types.Add("Obmevel.Report.Section.IPage", "Obmevel.Report.Section.IPage");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Section.IPage", objectName),
					_provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddPage"));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(page.Name));
			// Width and height are written only when they differ from the owning section's page
			// size.
			if (page.Width != page.Section.PageWidth)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
					_provider.FormatValue(page.Width));
			if (page.Height != page.Section.PageHeight)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(page.Height));
			// Box objects are compared by reference with the section's page objects. When the page
			// has its own object, create true writes even a null or all-zero value, so the
			// difference from the section is stated explicitly.
			if (page.Spacings != page.Section.PageSpacings)
				SaveSpacings(objectName, "Spacings", page.Spacings, true);
			if (page.Borders != page.Section.PageBorders)
				SaveBorders(objectName, "Borders", page.Borders, true);
			if (page.Paddings != page.Section.PagePaddings)
				SavePaddings(objectName, "Paddings", page.Paddings, true);
			if (page.Background != page.Section.PageBackground)
				SaveBackground(objectName, "Background", page.Background, true);
			SaveElementCollection(page.Content, objectName, null);
		}

		/// <summary>
		/// Формирует информацию о полотне.
		/// </summary>
		/// <param name="canvas">Полотно.</param>
		/// <param name="factoryName">Имя объекта, фабрики полотен.</param>
		private void SaveCanvas(ICanvas canvas, string factoryName)
		{
			_provider.WriteComment("Canvas", _indent);
			string objectName = "canvas";
			if (!_types.Contains("Obmevel.Report.ICanvas"))
			{
				_types.Add("Obmevel.Report.ICanvas", "Obmevel.Report.ICanvas");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.ICanvas",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddCanvas"));
			// SaveBlock writes the name, style, position, size and keep flags shared by all
			// blocks. The box properties follow with create false. A canvas writes no nested
			// content, so it does not touch the stack.
			SaveBlock(canvas, objectName);
			if (canvas.Spacings != null)
				SaveSpacings(objectName, "Spacings", canvas.Spacings, false);
			if (canvas.Borders != null)
				SaveBorders(objectName, "Borders", canvas.Borders, false);
			if (canvas.Paddings != null)
				SavePaddings(objectName, "Paddings", canvas.Paddings, false);
			if (canvas.Background != null)
				SaveBackground(objectName, "Background", canvas.Background, false);
		}

		/// <summary>
		/// Формирует информацию о тексте.
		/// </summary>
		/// <param name="text">Текст.</param>
		/// <param name="factoryName">Имя объекта, фабрики текстов.</param>
		private void SaveText(Obmevel.Report.Text.IText text, string factoryName)
		{
			_provider.WriteComment("Text", _indent);
			string objectName = "text";
			if (!_types.Contains("Obmevel.Report.Text.IText"))
			{
				_types.Add("Obmevel.Report.Text.IText", "Obmevel.Report.Text.IText");
				_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Text.IText",
					objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddText"));
			// Only a framed text pushes its variable. SaveTextFrame writes the frame's content,
			// which can contain further texts that reassign text, so the variable is restored from
			// the stack before the body and popped at the very end.
			if (text.Frame != null)
				_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(text, objectName);
			// A heading level sets Heading and also registers the text with the report's
			// HeadingManager at the matching number: H1 gives 1, through H9, which gives 9. Other
			// values do neither.
			switch (text.Heading)
			{
				case TextHeading.H1:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H1");
					SaveTextHeading(1, objectName);
					break;
				case TextHeading.H2:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H2");
					SaveTextHeading(2, objectName);
					break;
				case TextHeading.H3:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H3");
					SaveTextHeading(3, objectName);
					break;
				case TextHeading.H4:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H4");
					SaveTextHeading(4, objectName);
					break;
				case TextHeading.H5:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H5");
					SaveTextHeading(5, objectName);
					break;
				case TextHeading.H6:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H6");
					SaveTextHeading(6, objectName);
					break;
				case TextHeading.H7:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H7");
					SaveTextHeading(7, objectName);
					break;
				case TextHeading.H8:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H8");
					SaveTextHeading(8, objectName);
					break;
				case TextHeading.H9:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Heading"),
						"Obmevel.Report.TextHeading.H9");
					SaveTextHeading(9, objectName);
					break;
			}
			// Caption is always written.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Caption"),
				_provider.FormatValue(text.Caption));
			// Only the Center, Right and Justify alignments are written.
			switch (text.Alignment)
			{
				case TextAlignment.Center:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.TextAlignment.Center");
					break;
				case TextAlignment.Right:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.TextAlignment.Right");
					break;
				case TextAlignment.Justify:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.TextAlignment.Justify");
					break;
			}
			// A zero interval is omitted.
			if (text.Interval != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Interval"),
					_provider.FormatValue(text.Interval));
			if (text.Spacings != null)
				SaveSpacings(objectName, "Spacings", text.Spacings, false);
			if (text.Borders != null)
				SaveBorders(objectName, "Borders", text.Borders, false);
			if (text.Paddings != null)
				SavePaddings(objectName, "Paddings", text.Paddings, false);
			if (text.Background != null)
				SaveBackground(objectName, "Background", text.Background, false);
			// Text indents use the text-specific First, Left and Right form, not the four-sided
			// SaveIndents.
			if (text.Indents != null)
				SaveTextIndents(objectName, text.Indents);
			if (text.Frame != null)
			{
				SaveTextFrame(objectName, text.Frame);
				// Restores text to this object after the frame's content may have reassigned it.
				// The line numbering and body below then apply to the right text.
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Text.IText",
					_provider.FormatMethod("stack", "Peek")));
			}
			if (text.FirstLetter != null)
				SaveTextFirstLetter(objectName, text.FirstLetter);
			// A top-level text (no Parent) writes its own line numbering only when the section's
			// numbering is hidden. A nested text always writes it when present.
			if (text.LineNumbering != null)
			{
				if (text.Parent == null)
				{
					if (!text.Section.LineNumbering.Visible)
						SaveTextLineNumbering(objectName, text.LineNumbering);
				}
				else
					SaveTextLineNumbering(objectName, text.LineNumbering);
			}
			// The body is written last, so targets appended there set their Text to the text
			// variable while it still names this object.
			SaveTextBody(objectName, text);
			if (text.Frame != null)
				_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}
		
		/// <summary>
		/// Формирует заголовок.
		/// </summary>
		/// <param name="level">Уровень заголовка.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveTextHeading(int level, string objectName)
		{
			string factoryName = _provider.FormatProperty("report", "HeadingManager");
			// The level is written as a plain integer literal followed by the text variable name.
			// Example: level 3 on text passes 3 and text.
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "AddHeading",
				_provider.FormatParameters(new string[] { level.ToString(), objectName })));
		}

		/// <summary>
		/// Формирует отступы.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="indents">Отступы.</param>
		private void SaveTextIndents(string objectName, Obmevel.Report.Text.IIndents indents)
		{
			if (indents == null)
				return;
			// When First, Left and Right are all zero there is nothing to write.
			if (indents.First == 0.0f && indents.Left == 0.0f && indents.Right == 0.0f)
				return;
			objectName = _provider.FormatProperty(objectName, "Indents");
			// Example: First, Left and Right all 5 give the single argument 5. Otherwise the array
			// keeps First, Left, Right order.
			if (indents.First == indents.Left && indents.First == indents.Right)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Text.Indents",
					_provider.FormatValue(indents.First)));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Text.Indents",
					_provider.FormatValue(new float[] { indents.First, indents.Left, indents.Right })));
			}
		}

		/// <summary>
		/// Формирует информацию о нумерации строк.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="ln">Нумерация строк.</param>
		private void SaveTextLineNumbering(string objectName, Obmevel.Report.Text.ILineNumbering ln)
		{
			if (ln == null)
				return;
			objectName = _provider.FormatProperty(objectName, "LineNumbering");
			// A fresh LineNumbering object is always constructed. Only non-default fields are then
			// set: First other than 1, non-zero offsets and a non-default style.
			_provider.WriteStatement(objectName,
				_provider.FormatConstructor("Obmevel.Report.Text.LineNumbering"));
			if (ln.First != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "First"),
					_provider.FormatValue(ln.First));
			if (ln.OffsetX != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetX"),
					_provider.FormatValue(ln.OffsetX));
			if (ln.OffsetY != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetY"),
					_provider.FormatValue(ln.OffsetY));
			if (ln.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, ln.Style));
		}

		/// <summary>
		/// Формирует информацию о фрейме.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="frame">Фрейм.</param>
		private void SaveTextFrame(string objectName, Obmevel.Report.Text.IFrame frame)
		{
			if (frame == null)
				return;
			objectName = _provider.FormatProperty(objectName, "Frame");
			// A new Frame is constructed before its properties are set, so a width or height of
			// zero leaves that value as the constructor set it.
			_provider.WriteStatement(objectName,
				_provider.FormatConstructor("Obmevel.Report.Text.Frame"));
			if (frame.Width != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
					_provider.FormatValue(frame.Width));
			if (frame.Height != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(frame.Height));
			// Only right alignment is written.
			switch (frame.Alignment)
			{
				case Obmevel.Report.FrameAlignment.Right:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.FrameAlignment.Right");
					break;
			}
			// Frame content goes through the element writer with the Frame property as factory. A
			// text inside it reuses the text variable, which SaveText restores afterwards.
			SaveElementCollection(frame.Content, objectName, null);
		}

		/// <summary>
		/// Формирует информацию о первой букве.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="fl">Первая буква.</param>
		private void SaveTextFirstLetter(string objectName, Obmevel.Report.Text.IFirstLetter fl)
		{
			if (fl == null)
				return;
			objectName = _provider.FormatProperty(objectName, "FirstLetter");
			_provider.WriteStatement(objectName,
				_provider.FormatConstructor("Obmevel.Report.Text.FirstLetter"));
			if (fl.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, fl.Style));
			// The four-sided SaveIndents is used here, with create false.
			if (fl.Indents != null)
				SaveIndents(objectName, "Indents", fl.Indents, false);
		}

		/// <summary>
		/// Формирует тело текста.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="text">Текст.</param>
		private void SaveTextBody(string objectName, Obmevel.Report.Text.IText text)
		{
			// Walks the text's atoms once. Runs of characters that share one style and one
			// hyperlink are merged into single AddContent calls, and every other atom kind is
			// written as its own call.
			IAtomCollection atoms = text.Atoms;
			IAtom atom = null;
			// style tracks the style of the current run. It starts at the text's own style, for
			// which no style argument is ever written.
			IStyle style = text.Style;
			Obmevel.Report.Text.IHyperlink hyperlink = null;
			// styleName and hyperlinkName are the arguments passed with the current run. A null
			// value means that argument is left out of the call.
			string styleName = null;
			string hyperlinkName = null;
			// Collects consecutive character atoms until a flush point: a non-character atom, a
			// hyperlink change, a style change or the end of the walk.
			StringBuffer charBuffer = new StringBuffer(50);
			int size = atoms.Size;
			// A single trailing newline character is excluded from the walk, and AddEOP after the
			// loop ends the paragraph instead. Example: atoms a, b and newline give size 2 and one
			// AddContent of ab.
			if (size > 0)
			{
				atom = atoms[size - 1];
				if (atom.Type == AtomType.Char)
				{
					if (((ICharAtom)atom).Char == '\n')
						size--;
				}
			}
			for (int i = 0; i < size; i++)
			{
				atom = atoms[i];
				bool newHyperlink = false;
				IStyle actualStyle = null;
				Obmevel.Report.Text.IHyperlink actualHyperlink = null;
				// First pass over the atom: read the style and hyperlink it carries. An image atom
				// keeps the current run style, so it never causes a style change by itself.
				switch (atom.Type)
				{
					case AtomType.Char:
						ICharAtom charAtom = (ICharAtom)atom;
						actualStyle = charAtom.Style;
						actualHyperlink = charAtom.Hyperlink;
						break;
					case AtomType.MergeCode:
						IMergeCodeAtom mergeCodeAtom = (IMergeCodeAtom)atom;
						actualStyle = mergeCodeAtom.Style;
						actualHyperlink = mergeCodeAtom.Hyperlink;
						break;
					case AtomType.DateTime:
						IDateTimeAtom dateTimeAtom = (IDateTimeAtom)atom;
						actualStyle = dateTimeAtom.Style;
						actualHyperlink = dateTimeAtom.Hyperlink;
						break;
					case AtomType.PageNumber:
						IPageNumberAtom pageNumberAtom = (IPageNumberAtom)atom;
						actualStyle = pageNumberAtom.Style;
						actualHyperlink = pageNumberAtom.Hyperlink;
						break;
					case AtomType.Leader:
						ILeaderAtom leaderAtom = (ILeaderAtom)atom;
						actualStyle = leaderAtom.Style;
						actualHyperlink = leaderAtom.Hyperlink;
						break;
					case AtomType.Image:
						IImageAtom imageAtom = (IImageAtom)atom;
						actualStyle = style;
						actualHyperlink = imageAtom.Hyperlink;
						break;
				}
				// Any non-character atom ends the current character run. The pending text is
				// written first, so it keeps its place before the atom.
				if (atom.Type != AtomType.Char)
				{
					if (charBuffer.Size > 0)
					{
						SaveTextContent(objectName, charBuffer.ToString(),
							styleName, hyperlinkName);
						charBuffer.Clear();
					}
				}
				// Hyperlinks are compared by reference. On a change, the pending run is flushed
				// with the old hyperlink, and a new Hyperlink object is constructed into the
				// shared hyperlink variable when the new link is not null.
				if (hyperlink != actualHyperlink)
				{
					if (charBuffer.Size > 0)
					{
						SaveTextContent(objectName, charBuffer.ToString(),
							styleName, hyperlinkName);
						charBuffer.Clear();
					}
					hyperlink = actualHyperlink;
					// Reset before the null test, so leaving a hyperlink makes later content go
					// out with no hyperlink argument.
					hyperlinkName = null;
					if (hyperlink != null)
					{
						hyperlinkName = "hyperlink";
						if (!_types.Contains("Obmevel.Report.Text.IHyperlink"))
						{
							_types.Add("Obmevel.Report.Text.IHyperlink",
								"Obmevel.Report.Text.IHyperlink");
							_provider.WriteStatement(_provider.FormatObject(
								"Obmevel.Report.Text.IHyperlink", hyperlinkName),
								_provider.FormatNull());
						}
						// A new object is built on every change, even when the same hyperlink
						// returns after a gap, because the shared variable is overwritten each
						// time.
						_provider.WriteStatement(hyperlinkName,
							_provider.FormatConstructor("Obmevel.Report.Text.Hyperlink"));
						_provider.WriteStatement(_provider.FormatProperty(hyperlinkName, "HRef"),
							_provider.FormatValue(hyperlink.HRef));
						_provider.WriteStatement(_provider.FormatProperty(hyperlinkName, "Target"),
							_provider.FormatValue(hyperlink.Target));
					}
					// Forces the style check below to run again, recomputing styleName for the new
					// run even when the style itself is unchanged.
					newHyperlink = true;
				}
				// Image atoms skip the style update. The image call below takes no style argument
				// at all.
				if (atom.Type != AtomType.Image)
				{
					// A style change, or any hyperlink change, flushes the pending characters
					// under the old style name before switching to the new one.
					if (newHyperlink || style != actualStyle)
					{
						if (charBuffer.Size > 0)
						{
							SaveTextContent(objectName, charBuffer.ToString(),
								styleName, hyperlinkName);
							charBuffer.Clear();
						}
						style = actualStyle;
						styleName = null;
						// The text's own style gets no name. Any other style gets its generated
						// name only when SaveStyles registered it, so an unregistered style, such
						// as the default one removed there, also yields null.
						if (style != text.Style)
						{
							if (_styleNames.Contains(style))
								styleName = (string)_styleNames[style];
						}
					}
				}
				// Second pass: buffer the character, or emit the atom, using the current styleName
				// and hyperlinkName.
				switch (atom.Type)
				{
					case AtomType.Char:
						ICharAtom charAtom = (ICharAtom)atom;
						// Characters are only buffered. They are written at the next flush.
						charBuffer.Add(charAtom.Char);
						break;
					case AtomType.MergeCode:
						IMergeCodeAtom mergeCodeAtom = (IMergeCodeAtom)atom;
						// Merge codes, dates, page numbers and leaders each choose among four call
						// shapes: style and hyperlink, hyperlink only, style only, or neither. The
						// arguments always come in value, style, hyperlink order.
						if (hyperlinkName != null)
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddMergeCode",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(mergeCodeAtom.Name), styleName, hyperlinkName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddMergeCode",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(mergeCodeAtom.Name), hyperlinkName })));
							}
						}
						else
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddMergeCode",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(mergeCodeAtom.Name), styleName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddMergeCode",
									_provider.FormatValue(mergeCodeAtom.Name)));
							}
						}
						break;
					case AtomType.DateTime:
						IDateTimeAtom dateTimeAtom = (IDateTimeAtom)atom;
						if (hyperlinkName != null)
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddDateTime",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(dateTimeAtom.Format), styleName, hyperlinkName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddDateTime",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(dateTimeAtom.Format), hyperlinkName })));
							}
						}
						else
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName , "AddDateTime",
									_provider.FormatParameters(new string[] {
									_provider.FormatValue(dateTimeAtom.Format), styleName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddDateTime",
									_provider.FormatValue(dateTimeAtom.Format)));
							}
						}
						break;
					case AtomType.PageNumber:
						IPageNumberAtom pageNumberAtom = (IPageNumberAtom)atom;
						// The page-number format is written as an enumeration literal. A format
						// with no case leaves format null.
						string format = null;
						switch (pageNumberAtom.Format)
						{
							case PageNumberFormat.Decimal:
								format = "Obmevel.Report.PageNumberFormat.Decimal";
								break;
							case PageNumberFormat.SmallLetters:
								format = "Obmevel.Report.PageNumberFormat.SmallLetters";
								break;
							case PageNumberFormat.BigLetters:
								format = "Obmevel.Report.PageNumberFormat.BigLetters";
								break;
							case PageNumberFormat.SmallRoman:
								format = "Obmevel.Report.PageNumberFormat.SmallRoman";
								break;
							case PageNumberFormat.BigRoman:
								format = "Obmevel.Report.PageNumberFormat.BigRoman";
								break;
						}
						if (hyperlinkName != null)
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddPageNumber",
									_provider.FormatParameters(new string[] { format, styleName, hyperlinkName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddPageNumber",
									_provider.FormatParameters(new string[] { format, hyperlinkName })));
							}
						}
						else
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddPageNumber",
									_provider.FormatParameters(new string[] { format, styleName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddPageNumber", format));
							}
						}
						break;
					case AtomType.Leader:
						// A leader carries no value of its own, only the optional style and
						// hyperlink.
						if (hyperlinkName != null)
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddLeader",
									_provider.FormatParameters(new string[] { styleName, hyperlinkName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddLeader",
									_provider.FormatParameters(new string[] { hyperlinkName })));
							}
						}
						else
						{
							if (styleName != null)
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddLeader",
									_provider.FormatParameters(new string[] { styleName })));
							}
							else
							{
								_provider.WriteStatement(_provider.FormatMethod(objectName, "AddLeader"));
							}
						}
						break;
					case AtomType.Image:
						IImageAtom imageAtom = (IImageAtom)atom;
						if (charBuffer.Size > 0)
						{
							SaveTextContent(objectName, charBuffer.ToString(),
								styleName, hyperlinkName);
							charBuffer.Clear();
						}
						// The bitmap is saved once per image object and referred to by its img
						// variable. The alignment literal stays null for values other than Top,
						// Middle and Bottom.
						string imageName = SaveImage(imageAtom.InternalImage);
						string alignment = null;
						switch (imageAtom.Alignment)
						{
							case ImageAlignment.Top:
								alignment = "Obmevel.Report.ImageAlignment.Top";
								break;
							case ImageAlignment.Middle:
								alignment = "Obmevel.Report.ImageAlignment.Middle";
								break;
							case ImageAlignment.Bottom:
								alignment = "Obmevel.Report.ImageAlignment.Bottom";
								break;
						}
						// Image content always passes five arguments: image, width, height,
						// alignment and hyperlink. A null literal stands in for a missing
						// hyperlink rather than a shorter overload being used.
						_provider.WriteStatement(_provider.FormatMethod(objectName, "AddContent",
							_provider.FormatParameters(new string[]
							{
								imageName, _provider.FormatValue(imageAtom.Width),
								_provider.FormatValue(imageAtom.Height), alignment,
								hyperlinkName != null ? hyperlinkName : _provider.FormatNull()
							})));
						break;
				}
			}
			// Writes the last character run, then closes the paragraph with AddEOP.
			if (charBuffer.Size > 0)
			{
				SaveTextContent(objectName, charBuffer.ToString(), styleName, hyperlinkName);
				charBuffer.Clear();
			}
			_provider.WriteStatement(_provider.FormatMethod(objectName, "AddEOP"));
			// Targets that the report's TargetManager associates with this text are recreated
			// after the body. They all share the target variable, which is declared once per run.
			ITargetCollection targets = _report.TargetManager.GetTargets(text);
			string factoryName = _provider.FormatProperty("report", "TargetManager");
			for (int i = 0, imax = targets.Size; i < imax; i++)
			{
				ITarget target = targets[i];
				string targetName = "target";
				if (!_types.Contains("Obmevel.Report.Target.ITarget"))
				{
					_types.Add("Obmevel.Report.Target.ITarget", "Obmevel.Report.Target.ITarget");
					_provider.WriteStatement(_provider.FormatObject("Obmevel.Report.Target.ITarget",
						targetName), _provider.FormatNull());
				}
				_provider.WriteStatement(targetName, _provider.FormatMethod(factoryName, "AddTarget"));
				_provider.WriteStatement(_provider.FormatProperty(targetName, "Name"),
					_provider.FormatValue(target.Name));
				_provider.WriteStatement(_provider.FormatProperty(targetName, "Caption"),
					_provider.FormatValue(target.Caption));
				if (target.AddToIndex)
					_provider.WriteStatement(_provider.FormatProperty(targetName, "AddToIndex"),
						_provider.FormatValue(true));
				// The target's Text is set to the text variable name itself, which links the two
				// objects in the generated code.
				_provider.WriteStatement(_provider.FormatProperty(targetName, "Text"),
					objectName);
				// Negative positions are written as 0. Example: position -1 writes Position = 0,
				// and position 7 writes 7.
				if (target.Position < 0)
				{
					_provider.WriteStatement(_provider.FormatProperty(targetName, "Position"),
						_provider.FormatValue(0));
				}
				else
				{
					_provider.WriteStatement(_provider.FormatProperty(targetName, "Position"),
						_provider.FormatValue(target.Position));
				}
			}
		}

		/// <summary>
		/// Формирует описание текстового содержимого.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="content">Содержимое.</param>
		/// <param name="styleName">Имя стиля.</param>
		/// <param name="hyperlinkName">Имя гиперссылки.</param>
		private void SaveTextContent(string objectName, string content,
			string styleName, string hyperlinkName)
		{
			// The raw characters pass through the provider's EscapeString before FormatValue, the
			// same order used for every free-text value in this class.
			content = _provider.FormatValue(_provider.EscapeString(content));
			// Four call shapes, matching the atom writers: content with style and hyperlink, with
			// hyperlink only, with style only, or content alone.
			if (hyperlinkName != null)
			{
				if (styleName != null)
				{
					_provider.WriteStatement(_provider.FormatMethod(objectName, "AddContent",
						_provider.FormatParameters(new string[] { content, styleName, hyperlinkName })));
				}
				else
				{
					_provider.WriteStatement(_provider.FormatMethod(objectName, "AddContent",
						_provider.FormatParameters(new string[] { content, hyperlinkName })));
				}
			}
			else
			{
				if (styleName != null)
				{
					_provider.WriteStatement(_provider.FormatMethod(objectName, "AddContent",
						_provider.FormatParameters(new string[] { content, styleName })));
				}
				else
				{
					_provider.WriteStatement(_provider.FormatMethod(objectName, "AddContent", content));
				}
			}
		}

		/// <summary>
		/// Формирует описание образца.
		/// </summary>
		/// <param name="image">Образец.</param>
		private string SaveImage(System.Drawing.Image image)
		{
			// Returns the img variable that names a loaded copy of the bitmap, or null for a null
			// image, in which case nothing is written.
			string name = null;
			if (image != null)
			{
				// A bitmap already saved in this run reuses its variable. The lookup is keyed by
				// the image object, so two distinct objects with equal pixels are saved twice.
				if (!_nativeImages.Contains(image))
				{
					string path = "image";
					// Without a provider path, files get bare names such as image1.png and resolve
					// against the process working directory. With a path, the folder is created if
					// needed and files go inside it.
					if (_provider.GetPath() != null)
					{
						path = _provider.GetPath();
						if (!Directory.Exists(path))
							Directory.CreateDirectory(path);
						path += Path.DirectorySeparatorChar + "image";
					}
					// The extension follows the image's RawFormat and defaults to .bmp for
					// anything that is not JPEG, GIF, TIFF or PNG.
					string ext = ".bmp";
					if (image.RawFormat.Equals(ImageFormat.Jpeg))
						ext = ".jpg";
					if (image.RawFormat.Equals(ImageFormat.Gif))
						ext = ".gif";
					if (image.RawFormat.Equals(ImageFormat.Tiff))
						ext = ".tiff";
					if (image.RawFormat.Equals(ImageFormat.Png))
						ext = ".png";
					string fileName;
					// The file index starts one past the number of bitmaps saved so far and climbs
					// past any existing file, so older files are never overwritten. Example: with
					// no bitmaps saved yet and image1.png present, a PNG goes to image2.png.
					int index = _indexes[6] + 1;
					fileName = path + index + ext;
					while (File.Exists(fileName))
					{
						index++;
						fileName = path + index + ext;
					}
					image.Save(fileName);
					// The variable counter advances by exactly one, so variable and file numbers
					// can differ. In the example above, the variable is img1 while the file is
					// image2.png.
					name = "img" + ++_indexes[6];
					_nativeImages.Add(image, name);
					// The output loads the saved file back with Image.FromFile, using the escaped
					// path that was just written.
					_provider.WriteStatement(
						_provider.FormatObject("System.Drawing.Image", name),
						_provider.FormatMethod("System.Drawing.Image", "FromFile",
							_provider.FormatValue(_provider.EscapeString(fileName))));
				}
				else
					name = (string)_nativeImages[image];
			}
			return name;
		}

		/// <summary>
		/// Формирует информацию об образце в блоке.
		/// </summary>
		/// <param name="image">Образец.</param>
		/// <param name="factoryName">Имя объекта, фабрики образцов.</param>
		private void SaveImage(IImage image, string factoryName)
		{
			_provider.WriteComment("Image", _indent);
			// All image blocks share the variable image. Resource images use numbered names such
			// as image1, so the two never clash.
			string objectName = "image";
			if (!_types.Contains("Obmevel.Report.IImage"))
			{
				_types.Add("Obmevel.Report.IImage", "Obmevel.Report.IImage");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.IImage", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddImage"));
			// An external Source is preferred. Only when Source is null is the in-memory bitmap
			// saved to disk and assigned to InternalImage.
			if (image.Source != null)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Source"),
					_provider.FormatValue(_provider.EscapeString(image.Source)));
			}
			else
			{
				string imageName = SaveImage(image.InternalImage);
				_provider.WriteStatement(_provider.FormatProperty(objectName, "InternalImage"), imageName);
			}
			SaveBlock(image, objectName);
			// Transparent means no transparent color, and an alpha of 1 means fully opaque, so
			// both are skipped.
			if (image.TransparentColor != Color.Transparent)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "TransparentColor"),
					_provider.FormatValue(image.TransparentColor));
			if (image.Alpha != 1.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Alpha"),
					_provider.FormatValue(image.Alpha));
			if (image.KeepRatio)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepRatio"),
					_provider.FormatValue(true));
			if (image.Duplicate)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Duplicate"),
					_provider.FormatValue(true));
			if (image.Spacings != null)
				SaveSpacings(objectName, "Spacings", image.Spacings, false);
			if (image.Borders != null)
				SaveBorders(objectName, "Borders", image.Borders, false);
			if (image.Paddings != null)
				SavePaddings(objectName, "Paddings", image.Paddings, false);
			if (image.Background != null)
				SaveBackground(objectName, "Background", image.Background, false);
			// The converter, compressor and rasterizer helpers each return early when their part
			// is absent.
			SaveImageConverter(objectName, image.Converter);
			SaveImageCompressor(objectName, image.Compressor);
			SaveImageRasterizer(objectName, image.Rasterizer);
		}

		/// <summary>
		/// Формирует описание преобразователя.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="converter">Преобразователь.</param>
		private void SaveImageConverter(string objectName, Obmevel.Drawing.Imaging.Converters.IConverter converter)
		{
			if (converter == null)
				return;
			// Only the three converter types are written. The black-and-white converter also
			// passes its Level, read through a cast to BWConverter.
			switch (converter.Type)
			{
				case Obmevel.Drawing.Imaging.Converters.ConverterType.RGB:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Converter"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Converters.RGBConverter"));
					break;
				case Obmevel.Drawing.Imaging.Converters.ConverterType.Grey:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Converter"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Converters.GreyConverter"));
					break;
				case Obmevel.Drawing.Imaging.Converters.ConverterType.BW:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Converter"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Converters.BWConverter",
						_provider.FormatValue(((Obmevel.Drawing.Imaging.Converters.BWConverter)converter).Level)));
					break;
			}
		}

		/// <summary>
		/// Формирует описание компрессора.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="compressor">Компрессор.</param>
		private void SaveImageCompressor(string objectName, Obmevel.Drawing.Imaging.Compressors.ICompressor compressor)
		{
			if (compressor == null)
				return;
			// Flate and CCITT take no arguments. JPEG passes its Quality, read through a cast.
			switch (compressor.Type)
			{
				case Obmevel.Drawing.Imaging.Compressors.CompressorType.Flate:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Compressor"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Compressors.FlateCompressor"));
					break;
				case Obmevel.Drawing.Imaging.Compressors.CompressorType.JPEG:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Compressor"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Compressors.JPEGCompressor",
						_provider.FormatValue(((Obmevel.Drawing.Imaging.Compressors.JPEGCompressor)compressor).Quality)));
					break;
				case Obmevel.Drawing.Imaging.Compressors.CompressorType.CCITT:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Compressor"),
						_provider.FormatConstructor("Obmevel.Drawing.Imaging.Compressors.CCITTCompressor"));
					break;
			}
		}

		/// <summary>
		/// Формирует описание растеризатора.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="rasterizer">Растеризатор.</param>
		private void SaveImageRasterizer(string objectName, Obmevel.Drawing.Imaging.Rasterizers.IRasterizer rasterizer)
		{
			if (rasterizer == null)
				return;
			// Only a WMFRasterizer is written. Any other rasterizer type produces nothing.
			if (rasterizer is WMFRasterizer)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Rasterizer"),
					_provider.FormatConstructor("Obmevel.Drawing.Imaging.Rasterizers.WMFRasterizer"));
			}
		}

		/// <summary>
		/// Формирует информацию о группе.
		/// </summary>
		/// <param name="group">Группа.</param>
		/// <param name="factoryName">Имя объекта, фабрики групп.</param>
		private void SaveGroup(IGroup group, string factoryName)
		{
			_provider.WriteComment("Group", _indent);
			string objectName = "group";
			if (!_types.Contains("Obmevel.Report.IGroup"))
			{
				_types.Add("Obmevel.Report.IGroup", "Obmevel.Report.IGroup");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.IGroup", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddGroup"));
			// Pushed so that the group variable can be restored after nested content. The matching
			// Pop is the last statement of this method.
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(group, objectName);
			// Layout is written only for horizontal, and the alignments only for the values their
			// helpers list.
			SaveLayout(objectName, group.Layout);
			SaveHorizontalAlignment(objectName, group.HorizontalAlignment);
			SaveVerticalAlignment(objectName, group.VerticalAlignment);
			if (group.Spacings != null)
				SaveSpacings(objectName, "Spacings", group.Spacings, false);
			if (group.Borders != null)
				SaveBorders(objectName, "Borders", group.Borders, false);
			if (group.Paddings != null)
				SavePaddings(objectName, "Paddings", group.Paddings, false);
			if (group.Background != null)
				SaveBackground(objectName, "Background", group.Background, false);
			// The factory type lets the block collection restore "group" from the stack after
			// nested containers.
			SaveBlockCollection(group.Content, objectName, "Obmevel.Report.IGroup");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о полосе.
		/// </summary>
		/// <param name="band">Полоса.</param>
		/// <param name="factoryName">Имя объекта, фабрики полос.</param>
		private void SaveBand(Obmevel.Report.Band.IBand band, string factoryName)
		{
			_provider.WriteComment("Band", _indent);
			string objectName = "band";
			if (!_types.Contains("Obmevel.Report.Band.IBand"))
			{
				_types.Add("Obmevel.Report.Band.IBand", "Obmevel.Report.Band.IBand");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Band.IBand", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddBand"));
			// Pushed before any nested writer runs. Every path through the method ends with the
			// matching Pop.
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(band, objectName);
			SaveHorizontalAlignment(objectName, band.HorizontalAlignment);
			SaveVerticalAlignment(objectName, band.VerticalAlignment);
			if (band.Spacings != null)
				SaveSpacings(objectName, "Spacings", band.Spacings, false);
			if (band.Borders != null)
				SaveBorders(objectName, "Borders", band.Borders, false);
			if (band.Paddings != null)
				SavePaddings(objectName, "Paddings", band.Paddings, false);
			if (band.Background != null)
				SaveBackground(objectName, "Background", band.Background, false);
			_indent++;
			// Header and footer are written only when they hold content. After each one, band is
			// reassigned from the stack top, because the header's or footer's blocks may contain
			// another band.
			if (band.Header.Content.Size > 0)
			{
				SaveBandHeader(band.Header, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Band.IBand",
					_provider.FormatMethod("stack", "Peek")));
			}
			if (band.Footer.Content.Size > 0)
			{
				SaveBandFooter(band.Footer, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Band.IBand",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			// The band's own blocks follow its header and footer, with the band type passed so
			// band is restored after nested containers.
			SaveBlockCollection(band.Content, objectName, "Obmevel.Report.Band.IBand");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о заголовке полос.
		/// </summary>
		/// <param name="header">Заголовок.</param>
		/// <param name="factoryName">Имя объекта, фабрики заголовков полос.</param>
		private void SaveBandHeader(Obmevel.Report.Band.IHeader header, string factoryName)
		{
			_provider.WriteComment("Band header", _indent);
			string objectName = "bandHeader";
			if (!_types.Contains("Obmevel.Report.Band.IHeader"))
			{
				_types.Add("Obmevel.Report.Band.IHeader", "Obmevel.Report.Band.IHeader");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Band.IHeader", objectName), _provider.FormatNull());
			}
			// The header is not added but read from the band's Header property, so the generated
			// code configures the existing object.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Header"));
			// Pushed so that bandHeader survives nested bands, which write their own header into
			// the same variable.
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(header, objectName);
			SaveLayout(objectName, header.Layout);
			// Repeat is written only when true.
			if (header.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			SaveHorizontalAlignment(objectName, header.HorizontalAlignment);
			SaveVerticalAlignment(objectName, header.VerticalAlignment);
			if (header.Spacings != null)
				SaveSpacings(objectName, "Spacings", header.Spacings, false);
			if (header.Borders != null)
				SaveBorders(objectName, "Borders", header.Borders, false);
			if (header.Paddings != null)
				SavePaddings(objectName, "Paddings", header.Paddings, false);
			if (header.Background != null)
				SaveBackground(objectName, "Background", header.Background, false);
			SaveBlockCollection(header.Content, objectName, "Obmevel.Report.Band.IHeader");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о подвале полос.
		/// </summary>
		/// <param name="footer">Подвал.</param>
		/// <param name="factoryName">Имя объекта, фабрики подвалов полос.</param>
		private void SaveBandFooter(Obmevel.Report.Band.IFooter footer, string factoryName)
		{
			_provider.WriteComment("Band footer", _indent);
			string objectName = "bandFooter";
			if (!_types.Contains("Obmevel.Report.Band.IFooter"))
			{
				_types.Add("Obmevel.Report.Band.IFooter", "Obmevel.Report.Band.IFooter");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Band.IFooter", objectName), _provider.FormatNull());
			}
			// Read from the band's Footer property, mirroring SaveBandHeader with the bandFooter
			// variable.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Footer"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(footer, objectName);
			SaveLayout(objectName, footer.Layout);
			if (footer.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			SaveHorizontalAlignment(objectName, footer.HorizontalAlignment);
			SaveVerticalAlignment(objectName, footer.VerticalAlignment);
			if (footer.Spacings != null)
				SaveSpacings(objectName, "Spacings", footer.Spacings, false);
			if (footer.Borders != null)
				SaveBorders(objectName, "Borders", footer.Borders, false);
			if (footer.Paddings != null)
				SavePaddings(objectName, "Paddings", footer.Paddings, false);
			if (footer.Background != null)
				SaveBackground(objectName, "Background", footer.Background, false);
			SaveBlockCollection(footer.Content, objectName, "Obmevel.Report.Band.IFooter");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о потоке.
		/// </summary>
		/// <param name="flow">Поток.</param>
		/// <param name="factoryName">Имя объекта, фабрики потоков.</param>
		private void SaveFlow(Obmevel.Report.Flow.IFlow flow, string factoryName)
		{
			_provider.WriteComment("Flow", _indent);
			string objectName = "flow";
			if (!_types.Contains("Obmevel.Report.Flow.IFlow"))
			{
				_types.Add("Obmevel.Report.Flow.IFlow", "Obmevel.Report.Flow.IFlow");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Flow.IFlow", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddFlow"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(flow, objectName);
			SaveHorizontalAlignment(objectName, flow.HorizontalAlignment);
			SaveVerticalAlignment(objectName, flow.VerticalAlignment);
			if (flow.Spacings != null)
				SaveSpacings(objectName, "Spacings", flow.Spacings, false);
			if (flow.Borders != null)
				SaveBorders(objectName, "Borders", flow.Borders, false);
			if (flow.Paddings != null)
				SavePaddings(objectName, "Paddings", flow.Paddings, false);
			if (flow.Background != null)
				SaveBackground(objectName, "Background", flow.Background, false);
			// Column defaults are written on the flow. Each column below writes its own setting
			// only when its object differs from these defaults by reference.
			if (flow.ColumnSpacings != null)
				SaveSpacings(objectName, "ColumnSpacings", flow.ColumnSpacings, false);
			if (flow.ColumnBorders != null)
				SaveBorders(objectName, "ColumnBorders", flow.ColumnBorders, false);
			if (flow.ColumnPaddings != null)
				SavePaddings(objectName, "ColumnPaddings", flow.ColumnPaddings, false);
			if (flow.ColumnBackground != null)
				SaveBackground(objectName, "ColumnBackground", flow.ColumnBackground, false);
			_indent++;
			Obmevel.Report.Flow.IColumnCollection columns = flow.Columns;
			// Columns carry settings but no content, so no stack restore follows them.
			for (int i = 0, imax = columns.Size; i < imax; i++)
				SaveFlowColumn(columns[i], objectName);
			_indent--;
			// Flow content may include column and row breaks, which are handled by the default
			// branch of SaveBlockCollection.
			SaveBlockCollection(flow.Content, objectName, "Obmevel.Report.Flow.IFlow");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о колонке потока.
		/// </summary>
		/// <param name="column">Колонка потока.</param>
		/// <param name="factoryName">Имя объекта, фабрики колонок потока.</param>
		private void SaveFlowColumn(Obmevel.Report.Flow.IColumn column, string factoryName)
		{
			// The owning flow supplies the defaults that this column is compared against.
			IFlow flow = column.Flow;
			_provider.WriteComment("Flow column", _indent);
			string objectName = "flowColumn";
			if (!_types.Contains("Obmevel.Report.Flow.IColumn"))
			{
				_types.Add("Obmevel.Report.Flow.IColumn", "Obmevel.Report.Flow.IColumn");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Flow.IColumn", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddColumn"));
			// A fixed-width column writes Width, when non-zero, and WidthIsFixed. A proportional
			// column writes WidthPercentage only when it is not 100. Example: 50 percent writes
			// 50, and 100 writes nothing.
			if (column.WidthIsFixed)
			{
				if (column.Width != 0.0f)
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
						_provider.FormatValue(column.Width));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthIsFixed"),
					_provider.FormatValue(true));
			}
			else if (column.WidthPercentage != 100.0f)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthPercentage"),
					_provider.FormatValue(column.WidthPercentage));
			}
			SaveHorizontalAlignment(objectName, column.HorizontalAlignment);
			SaveVerticalAlignment(objectName, column.VerticalAlignment);
			// Compared by reference with the flow's column defaults. A differing object is written
			// with create true, so even null or all-zero values are stated.
			if (column.Spacings != flow.ColumnSpacings)
				SaveSpacings(objectName, "Spacings", column.Spacings, true);
			if (column.Borders != flow.ColumnBorders)
				SaveBorders(objectName, "Borders", column.Borders, true);
			if (column.Paddings != flow.ColumnPaddings)
				SavePaddings(objectName, "Paddings", column.Paddings, true);
			if (column.Background != flow.ColumnBackground)
				SaveBackground(objectName, "Background", column.Background, true);
		}

		/// <summary>
		/// Формирует информацию о разрыве колонки потока.
		/// </summary>
		/// <param name="columnBreak">Разрыв колонки потока.</param>
		/// <param name="factoryName">Имя объекта, фабрики разрывов колонки потока.</param>
		private void SaveFlowColumnBreak(Obmevel.Report.Flow.IColumnBreak columnBreak, string factoryName)
		{
			// A column break is a single argument-less call on its container.
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "AddColumnBreak"));
		}

		/// <summary>
		/// Формирует информацию о разрыве строки потока.
		/// </summary>
		/// <param name="rowBreak">Разрыв строки потока.</param>
		/// <param name="factoryName">Имя объекта, фабрики разрывов строки потока.</param>
		private void SaveFlowRowBreak(Obmevel.Report.Flow.IRowBreak rowBreak, string factoryName)
		{
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "AddRowBreak"));
		}

		/// <summary>
		/// Формирует информацию о таблице.
		/// </summary>
		/// <param name="table">Таблица.</param>
		/// <param name="factoryName">Имя объекта, фабрики таблиц.</param>
		private void SaveTable(Obmevel.Report.Table.ITable table, string factoryName)
		{
			_provider.WriteComment("Table", _indent);
			string objectName = "table";
			if (!_types.Contains("Obmevel.Report.Table.ITable"))
			{
				_types.Add("Obmevel.Report.Table.ITable", "Obmevel.Report.Table.ITable");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Table.ITable", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddTable"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(table, objectName);
			if (table.Spacings != null)
				SaveSpacings(objectName, "Spacings", table.Spacings, false);
			if (table.Borders != null)
				SaveBorders(objectName, "Borders", table.Borders, false);
			if (table.Paddings != null)
				SavePaddings(objectName, "Paddings", table.Paddings, false);
			if (table.Background != null)
				SaveBackground(objectName, "Background", table.Background, false);
			// Row spacings use the two-sided Top and Bottom writer, not the four-sided one.
			if (table.RowSpacings != null)
				SaveTableRowSpacings(objectName, "RowSpacings", table.RowSpacings, false);
			if (table.CellSpacings != null)
				SaveSpacings(objectName, "CellSpacings", table.CellSpacings, false);
			if (table.CellBorders != null)
				SaveBorders(objectName, "CellBorders", table.CellBorders, false);
			if (table.CellPaddings != null)
				SavePaddings(objectName, "CellPaddings", table.CellPaddings, false);
			if (table.CellBackground != null)
				SaveBackground(objectName, "CellBackground", table.CellBackground, false);
			_indent++;
			// Header and footer are written only when they have cells. Each is followed by
			// restoring table from the stack, since their cells may hold nested tables.
			if (table.Header.Cells.Size > 0)
			{
				SaveTableHeader(table.Header, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.ITable",
					_provider.FormatMethod("stack", "Peek")));
			}
			if (table.Footer.Cells.Size > 0)
			{
				SaveTableFooter(table.Footer, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.ITable",
					_provider.FormatMethod("stack", "Peek")));
			}
			Obmevel.Report.Table.IRowCollection rows = table.Rows;
			// Each row is followed by the same restore, because the row's cells may contain nested
			// tables that reassign table.
			for (int i = 0, imax = rows.Size; i < imax; i++)
			{
				SaveTableRow(rows[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.ITable",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует предпочтения строки таблицы.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="spacings">Предпочтения строки таблицы.</param>
		/// <param name="create">true, если предпочтения строки таблицы можно создавать
		/// с помощью простого значения.</param>
		private void SaveTableRowSpacings(string objectName, string propertyName,
			Obmevel.Report.Table.IRowSpacings spacings, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			// With create true, a null value is written as null and all zeros as an argument-less
			// RowSpacings, which overrides a parent value. With create false, both cases write
			// nothing.
			if (spacings == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			if (spacings.Top == 0.0f && spacings.Bottom == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Table.RowSpacings"));
				return;
			}
			// Example: Top 4 and Bottom 4 give RowSpacings(4), while Top 4 and Bottom 2 give the
			// array {4, 2}.
			if (spacings.Top == spacings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Table.RowSpacings",
					_provider.FormatValue(spacings.Top)));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Table.RowSpacings",
					_provider.FormatValue(new float[] { spacings.Top, spacings.Bottom })));
			}
		}

		/// <summary>
		/// Формирует информацию о верхнем колонтитуле таблицы.
		/// </summary>
		/// <param name="header">Верхний колонтитул таблицы.</param>
		/// <param name="factoryName">Имя объекта, фабрики верхних колонтитулов таблиц.</param>
		private void SaveTableHeader(Obmevel.Report.Table.IHeader header, string factoryName)
		{
			_provider.WriteComment("Table header", _indent);
			string objectName = "tableHeader";
			if (!_types.Contains("Obmevel.Report.Table.IHeader"))
			{
				_types.Add("Obmevel.Report.Table.IHeader", "Obmevel.Report.Table.IHeader");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Table.IHeader", objectName), _provider.FormatNull());
			}
			// Read from the table's Header property rather than added.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Header"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			// A fixed height writes both Height and HeightIsFixed. An automatic height writes
			// neither.
			if (header.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(header.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (header.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			if (header.Spacings != null)
				SaveTableRowSpacings(objectName, "Spacings", header.Spacings, false);
			_indent++;
			Obmevel.Report.Table.ICellCollection cells = header.Cells;
			// Each cell is added to tableHeader, which is then restored from the stack, because
			// the cell's content can contain another table whose header reuses this variable.
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveTableCell(cells[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.IHeader",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о нижнем колонтитуле таблицы.
		/// </summary>
		/// <param name="footer">Нижний колонтитул таблицы.</param>
		/// <param name="factoryName">Имя объекта, фабрики нижних колонтитулов таблиц.</param>
		private void SaveTableFooter(Obmevel.Report.Table.IFooter footer, string factoryName)
		{
			_provider.WriteComment("Table footer", _indent);
			string objectName = "tableFooter";
			if (!_types.Contains("Obmevel.Report.Table.IFooter"))
			{
				_types.Add("Obmevel.Report.Table.IFooter", "Obmevel.Report.Table.IFooter");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Table.IFooter", objectName), _provider.FormatNull());
			}
			// Mirrors SaveTableHeader, using the Footer property and the tableFooter variable.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Footer"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			if (footer.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(footer.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (footer.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			if (footer.Spacings != null)
				SaveTableRowSpacings(objectName, "Spacings", footer.Spacings, false);
			_indent++;
			Obmevel.Report.Table.ICellCollection cells = footer.Cells;
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveTableCell(cells[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.IFooter",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о строке таблицы.
		/// </summary>
		/// <param name="row">Строка таблицы.</param>
		/// <param name="factoryName">Имя объекта, фабрики строк таблиц.</param>
		private void SaveTableRow(Obmevel.Report.Table.IRow row, string factoryName)
		{
			// The owning table supplies the row-spacings default compared below.
			Obmevel.Report.Table.ITable table = row.Table;
			_provider.WriteComment("Table row", _indent);
			string objectName = "tableRow";
			if (!_types.Contains("Obmevel.Report.Table.IRow"))
			{
				_types.Add("Obmevel.Report.Table.IRow", "Obmevel.Report.Table.IRow");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Table.IRow", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddRow"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			if (row.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(row.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			// Keep flags are written only when true.
			if (row.KeepSolid)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepSolid"),
					_provider.FormatValue(true));
			if (row.KeepWithNext)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepWithNext"),
					_provider.FormatValue(true));
			// Written with create true only when the row has its own spacings object, different
			// from the table's.
			if (row.Spacings != table.RowSpacings)
				SaveTableRowSpacings(objectName, "Spacings", row.Spacings, true);
			_indent++;
			Obmevel.Report.Table.ICellCollection cells = row.Cells;
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveTableCell(cells[i], objectName);
				// tableRow is restored after each cell, since a cell may hold nested tables whose
				// rows reuse the same variable.
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Table.IRow",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о ячейке таблицы.
		/// </summary>
		/// <param name="cell">Ячейка таблицы.</param>
		/// <param name="factoryName">Имя объекта, фабрики ячеек таблиц.</param>
		private void SaveTableCell(Obmevel.Report.Table.ICell cell, string factoryName)
		{
			_provider.WriteComment("Table cell", _indent);
			// Cell box defaults come from the table, reached through the row.
			Obmevel.Report.Table.ITable table = cell.Row.Table;
			string objectName = "tableCell";
			if (!_types.Contains("Obmevel.Report.Table.ICell"))
			{
				_types.Add("Obmevel.Report.Table.ICell", "Obmevel.Report.Table.ICell");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Table.ICell", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddCell"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(cell, objectName);
			SaveHorizontalAlignment(objectName, cell.HorizontalAlignment);
			SaveVerticalAlignment(objectName, cell.VerticalAlignment);
			// Each box property is compared by reference with the table's cell default and written
			// in full when it differs.
			if (cell.Spacings != table.CellSpacings)
				SaveSpacings(objectName, "Spacings", cell.Spacings, true);
			if (cell.Borders != table.CellBorders)
				SaveBorders(objectName, "Borders", cell.Borders, true);
			if (cell.Paddings != table.CellPaddings)
				SavePaddings(objectName, "Paddings", cell.Paddings, true);
			if (cell.Background != table.CellBackground)
				SaveBackground(objectName, "Background", cell.Background, true);
			// Content is written with the cell type, so tableCell is restored after any nested
			// container.
			SaveBlockCollection(cell.Content, objectName, "Obmevel.Report.Table.ICell");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о сетке.
		/// </summary>
		/// <param name="grid">Сетка.</param>
		/// <param name="factoryName">Имя объекта, фабрики сеток.</param>
		private void SaveGrid(Obmevel.Report.Grid.IGrid grid, string factoryName)
		{
			_provider.WriteComment("Grid", _indent);
			string objectName = "grid";
			if (!_types.Contains("Obmevel.Report.Grid.IGrid"))
			{
				_types.Add("Obmevel.Report.Grid.IGrid", "Obmevel.Report.Grid.IGrid");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.IGrid", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddGrid"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(grid, objectName);
			if (grid.Spacings != null)
				SaveSpacings(objectName, "Spacings", grid.Spacings, false);
			if (grid.Borders != null)
				SaveBorders(objectName, "Borders", grid.Borders, false);
			if (grid.Paddings != null)
				SavePaddings(objectName, "Paddings", grid.Paddings, false);
			if (grid.Background != null)
				SaveBackground(objectName, "Background", grid.Background, false);
			// Grid column and row spacings use their own two-sided writers.
			if (grid.ColumnSpacings != null)
				SaveGridColumnSpacings(objectName, "ColumnSpacings", grid.ColumnSpacings, false);
			if (grid.RowSpacings != null)
				SaveGridRowSpacings(objectName, "RowSpacings", grid.RowSpacings, false);
			Obmevel.Report.Grid.IColumnCollection columns = grid.Columns;
			// Columns carry only width and spacings, so no stack restore follows them.
			for (int i = 0, imax = columns.Size; i < imax; i++)
				SaveGridColumn(columns[i], objectName);
			if (grid.CellSpacings != null)
				SaveSpacings(objectName, "CellSpacings", grid.CellSpacings, false);
			if (grid.CellBorders != null)
				SaveBorders(objectName, "CellBorders", grid.CellBorders, false);
			if (grid.CellPaddings != null)
				SavePaddings(objectName, "CellPaddings", grid.CellPaddings, false);
			if (grid.CellBackground != null)
				SaveBackground(objectName, "CellBackground", grid.CellBackground, false);
			_indent++;
			// Header, footer and rows follow the table pattern: each is written only when present
			// and is followed by restoring grid from the stack.
			if (grid.Header.Cells.Size > 0)
			{
				SaveGridHeader(grid.Header, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IGrid",
					_provider.FormatMethod("stack", "Peek")));
			}
			if (grid.Footer.Cells.Size > 0)
			{
				SaveGridFooter(grid.Footer, objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IGrid",
					_provider.FormatMethod("stack", "Peek")));
			}
			Obmevel.Report.Grid.IRowCollection rows = grid.Rows;
			for (int i = 0, imax = rows.Size; i < imax; i++)
			{
				SaveGridRow(rows[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IGrid",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует предпочтения колонки сетки.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="spacings">Предпочтения колонки сетки.</param>
		/// <param name="create">true, если предпочтения строки таблицы можно создавать
		/// с помощью простого значения.</param>
		private void SaveGridColumnSpacings(string objectName, string propertyName,
			Obmevel.Report.Grid.IColumnSpacings spacings, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (spacings == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// Example: Left 3 and Right 3 give ColumnSpacings(3), while Left 3 and Right 1 give
			// {3, 1}.
			if (spacings.Left == 0.0f && spacings.Right == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Grid.ColumnSpacings"));
				return;
			}
			if (spacings.Left == spacings.Right)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Grid.ColumnSpacings",
					_provider.FormatValue(spacings.Left)));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Grid.ColumnSpacings",
					_provider.FormatValue(new float[] { spacings.Left, spacings.Right })));
			}
		}

		/// <summary>
		/// Формирует предпочтения строки сетки.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="spacings">Предпочтения строки сетки.</param>
		/// <param name="create">true, если предпочтения строки сетки можно создавать
		/// с помощью простого значения.</param>
		private void SaveGridRowSpacings(string objectName, string propertyName,
			Obmevel.Report.Grid.IRowSpacings spacings, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (spacings == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			if (spacings.Top == 0.0f && spacings.Bottom == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Grid.RowSpacings"));
				return;
			}
			// Same shape as the column spacings, but along Top and Bottom.
			if (spacings.Top == spacings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Grid.RowSpacings",
					_provider.FormatValue(spacings.Top)));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Grid.RowSpacings",
					_provider.FormatValue(new float[] { spacings.Top, spacings.Bottom })));
			}
		}

		/// <summary>
		/// Формирует информацию о колонке сетки.
		/// </summary>
		/// <param name="column">Колонка сетки.</param>
		/// <param name="factoryName">Имя объекта, фабрики колонок сеток.</param>
		private void SaveGridColumn(Obmevel.Report.Grid.IColumn column, string factoryName)
		{
			Obmevel.Report.Grid.IGrid grid = column.Grid;
			_provider.WriteComment("Grid column", _indent);
			string objectName = "gridColumn";
			if (!_types.Contains("Obmevel.Report.Grid.IColumn"))
			{
				_types.Add("Obmevel.Report.Grid.IColumn", "Obmevel.Report.Grid.IColumn");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.IColumn", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddColumn"));
			// Width rules match flow columns: a fixed width writes Width and WidthIsFixed,
			// otherwise only a percentage other than 100 is written.
			if (column.WidthIsFixed)
			{
				if (column.Width != 0.0f)
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
						_provider.FormatValue(column.Width));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthIsFixed"),
					_provider.FormatValue(true));
			}
			else if (column.WidthPercentage != 100.0f)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthPercentage"),
					_provider.FormatValue(column.WidthPercentage));
			}
			// Only spacings are compared with the grid default. Grid columns write no borders or
			// background here.
			if (column.Spacings != grid.ColumnSpacings)
				SaveGridColumnSpacings(objectName, "Spacings", column.Spacings, true);
		}

		/// <summary>
		/// Формирует информацию о верхнем колонтитуле сетки.
		/// </summary>
		/// <param name="header">Верхний колонтитул сетки.</param>
		/// <param name="factoryName">Имя объекта, фабрики верхних колонтитулов сеток.</param>
		private void SaveGridHeader(Obmevel.Report.Grid.IHeader header, string factoryName)
		{
			_provider.WriteComment("Grid header", _indent);
			string objectName = "gridHeader";
			if (!_types.Contains("Obmevel.Report.Grid.IHeader"))
			{
				_types.Add("Obmevel.Report.Grid.IHeader", "Obmevel.Report.Grid.IHeader");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.IHeader", objectName), _provider.FormatNull());
			}
			// Read from the grid's Header property, and restored after each cell like the table
			// header.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Header"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			if (header.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(header.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (header.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			if (header.Spacings != null)
				SaveGridRowSpacings(objectName, "Spacings", header.Spacings, false);
			_indent++;
			Obmevel.Report.Grid.ICellCollection cells = header.Cells;
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveGridCell(cells[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IHeader",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о нижнем колонтитуле сетки.
		/// </summary>
		/// <param name="footer">Нижний колонтитул сетки.</param>
		/// <param name="factoryName">Имя объекта, фабрики нижних колонтитулов сеток.</param>
		private void SaveGridFooter(Obmevel.Report.Grid.IFooter footer, string factoryName)
		{
			_provider.WriteComment("Grid footer", _indent);
			string objectName = "gridFooter";
			if (!_types.Contains("Obmevel.Report.Grid.IFooter"))
			{
				_types.Add("Obmevel.Report.Grid.IFooter", "Obmevel.Report.Grid.IFooter");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.IFooter", objectName), _provider.FormatNull());
			}
			// Read from the grid's Footer property, mirroring SaveGridHeader.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Footer"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			if (footer.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(footer.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (footer.Repeat)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Repeat"),
					_provider.FormatValue(true));
			if (footer.Spacings != null)
				SaveGridRowSpacings(objectName, "Spacings", footer.Spacings, false);
			_indent++;
			Obmevel.Report.Grid.ICellCollection cells = footer.Cells;
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveGridCell(cells[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IFooter",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о строке сетки.
		/// </summary>
		/// <param name="row">Строка сетки.</param>
		/// <param name="factoryName">Имя объекта, фабрики строк сеток.</param>
		private void SaveGridRow(Obmevel.Report.Grid.IRow row, string factoryName)
		{
			Obmevel.Report.Grid.IGrid grid = row.Grid;
			_provider.WriteComment("Grid row", _indent);
			string objectName = "gridRow";
			if (!_types.Contains("Obmevel.Report.Grid.IRow"))
			{
				_types.Add("Obmevel.Report.Grid.IRow", "Obmevel.Report.Grid.IRow");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.IRow", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddRow"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			if (row.HeightIsFixed)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(row.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (row.KeepSolid)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepSolid"),
					_provider.FormatValue(true));
			if (row.KeepWithNext)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepWithNext"),
					_provider.FormatValue(true));
			// Row spacings are written, with create true, only when the row's object differs from
			// the grid's.
			if (row.Spacings != grid.RowSpacings)
				SaveGridRowSpacings(objectName, "Spacings", row.Spacings, true);
			_indent++;
			Obmevel.Report.Grid.ICellCollection cells = row.Cells;
			for (int i = 0, imax = cells.Size; i < imax; i++)
			{
				SaveGridCell(cells[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Grid.IRow",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о ячейке сетки.
		/// </summary>
		/// <param name="cell">Ячейка сетки.</param>
		/// <param name="factoryName">Имя объекта, фабрики ячеек сеток.</param>
		private void SaveGridCell(Obmevel.Report.Grid.ICell cell, string factoryName)
		{
			_provider.WriteComment("Grid cell", _indent);
			Obmevel.Report.Grid.IGrid grid = cell.Row.Grid;
			string objectName = "gridCell";
			if (!_types.Contains("Obmevel.Report.Grid.ICell"))
			{
				_types.Add("Obmevel.Report.Grid.ICell", "Obmevel.Report.Grid.ICell");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Grid.ICell", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddCell"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(cell, objectName);
			// Spans of 1 are omitted. Example: a cell covering two columns writes ColSpan = 2 and
			// no RowSpan.
			if (cell.ColSpan != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "ColSpan"),
					_provider.FormatValue(cell.ColSpan));
			if (cell.RowSpan != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "RowSpan"),
					_provider.FormatValue(cell.RowSpan));
			SaveHorizontalAlignment(objectName, cell.HorizontalAlignment);
			SaveVerticalAlignment(objectName, cell.VerticalAlignment);
			if (cell.Spacings != grid.CellSpacings)
				SaveSpacings(objectName, "Spacings", cell.Spacings, true);
			if (cell.Borders != grid.CellBorders)
				SaveBorders(objectName, "Borders", cell.Borders, true);
			if (cell.Paddings != grid.CellPaddings)
				SavePaddings(objectName, "Paddings", cell.Paddings, true);
			if (cell.Background != grid.CellBackground)
				SaveBackground(objectName, "Background", cell.Background, true);
			SaveBlockCollection(cell.Content, objectName, "Obmevel.Report.Grid.ICell");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о списке.
		/// </summary>
		/// <param name="list">Список.</param>
		/// <param name="factoryName">Имя объекта, фабрики списков.</param>
		private void SaveList(Obmevel.Report.List.IList list, string factoryName)
		{
			_provider.WriteComment("List", _indent);
			string objectName = "list";
			if (!_types.Contains("Obmevel.Report.List.IList"))
			{
				_types.Add("Obmevel.Report.List.IList", "Obmevel.Report.List.IList");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.List.IList", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddList"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(list, objectName);
			// A StartNumber of 1 and an Interval of 0 are skipped.
			if (list.StartNumber != 1)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "StartNumber"),
					_provider.FormatValue(list.StartNumber));
			if (list.Interval != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Interval"),
					_provider.FormatValue(list.Interval));
			if (list.Spacings != null)
				SaveSpacings(objectName, "Spacings", list.Spacings, false);
			if (list.Borders != null)
				SaveBorders(objectName, "Borders", list.Borders, false);
			if (list.Paddings != null)
				SavePaddings(objectName, "Paddings", list.Paddings, false);
			if (list.Background != null)
				SaveBackground(objectName, "Background", list.Background, false);
			// Item box defaults live on the list. Each item writes its own values only where its
			// objects differ.
			if (list.ItemSpacings != null)
				SaveSpacings(objectName, "ItemSpacings", list.ItemSpacings, false);
			if (list.ItemBorders != null)
				SaveBorders(objectName, "ItemBorders", list.ItemBorders, false);
			if (list.ItemPaddings != null)
				SavePaddings(objectName, "ItemPaddings", list.ItemPaddings, false);
			if (list.ItemBackground != null)
				SaveBackground(objectName, "ItemBackground", list.ItemBackground, false);
			// Bullets are written only when present.
			if (list.Bullets != null)
				SaveListBullets(objectName, list.Bullets);
			_indent++;
			IItemCollection items = list.Items;
			// list is restored from the stack after each item, because item content may hold
			// nested lists.
			for (int i = 0, imax = items.Size; i < imax; i++)
			{
				SaveListItem(items[i], objectName);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.List.IList",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию об элементах маркированного списка.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="bullets">Описание элементов маркированного списка.</param>
		private void SaveListBullets(string objectName, Obmevel.Report.List.IBullets bullets)
		{
			if (bullets == null)
				return;
			objectName = _provider.FormatProperty(objectName, "Bullets");
			// Every listed bullet type writes Type, and Custom also writes its Glyph. A value with
			// no case writes no Type.
			switch (bullets.Type)
			{
				case BulletType.WhiteCircle:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.WhiteCircle");
					break;
				case BulletType.BlackSquare:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.BlackSquare");
					break;
				case BulletType.WhiteSquare:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.WhiteSquare");
					break;
				case BulletType.Asterisk:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.Asterisk");
					break;
				case BulletType.Custom:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.Custom");
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Glyph"),
						_provider.FormatValue(bullets.Glyph));
					break;
				case BulletType.Decimal:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.Decimal");
					break;
				case BulletType.SmallLetters:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.SmallLetters");
					break;
				case BulletType.BigLetters:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.BigLetters");
					break;
				case BulletType.SmallRoman:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.SmallRoman");
					break;
				case BulletType.BigRoman:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Type"),
						"Obmevel.Report.BulletType.BigRoman");
					break;
			}
			// Style, indent and offsets follow the usual rules: the default style and zero values
			// are skipped.
			if (bullets.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, bullets.Style));
			if (bullets.Indent != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Indent"),
					_provider.FormatValue(bullets.Indent));
			if (bullets.OffsetX != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetX"),
					_provider.FormatValue(bullets.OffsetX));
			if (bullets.OffsetY != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "OffsetY"),
					_provider.FormatValue(bullets.OffsetY));
		}

		/// <summary>
		/// Формирует информацию об элементе списка.
		/// </summary>
		/// <param name="item">Элемент списка.</param>
		/// <param name="factoryName">Имя объекта, фабрики элементов списка.</param>
		private void SaveListItem(Obmevel.Report.List.IItem item, string factoryName)
		{
			_provider.WriteComment("List item", _indent);
			// The owning list supplies the item defaults compared below.
			Obmevel.Report.List.IList list = item.List;
			string objectName = "listItem";
			if (!_types.Contains("Obmevel.Report.List.IItem"))
			{
				_types.Add("Obmevel.Report.List.IItem", "Obmevel.Report.List.IItem");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.List.IItem", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddItem"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(item, objectName);
			SaveHorizontalAlignment(objectName, item.HorizontalAlignment);
			SaveVerticalAlignment(objectName, item.VerticalAlignment);
			if (item.Spacings != list.ItemSpacings)
				SaveSpacings(objectName, "Spacings", item.Spacings, true);
			if (item.Borders != list.ItemBorders)
				SaveBorders(objectName, "Borders", item.Borders, true);
			if (item.Paddings != list.ItemPaddings)
				SavePaddings(objectName, "Paddings", item.Paddings, true);
			if (item.Background != list.ItemBackground)
				SaveBackground(objectName, "Background", item.Background, true);
			SaveBlockCollection(item.Content, objectName, "Obmevel.Report.List.IItem");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о дереве.
		/// </summary>
		/// <param name="tree">Дерево.</param>
		/// <param name="factoryName">Имя объекта, фабрики деревьев.</param>
		private void SaveTree(Obmevel.Report.Tree.ITree tree, string factoryName)
		{
			_provider.WriteComment("Tree", _indent);
			string objectName = "tree";
			if (!_types.Contains("Obmevel.Report.Tree.ITree"))
			{
				_types.Add("Obmevel.Report.Tree.ITree", "Obmevel.Report.Tree.ITree");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Tree.ITree", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddTree"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(tree, objectName);
			if (tree.Spacings != null)
				SaveSpacings(objectName, "Spacings", tree.Spacings, false);
			if (tree.Borders != null)
				SaveBorders(objectName, "Borders", tree.Borders, false);
			if (tree.Paddings != null)
				SavePaddings(objectName, "Paddings", tree.Paddings, false);
			if (tree.Background != null)
				SaveBackground(objectName, "Background", tree.Background, false);
			_indent++;
			// The root node is configured in place. tree is restored from the stack afterwards,
			// because node content may hold nested trees.
			SaveTreeNode(tree.RootNode, objectName, true);
			_provider.WriteStatement(objectName,
				_provider.FormatType("Obmevel.Report.Tree.ITree",
				_provider.FormatMethod("stack", "Peek")));
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию об узле дерева.
		/// </summary>
		/// <param name="node">Узел дерева.</param>
		/// <param name="factoryName">Имя объекта, фабрики узлов дерева.</param>
		/// <param name="root">true, если узел - корневой.</param>
		private void SaveTreeNode(Obmevel.Report.Tree.INode node, string factoryName, bool root)
		{
			_provider.WriteComment("Tree node", _indent);
			string objectName = "treeNode";
			if (!_types.Contains("Obmevel.Report.Tree.INode"))
			{
				_types.Add("Obmevel.Report.Tree.INode", "Obmevel.Report.Tree.INode");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Tree.INode", objectName), _provider.FormatNull());
			}
			// The root is taken from the tree's RootNode property. Every other node is added with
			// AddNode on its parent's variable.
			if (root)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatProperty(factoryName, "RootNode"));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatMethod(factoryName, "AddNode"));
			}
			// Pushed so that treeNode can be restored after the caption and after each child, both
			// of which can reassign it.
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(node, objectName);
			if (node.Indent != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Indent"),
					_provider.FormatValue(node.Indent));
			if (node.Interval != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Interval"),
					_provider.FormatValue(node.Interval));
			if (node.Spacings != null)
				SaveSpacings(objectName, "Spacings", node.Spacings, false);
			if (node.Borders != null)
				SaveBorders(objectName, "Borders", node.Borders, false);
			if (node.Paddings != null)
				SavePaddings(objectName, "Paddings", node.Paddings, false);
			if (node.Background != null)
				SaveBackground(objectName, "Background", node.Background, false);
			// Lines are inherited: a node writes its own only when its object differs from its
			// parent's. The root compares against null, so any root lines are written.
			Obmevel.Report.Tree.ILines parentLines = null;
			if (node.ParentNode != null)
				parentLines = node.ParentNode.Lines;
			if (node.Lines != parentLines)
				SaveTreeNodeLines(objectName, node.Lines, true);
			_indent++;
			// The caption comes first, then the children, each child recursing with root false.
			SaveTreeNodeCaption(node.Caption, objectName);
			_provider.WriteStatement(objectName,
				_provider.FormatType("Obmevel.Report.Tree.INode",
				_provider.FormatMethod("stack", "Peek")));
			INodeCollection nodes = node.Nodes;
			for (int i = 0, imax = nodes.Size; i < imax; i++)
			{
				SaveTreeNode(nodes[i], objectName, false);
				_provider.WriteStatement(objectName,
					_provider.FormatType("Obmevel.Report.Tree.INode",
					_provider.FormatMethod("stack", "Peek")));
			}
			_indent--;
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о свойствах линий.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="lines">Линии.</param>
		/// <param name="create">true, если линии можно создавать
		/// с помощью простого значения.</param>
		private void SaveTreeNodeLines(string objectName, Obmevel.Report.Tree.ILines lines, bool create)
		{
			objectName = _provider.FormatProperty(objectName, "Lines");
			if (lines == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// When every field is at its default (zero width, transparent color, solid pattern,
			// not tight), an empty Lines is written only when create is set.
			if (lines.Width == 0.0f && lines.Color == Color.Transparent &&
				lines.Pattern == DashStyle.Solid && lines.Tight == false)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Tree.Lines"));
				return;
			}
			string width = _provider.FormatValue(lines.Width);
			string color = _provider.FormatValue(lines.Color);
			string pattern = "";
			switch (lines.Pattern)
			{
				case DashStyle.Dash:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dash";
					break;
				case DashStyle.DashDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDot";
					break;
				case DashStyle.DashDotDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDotDot";
					break;
				case DashStyle.Dot:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dot";
					break;
				case DashStyle.Solid:
					pattern = "System.Drawing.Drawing2D.DashStyle.Solid";
					break;
			}
			string tight = _provider.FormatValue(lines.Tight);
			// Otherwise four arguments are passed in width, color, pattern, tight order. The
			// pattern string stays empty for a DashStyle with no case above.
			_provider.WriteStatement(objectName,
				_provider.FormatConstructor("Obmevel.Report.Tree.Lines",
				_provider.FormatParameters(new string[] { width, color, pattern, tight })));
		}

		/// <summary>
		/// Формирует информацию о заголовке узла дерева.
		/// </summary>
		/// <param name="caption">Заголовок узла дерева.</param>
		/// <param name="factoryName">Имя объекта, фабрики заголовков узлов дерева.</param>
		private void SaveTreeNodeCaption(Obmevel.Report.Tree.ICaption caption, string factoryName)
		{
			_provider.WriteComment("Tree node caption", _indent);
			string objectName = "treeNodeCaption";
			if (!_types.Contains("Obmevel.Report.Tree.ICaption"))
			{
				_types.Add("Obmevel.Report.Tree.ICaption", "Obmevel.Report.Tree.ICaption");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Tree.ICaption", objectName), _provider.FormatNull());
			}
			// The caption is read from the node's Caption property rather than added.
			_provider.WriteStatement(objectName,
				_provider.FormatProperty(factoryName, "Caption"));
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(caption, objectName);
			SaveHorizontalAlignment(objectName, caption.HorizontalAlignment);
			SaveVerticalAlignment(objectName, caption.VerticalAlignment);
			ISpacings spacings = null;
			IBorders borders = null;
			IPaddings paddings = null;
			IBackground background = null;
			// Box defaults come from the parent node's caption. The root's caption compares
			// against null, so each non-null box property of the root caption is written.
			if (caption.Node.ParentNode != null)
			{
				Obmevel.Report.Tree.ICaption parentCaption = caption.Node.ParentNode.Caption;
				spacings = parentCaption.Spacings;
				borders = parentCaption.Borders;
				paddings = parentCaption.Paddings;
				background = parentCaption.Background;
			}
			if (caption.Spacings != spacings)
				SaveSpacings(objectName, "Spacings", caption.Spacings, true);
			if (caption.Borders != borders)
				SaveBorders(objectName, "Borders", caption.Borders, true);
			if (caption.Paddings != paddings)
				SavePaddings(objectName, "Paddings", caption.Paddings, true);
			if (caption.Background != background)
				SaveBackground(objectName, "Background", caption.Background, true);
			SaveBlockCollection(caption.Content, objectName, "Obmevel.Report.Tree.ICaption");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о линии.
		/// </summary>
		/// <param name="rule">Линия.</param>
		/// <param name="factoryName">Имя объекта, фабрики линий.</param>
		private void SaveRule(Obmevel.Report.IRule rule, string factoryName)
		{
			_provider.WriteComment("Rule", _indent);
			string objectName = "rule";
			if (!_types.Contains("Obmevel.Report.IRule"))
			{
				_types.Add("Obmevel.Report.IRule", "Obmevel.Report.IRule");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.IRule", objectName), _provider.FormatNull());
			}
			// A rule has no nested content, so it does not touch the stack.
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddRule"));
			SaveBlock(rule, objectName);
			if (rule.Spacings != null)
				SaveSpacings(objectName, "Spacings", rule.Spacings, false);
			if (rule.Borders != null)
				SaveBorders(objectName, "Borders", rule.Borders, false);
			if (rule.Paddings != null)
				SavePaddings(objectName, "Paddings", rule.Paddings, false);
			if (rule.Background != null)
				SaveBackground(objectName, "Background", rule.Background, false);
		}

		/// <summary>
		/// Формирует информацию о растягивателе.
		/// </summary>
		/// <param name="stretcher">Растягиватель.</param>
		/// <param name="factoryName">Имя объекта, фабрики растягивателей.</param>
		private void SaveStretcher(Obmevel.Report.IStretcher stretcher, string factoryName)
		{
			_provider.WriteComment("Stretcher", _indent);
			string objectName = "stretcher";
			if (!_types.Contains("Obmevel.Report.IStretcher"))
			{
				_types.Add("Obmevel.Report.IStretcher", "Obmevel.Report.IStretcher");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.IStretcher", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddStretcher"));
			SaveBlock(stretcher, objectName);
			// A zero clearance is skipped.
			if (stretcher.Clearance != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Clearance"),
					_provider.FormatValue(stretcher.Clearance));
			if (stretcher.Spacings != null)
				SaveSpacings(objectName, "Spacings", stretcher.Spacings, false);
			if (stretcher.Borders != null)
				SaveBorders(objectName, "Borders", stretcher.Borders, false);
			if (stretcher.Paddings != null)
				SavePaddings(objectName, "Paddings", stretcher.Paddings, false);
			if (stretcher.Background != null)
				SaveBackground(objectName, "Background", stretcher.Background, false);
		}

		/// <summary>
		/// Формирует информацию о фигуре.
		/// </summary>
		/// <param name="shape">Фигура.</param>
		/// <param name="factoryName">Имя объекта, фабрики фигур.</param>
		private void SaveShape(Obmevel.Report.Shape.IShape shape, string factoryName)
		{
			_provider.WriteComment("Shape", _indent);
			string objectName = "shape";
			if (!_types.Contains("Obmevel.Report.Shape.IShape"))
			{
				_types.Add("Obmevel.Report.Shape.IShape", "Obmevel.Report.Shape.IShape");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IShape", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName, _provider.FormatMethod(factoryName, "AddShape"));
			// Pushed because the shape's content is written with the shape type, which restores
			// shape from the stack after nested containers.
			_provider.WriteStatement(_provider.FormatMethod("stack", "Push", objectName));
			SaveBlock(shape, objectName);
			if (shape.Spacings != null)
				SaveSpacings(objectName, "Spacings", shape.Spacings, false);
			if (shape.Borders != null)
				SaveBorders(objectName, "Borders", shape.Borders, false);
			if (shape.Paddings != null)
				SavePaddings(objectName, "Paddings", shape.Paddings, false);
			if (shape.Background != null)
				SaveBackground(objectName, "Background", shape.Background, false);
			SaveElementCollection(shape.Content, objectName, "Obmevel.Report.Shape.IShape");
			_provider.WriteStatement(_provider.FormatMethod("stack", "Pop"));
		}

		/// <summary>
		/// Формирует информацию о метке.
		/// </summary>
		/// <param name="label">Метка.</param>
		/// <param name="factoryName">Имя объекта, фабрики меток.</param>
		private void SaveLabel(Obmevel.Report.Shape.ILabel label, string factoryName)
		{
			_provider.WriteComment("Label", _indent);
			string objectName = "label";
			if (!_types.Contains("Obmevel.Report.Shape.ILabel"))
			{
				_types.Add("Obmevel.Report.Shape.ILabel", "Obmevel.Report.Shape.ILabel");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.ILabel", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddLabel"));
			// SaveElement writes the name, style, fill, stroke and rotation. The label then writes
			// X, Y and its escaped Content.
			SaveElement(label, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(label.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(label.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Content"),
				_provider.FormatValue(_provider.EscapeString(label.Content)));
		}

		/// <summary>
		/// Формирует информацию о линии.
		/// </summary>
		/// <param name="line">Линия.</param>
		/// <param name="factoryName">Имя объекта, фабрики линий.</param>
		private void SaveLine(Obmevel.Report.Shape.ILine line, string factoryName)
		{
			_provider.WriteComment("Line", _indent);
			string objectName = "line";
			if (!_types.Contains("Obmevel.Report.Shape.ILine"))
			{
				_types.Add("Obmevel.Report.Shape.ILine", "Obmevel.Report.Shape.ILine");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.ILine", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddLine"));
			SaveElement(line, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X1"), _provider.FormatValue(line.X1));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y1"), _provider.FormatValue(line.Y1));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X2"), _provider.FormatValue(line.X2));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y2"), _provider.FormatValue(line.Y2));
			// When the line has a style, a fresh Style object is assigned to its Style property
			// and only the pen is written onto it. No brush is written for lines.
			if (line.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SavePen(line.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о ломаной линии.
		/// </summary>
		/// <param name="polyline">Ломаная линия.</param>
		/// <param name="factoryName">Имя объекта, фабрики ломаных линий.</param>
		private void SavePolyline(Obmevel.Report.Shape.IPolyline polyline, string factoryName)
		{
			_provider.WriteComment("Polyline", _indent);
			string objectName = "polyline";
			if (!_types.Contains("Obmevel.Report.Shape.IPolyline"))
			{
				_types.Add("Obmevel.Report.Shape.IPolyline", "Obmevel.Report.Shape.IPolyline");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IPolyline", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddPolyline"));
			SaveElement(polyline, objectName);
			// Close is always written.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Close"),
				_provider.FormatValue(polyline.Close));
			if (polyline.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				// Both the brush and the pen are written onto the fresh Style object, in that
				// order.
				SaveBrush(polyline.Style, styleName);
				SavePen(polyline.Style, styleName);
			}
			ArrayList points = polyline.Points;
			// Each point becomes one Points.Add call, in list order. The ArrayList entries are
			// unboxed as PointF.
			for (int i = 0, imax = points.Count; i < imax; i++)
				SavePolylinePoint((PointF)points[i], objectName);
		}

		/// <summary>
		/// Формирует информацию о точке ломаной линии.
		/// </summary>
		/// <param name="point">Точка ломаной линии.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePolylinePoint(PointF point, string objectName)
		{
			// objectName is rebound to the Points property, so the Add call targets the point
			// list.
			objectName = _provider.FormatProperty(objectName, "Points");
			_provider.WriteStatement(_provider.FormatMethod(objectName, "Add",
				_provider.FormatValue(point)));
		}

		/// <summary>
		/// Формирует информацию о прямоугольнике.
		/// </summary>
		/// <param name="rectangle">Прямоугольник.</param>
		/// <param name="factoryName">Имя объекта, фабрики прямоугольников.</param>
		private void SaveRectangle(Obmevel.Report.Shape.IRectangle rectangle, string factoryName)
		{
			_provider.WriteComment("Rectangle", _indent);
			string objectName = "rectangle";
			if (!_types.Contains("Obmevel.Report.Shape.IRectangle"))
			{
				_types.Add("Obmevel.Report.Shape.IRectangle", "Obmevel.Report.Shape.IRectangle");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IRectangle", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddRectangle"));
			SaveElement(rectangle, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(rectangle.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(rectangle.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(rectangle.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(rectangle.Height));
			// Same fresh-style pattern as the polyline: brush, then pen.
			if (rectangle.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(rectangle.Style, styleName);
				SavePen(rectangle.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о скруглённом прямоугольнике.
		/// </summary>
		/// <param name="roundRect">Скруглённый прямоугольник.</param>
		/// <param name="factoryName">Имя объекта, фабрики скруглённых прямоугольников.</param>
		private void SaveRoundRect(Obmevel.Report.Shape.IRoundRect roundRect, string factoryName)
		{
			_provider.WriteComment("RoundRect", _indent);
			string objectName = "roundRect";
			if (!_types.Contains("Obmevel.Report.Shape.IRoundRect"))
			{
				_types.Add("Obmevel.Report.Shape.IRoundRect", "Obmevel.Report.Shape.IRoundRect");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IRoundRect", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddRoundRect"));
			SaveElement(roundRect, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(roundRect.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(roundRect.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(roundRect.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(roundRect.Height));
			// The corner sizes Ew and Eh are always written.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Ew"),
				_provider.FormatValue(roundRect.Ew));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Eh"),
				_provider.FormatValue(roundRect.Eh));
			if (roundRect.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(roundRect.Style, styleName);
				SavePen(roundRect.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о дуге.
		/// </summary>
		/// <param name="arc">Дуга.</param>
		/// <param name="factoryName">Имя объекта, фабрики дуг.</param>
		private void SaveArc(Obmevel.Report.Shape.IArc arc, string factoryName)
		{
			_provider.WriteComment("Arc", _indent);
			string objectName = "arc";
			if (!_types.Contains("Obmevel.Report.Shape.IArc"))
			{
				_types.Add("Obmevel.Report.Shape.IArc", "Obmevel.Report.Shape.IArc");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IArc", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddArc"));
			SaveElement(arc, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(arc.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(arc.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(arc.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(arc.Height));
			// Start and end angles are always written.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "StartAngle"),
				_provider.FormatValue(arc.StartAngle));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "EndAngle"),
				_provider.FormatValue(arc.EndAngle));
			if (arc.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(arc.Style, styleName);
				SavePen(arc.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о секторе.
		/// </summary>
		/// <param name="pie">Сектор.</param>
		/// <param name="factoryName">Имя объекта, фабрики секторов.</param>
		private void SavePie(Obmevel.Report.Shape.IPie pie, string factoryName)
		{
			_provider.WriteComment("Pie", _indent);
			string objectName = "pie";
			if (!_types.Contains("Obmevel.Report.Shape.IPie"))
			{
				_types.Add("Obmevel.Report.Shape.IPie", "Obmevel.Report.Shape.IPie");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IPie", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddPie"));
			SaveElement(pie, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(pie.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(pie.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(pie.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(pie.Height));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "StartAngle"),
				_provider.FormatValue(pie.StartAngle));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "EndAngle"),
				_provider.FormatValue(pie.EndAngle));
			if (pie.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(pie.Style, styleName);
				SavePen(pie.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о сегменте.
		/// </summary>
		/// <param name="chord">Сегмент.</param>
		/// <param name="factoryName">Имя объекта, фабрики сегментов.</param>
		private void SaveChord(Obmevel.Report.Shape.IChord chord, string factoryName)
		{
			_provider.WriteComment("Chord", _indent);
			string objectName = "chord";
			if (!_types.Contains("Obmevel.Report.Shape.IChord"))
			{
				_types.Add("Obmevel.Report.Shape.IChord", "Obmevel.Report.Shape.IChord");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IChord", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddChord"));
			SaveElement(chord, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(chord.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(chord.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(chord.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(chord.Height));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "StartAngle"),
				_provider.FormatValue(chord.StartAngle));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "EndAngle"),
				_provider.FormatValue(chord.EndAngle));
			if (chord.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(chord.Style, styleName);
				SavePen(chord.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию об эллипсе.
		/// </summary>
		/// <param name="ellipse">Эллипс.</param>
		/// <param name="factoryName">Имя объекта, фабрики эллипсов.</param>
		private void SaveEllipse(Obmevel.Report.Shape.IEllipse ellipse, string factoryName)
		{
			_provider.WriteComment("Ellipse", _indent);
			string objectName = "ellipse";
			if (!_types.Contains("Obmevel.Report.Shape.IEllipse"))
			{
				_types.Add("Obmevel.Report.Shape.IEllipse", "Obmevel.Report.Shape.IEllipse");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IEllipse", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddEllipse"));
			SaveElement(ellipse, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(ellipse.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(ellipse.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
				_provider.FormatValue(ellipse.Width));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
				_provider.FormatValue(ellipse.Height));
			if (ellipse.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(ellipse.Style, styleName);
				SavePen(ellipse.Style, styleName);
			}
		}

		/// <summary>
		/// Формирует информацию о контуре.
		/// </summary>
		/// <param name="path">Контур.</param>
		/// <param name="factoryName">Имя объекта, фабрики контуров.</param>
		private void SavePath(Obmevel.Report.Shape.IPath path, string factoryName)
		{
			_provider.WriteComment("Path", _indent);
			string objectName = "path";
			if (!_types.Contains("Obmevel.Report.Shape.IPath"))
			{
				_types.Add("Obmevel.Report.Shape.IPath", "Obmevel.Report.Shape.IPath");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IPath", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddPath"));
			SaveElement(path, objectName);
			if (path.Style != null)
			{
				string styleName = _provider.FormatProperty(objectName, "Style");
				_provider.WriteStatement(styleName,
					_provider.FormatConstructor("Obmevel.Report.Style.Style"));
				SaveBrush(path.Style, styleName);
				SavePen(path.Style, styleName);
			}
			// Commands keep their order. Each becomes one call on the path variable, dispatched on
			// the command's Type tag.
			ICommandCollection commands = path.Content;
			for (int i = 0, imax = commands.Size; i < imax; i++)
			{
				ICommand command = commands[i];
				switch (command.Type)
				{
					case CommandType.MoveTo:
						SavePathMoveCommand((IMoveTo)command, objectName);
						break;
					case CommandType.LineTo:
						SavePathLineCommand((ILineTo)command, objectName);
						break;
					case CommandType.CurveTo:
						SavePathCurveCommand((ICurveTo)command, objectName);
						break;
					case CommandType.ClosePath:
						SavePathCloseCommand((IClosePath)command, objectName);
						break;
				}
			}
		}

		/// <summary>
		/// Формирует информаицю о команде перемещения.
		/// </summary>
		/// <param name="cmd">Команда перемещения.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePathMoveCommand(IMoveTo cmd, string objectName)
		{
			// Coordinates are passed as one float array. Example: MoveTo at 10, 20 passes {10,
			// 20}.
			_provider.WriteStatement(_provider.FormatMethod(objectName, "MoveTo",
				_provider.FormatValue(new float[] { cmd.X, cmd.Y })));
		}

		/// <summary>
		/// Формирует информацию о команде построения прямой линии.
		/// </summary>
		/// <param name="cmd">Команда построения прямой линии.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePathLineCommand(ILineTo cmd, string objectName)
		{
			_provider.WriteStatement(_provider.FormatMethod(objectName, "LineTo",
				_provider.FormatValue(new float[] { cmd.X, cmd.Y })));
		}

		/// <summary>
		/// Формирует информацию о команде построения кривой.
		/// </summary>
		/// <param name="cmd">Команда построения кривой.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePathCurveCommand(ICurveTo cmd, string objectName)
		{
			// CurveTo passes six values, in X1, Y1, X2, Y2, X3, Y3 order.
			_provider.WriteStatement(_provider.FormatMethod(objectName, "CurveTo",
				_provider.FormatValue(new float[] { cmd.X1, cmd.Y1, cmd.X2, cmd.Y2, cmd.X3, cmd.Y3 })));
		}

		/// <summary>
		/// Формирует информацию о команде завершения фигуры.
		/// </summary>
		/// <param name="cmd">Команда завершения фигуры.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SavePathCloseCommand(IClosePath cmd, string objectName)
		{
			_provider.WriteStatement(_provider.FormatMethod(objectName, "ClosePath"));
		}

		/// <summary>
		/// Формирует информацию о графической вставке.
		/// </summary>
		/// <param name="figure">Графическая вставка.</param>
		/// <param name="factoryName">Имя объекта, фабрики графических вставок.</param>
		private void SaveFigure(Obmevel.Report.Shape.IFigure figure, string factoryName)
		{
			_provider.WriteComment("Figure", _indent);
			// Figures inside shapes share the figure variable, unlike report-level figures, which
			// are numbered.
			string objectName = "figure";
			if (!_types.Contains("Obmevel.Report.Shape.IFigure"))
			{
				_types.Add("Obmevel.Report.Shape.IFigure", "Obmevel.Report.Shape.IFigure");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Shape.IFigure", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddFigure"));
			SaveElement(figure, objectName);
			_provider.WriteStatement(_provider.FormatProperty(objectName, "X"), _provider.FormatValue(figure.X));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Y"), _provider.FormatValue(figure.Y));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Source"), _provider.FormatValue(figure.Source));
		}

		/// <summary>
		/// Формирует информацию о разрыве страницы.
		/// </summary>
		/// <param name="pageBreak">Разрыв страницы.</param>
		/// <param name="factoryName">Имя объекта, фабрики разрывов страниц.</param>
		private void SavePageBreak(IPageBreak pageBreak, string factoryName)
		{
			// A page break is a single argument-less call on its container.
			_provider.WriteStatement(_provider.FormatMethod(factoryName, "AddPageBreak"));
		}

		/// <summary>
		/// Формирует информацию об оглавлении.
		/// </summary>
		/// <param name="toc">Оглавление.</param>
		/// <param name="factoryName">Имя объекта, фабрики оглавлений.</param>
		private void SaveTOC(Obmevel.Report.TOC.ITOC toc, string factoryName)
		{
			_provider.WriteComment("TOC", _indent);
			string objectName = "toc";
			if (!_types.Contains("Obmevel.Report.TOC.ITOC"))
			{
				_types.Add("Obmevel.Report.TOC.ITOC", "Obmevel.Report.TOC.ITOC");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.TOC.ITOC", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddTOC"));
			SaveBlock(toc, objectName);
			// ShowLeader and ShowPageNumbers are always written.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "ShowLeader"),
				_provider.FormatValue(toc.ShowLeader));
			_provider.WriteStatement(_provider.FormatProperty(objectName, "ShowPageNumbers"),
				_provider.FormatValue(toc.ShowPageNumbers));
			if (toc.Spacings != null)
				SaveSpacings(objectName, "Spacings", toc.Spacings, false);
			if (toc.Borders != null)
				SaveBorders(objectName, "Borders", toc.Borders, false);
			if (toc.Paddings != null)
				SavePaddings(objectName, "Paddings", toc.Paddings, false);
			if (toc.Background != null)
				SaveBackground(objectName, "Background", toc.Background, false);
			_indent++;
			// Levels follow, each writing its style and indents.
			Obmevel.Report.TOC.ILevelCollection levels = toc.Levels;
			for (int i = 0, imax = levels.Size; i < imax; i++)
				SaveTOCLevel(levels[i], objectName);
			_indent--;
		}

		/// <summary>
		/// Формирует описание уровня.
		/// </summary>
		/// <param name="level">Уровень закладки.</param>
		/// <param name="factoryName">Имя объекта, фабрики уровней закладок.</param>
		private void SaveTOCLevel(Obmevel.Report.TOC.ILevel level, string factoryName)
		{
			// A null level is skipped entirely, including its comment line.
			if (level == null)
				return;
			_provider.WriteComment("TOC level", _indent);
			string objectName = "tocLevel";
			if (!_types.Contains("Obmevel.Report.TOC.ILevel"))
			{
				_types.Add("Obmevel.Report.TOC.ILevel", "Obmevel.Report.TOC.ILevel");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.TOC.ILevel", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddLevel"));
			if (level.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, level.Style));
			if (level.Indents != null)
				SaveIndents(objectName, "Indents", level.Indents, false);
		}

		/// <summary>
		/// Формирует информацию об предметном указателе.
		/// </summary>
		/// <param name="index">Предметный указатель.</param>
		/// <param name="factoryName">Имя объекта, фабрики предметных указателей.</param>
		private void SaveIndex(Obmevel.Report.Index.IIndex index, string factoryName)
		{
			_provider.WriteComment("Index", _indent);
			string objectName = "index";
			if (!_types.Contains("Obmevel.Report.Index.IIndex"))
			{
				_types.Add("Obmevel.Report.Index.IIndex", "Obmevel.Report.Index.IIndex");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Index.IIndex", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddIndex"));
			SaveBlock(index, objectName);
			if (index.Spacings != null)
				SaveSpacings(objectName, "Spacings", index.Spacings, false);
			if (index.Borders != null)
				SaveBorders(objectName, "Borders", index.Borders, false);
			if (index.Paddings != null)
				SavePaddings(objectName, "Paddings", index.Paddings, false);
			if (index.Background != null)
				SaveBackground(objectName, "Background", index.Background, false);
			// The alphabet is written only when present.
			if (index.Alphabet != null)
				SaveIndexAlphabet(objectName, index.Alphabet);
			_indent++;
			Obmevel.Report.Index.ILevelCollection levels = index.Levels;
			for (int i = 0, imax = levels.Size; i < imax; i++)
				SaveIndexLevel(levels[i], objectName);
			_indent--;
		}

		/// <summary>
		/// Формирует информацию об алфавите предметного указателя.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="alphabet">Алфавит предметного указателя.</param>
		private void SaveIndexAlphabet(string objectName, Obmevel.Report.Index.IAlphabet alphabet)
		{
			if (alphabet == null)
				return;
			_provider.WriteComment("Index alphabet", _indent);
			objectName = _provider.FormatProperty(objectName, "Alphabet");
			// Only the Left and Right alignments are written.
			switch (alphabet.Alignment)
			{
				case TextAlignment.Left:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.TextAlignment.Left");
					break;
				case TextAlignment.Right:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Alignment"),
						"Obmevel.Report.TextAlignment.Right");
					break;
			}
			if (alphabet.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, alphabet.Style));
			if (alphabet.Indents != null)
				SaveIndents(objectName, "Indents", alphabet.Indents, false);
		}

		/// <summary>
		/// Формирует описание уровня.
		/// </summary>
		/// <param name="level">Уровень предметного указателя.</param>
		/// <param name="factoryName">Имя объекта, фабрики уровней предметного указателя.</param>
		private void SaveIndexLevel(Obmevel.Report.Index.ILevel level, string factoryName)
		{
			if (level == null)
				return;
			_provider.WriteComment("Index level", _indent);
			string objectName = "indexLevel";
			if (!_types.Contains("Obmevel.Report.Index.ILevel"))
			{
				_types.Add("Obmevel.Report.Index.ILevel", "Obmevel.Report.Index.ILevel");
				_provider.WriteStatement(_provider.FormatObject(
					"Obmevel.Report.Index.ILevel", objectName), _provider.FormatNull());
			}
			_provider.WriteStatement(objectName,
				_provider.FormatMethod(factoryName, "AddLevel"));
			if (level.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, level.Style));
			if (level.Indents != null)
				SaveIndents(objectName, "Indents", level.Indents, false);
		}

		/// <summary>
		/// Формирует интервалы.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="spacings">Интервалы.</param>
		/// <param name="create">true, если интервалы можно создавать
		/// с помощью простого значения.</param>
		private void SaveSpacings(string objectName, string propertyName,
			ISpacings spacings, bool create)
		{
			// objectName is extended with the property name first, so every write below targets
			// that property.
			objectName = _provider.FormatProperty(objectName, propertyName);
			// With create true, a null value becomes an explicit null assignment and all zeros
			// become an argument-less Spacings. With create false, both cases write nothing.
			if (spacings == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			if (spacings.Left == 0.0f && spacings.Top == 0.0f &&
				spacings.Right == 0.0f && spacings.Bottom == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Spacings"));
				return;
			}
			// The shortest form wins: one value when all four sides match, a pair when left equals
			// right and top equals bottom, otherwise all four. Example: Left, Top, Right, Bottom
			// of 5, 2, 5, 2 give {5, 2}, while 5, 2, 5, 3 give all four.
			if (spacings.Left == spacings.Top && spacings.Left == spacings.Right &&
				spacings.Left == spacings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Spacings",
					_provider.FormatValue(spacings.Left)));
			}
			else if (spacings.Left == spacings.Right && spacings.Top == spacings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Spacings",
					_provider.FormatValue(new float[] { spacings.Left, spacings.Top })));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Spacings",
					_provider.FormatValue(new float[] { spacings.Left, spacings.Top,
						spacings.Right, spacings.Bottom })));
			}
		}

		/// <summary>
		/// Форматирует границу.
		/// </summary>
		/// <param name="border">Граница.</param>
		private string[] FormatBorder(IBorder border)
		{
			// Returns null for a missing border, or for one with zero width, transparent color and
			// solid pattern. Callers treat null as nothing to write.
			if (border == null)
				return null;
			if (border.Width == 0.0f && border.Color == Color.Transparent &&
				border.Pattern == DashStyle.Solid)
			{
				return null;
			}
			// Otherwise the result is three constructor arguments: width, color and the pattern
			// literal. A pattern with no case leaves an empty string.
			string width = _provider.FormatValue(border.Width);
			string color = _provider.FormatValue(border.Color);
			string pattern = "";
			switch (border.Pattern)
			{
				case DashStyle.Dash:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dash";
					break;
				case DashStyle.DashDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDot";
					break;
				case DashStyle.DashDotDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDotDot";
					break;
				case DashStyle.Dot:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dot";
					break;
				case DashStyle.Solid:
					pattern = "System.Drawing.Drawing2D.DashStyle.Solid";
					break;
			}
			return new string[] { width, color, pattern };
		}

		/// <summary>
		/// Формирует границу.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="border">Граница.</param>
		private void SaveBorder(string objectName, string propertyName, IBorder border)
		{
			if (border == null)
				return;
			// A side whose FormatBorder result is null writes nothing.
			objectName = _provider.FormatProperty(objectName, propertyName);
			string[] args = FormatBorder(border);
			if (args != null)
			{
				_provider.WriteStatement(objectName, _provider.FormatConstructor(
					"Obmevel.Report.Border", _provider.FormatParameters(args)));
			}
		}

		/// <summary>
		/// Формирует границы.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="borders">Границы.</param>
		/// <param name="create">true, если границы можно создавать с помощью простого значения.</param>
		private void SaveBorders(string objectName, string propertyName,
			IBorders borders, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (borders == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// The compact form applies only when all four sides exist and share width, color and
			// pattern. All four sides are then written through the left one.
			if (borders.Left != null && borders.Top != null && borders.Right != null &&
				borders.Bottom != null &&
				borders.Left.Width == borders.Top.Width &&
				borders.Left.Width == borders.Right.Width &&
				borders.Left.Width == borders.Bottom.Width &&
				borders.Left.Color == borders.Top.Color &&
				borders.Left.Color == borders.Right.Color &&
				borders.Left.Color == borders.Bottom.Color &&
				borders.Left.Pattern == borders.Top.Pattern &&
				borders.Left.Pattern == borders.Right.Pattern &&
				borders.Left.Pattern == borders.Bottom.Pattern)
			{
				string[] args = FormatBorder(borders.Left);
				// Round borders always construct RoundBorders, with or without arguments, and then
				// set any corners through a cast to IRoundBorders.
				if (borders.Type == BordersType.Round)
				{
					if (args != null)
					{
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"Obmevel.Report.RoundBorders", _provider.FormatParameters(args)));
					}
					else
					{
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"Obmevel.Report.RoundBorders"));
					}
					IRoundBorders roundBorders = (IRoundBorders)borders;
					if (roundBorders.Corners != null)
					{
						SaveCorners(_provider.FormatType("Obmevel.Report.IRoundBorders",
							objectName), "Corners", roundBorders.Corners);
					}
				}
				else
				{
					// Plain borders whose sides are all empty write an argument-less Borders only
					// when create is set.
					if (args != null)
					{
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"Obmevel.Report.Borders", _provider.FormatParameters(args)));
					}
					else if (create)
					{
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"Obmevel.Report.Borders"));
					}
				}
			}
			else
			{
				// When the sides differ, the container is constructed (always for round borders,
				// only with create for plain ones) and each side is written through SaveBorder,
				// which skips empty sides.
				if (borders.Type == BordersType.Round)
				{
					_provider.WriteStatement(objectName, _provider.FormatConstructor(
						"Obmevel.Report.RoundBorders"));
				}
				else if (create)
				{
					_provider.WriteStatement(objectName, _provider.FormatConstructor(
						"Obmevel.Report.Borders"));
				}
				if (borders.Left != null)
					SaveBorder(objectName, "Left", borders.Left);
				if (borders.Top != null)
					SaveBorder(objectName, "Top", borders.Top);
				if (borders.Right != null)
					SaveBorder(objectName, "Right", borders.Right);
				if (borders.Bottom != null)
					SaveBorder(objectName, "Bottom", borders.Bottom);
				if (borders.Type == BordersType.Round)
				{
					IRoundBorders roundBorders = (IRoundBorders)borders;
					if (roundBorders.Corners != null)
					{
						SaveCorners(_provider.FormatType("Obmevel.Report.IRoundBorders",
							objectName), "Corners", roundBorders.Corners);
					}
				}
			}
		}

		/// <summary>
		/// Форматирует угол.
		/// </summary>
		/// <param name="corner">Угол.</param>
		private string[] FormatCorner(ICorner corner)
		{
			if (corner == null)
				return null;
			// Radius is added as a fourth argument. A corner with every field at its default
			// returns null.
			if (corner.Width == 0.0f && corner.Color == Color.Transparent &&
				corner.Pattern == DashStyle.Solid && corner.Radius == 0.0f)
			{
				return null;
			}
			string width = _provider.FormatValue(corner.Width);
			string color = _provider.FormatValue(corner.Color);
			string pattern = "";
			switch (corner.Pattern)
			{
				case DashStyle.Dash:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dash";
					break;
				case DashStyle.DashDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDot";
					break;
				case DashStyle.DashDotDot:
					pattern = "System.Drawing.Drawing2D.DashStyle.DashDotDot";
					break;
				case DashStyle.Dot:
					pattern = "System.Drawing.Drawing2D.DashStyle.Dot";
					break;
				case DashStyle.Solid:
					pattern = "System.Drawing.Drawing2D.DashStyle.Solid";
					break;
			}
			string radius = _provider.FormatValue(corner.Radius);
			return new string[] { width, color, pattern, radius };
		}

		/// <summary>
		/// Формирует угол.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="corner">Угол.</param>
		private void SaveCorner(string objectName, string propertyName, ICorner corner)
		{
			if (corner == null)
				return;
			objectName = _provider.FormatProperty(objectName, propertyName);
			string[] args = FormatCorner(corner);
			if (args != null)
			{
				_provider.WriteStatement(objectName, _provider.FormatConstructor(
					"Obmevel.Report.Corner", _provider.FormatParameters(args)));
			}
		}

		/// <summary>
		/// Формирует углы.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="corners">Углы.</param>
		private void SaveCorners(string objectName, string propertyName, ICorners corners)
		{
			if (corners == null)
				return;
			objectName = _provider.FormatProperty(objectName, propertyName);
			// Uniform corners collapse into one Corners constructor. Otherwise each present corner
			// is written to its own property.
			if (corners.LeftTop != null && corners.RightTop != null &&
				corners.RightBottom != null && corners.LeftBottom != null &&
				corners.LeftTop.Width == corners.RightTop.Width &&
				corners.LeftTop.Width == corners.RightBottom.Width &&
				corners.LeftTop.Width == corners.LeftBottom.Width &&
				corners.LeftTop.Color == corners.RightTop.Color &&
				corners.LeftTop.Color == corners.RightBottom.Color &&
				corners.LeftTop.Color == corners.LeftBottom.Color &&
				corners.LeftTop.Pattern == corners.RightTop.Pattern &&
				corners.LeftTop.Pattern == corners.RightBottom.Pattern &&
				corners.LeftTop.Pattern == corners.LeftBottom.Pattern &&
				corners.LeftTop.Radius == corners.RightTop.Radius &&
				corners.LeftTop.Radius == corners.RightBottom.Radius &&
				corners.LeftTop.Radius == corners.LeftBottom.Radius)
			{
				string[] args = FormatCorner(corners.LeftTop);
				_provider.WriteStatement(objectName, _provider.FormatConstructor(
					"Obmevel.Report.Corners", _provider.FormatParameters(args)));
			}
			else
			{
				if (corners.LeftTop != null)
					SaveCorner(objectName, "LeftTop", corners.LeftTop);
				if (corners.RightTop != null)
					SaveCorner(objectName, "RightTop", corners.RightTop);
				if (corners.RightBottom != null)
					SaveCorner(objectName, "RightBottom", corners.RightBottom);
				if (corners.LeftBottom != null)
					SaveCorner(objectName, "LeftBottom", corners.LeftBottom);
			}
		}

		/// <summary>
		/// Формирует отступы от краёв фигур.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="paddings">Отступы от краёв фигур.</param>
		/// <param name="create">true, если отступы от краёв фигур можно создавать
		/// с помощью простого значения.</param>
		private void SavePaddings(string objectName, string propertyName,
			IPaddings paddings, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (paddings == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// Same null, zero and shortest-form rules as the spacings writer. Example: all four
			// sides 3 give Paddings(3).
			if (paddings.Left == 0.0f && paddings.Top == 0.0f &&
				paddings.Right == 0.0f && paddings.Bottom == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Paddings"));
				return;
			}
			if (paddings.Left == paddings.Top && paddings.Left == paddings.Right &&
				paddings.Left == paddings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Paddings",
					_provider.FormatValue(paddings.Left)));
			}
			else if (paddings.Left == paddings.Right && paddings.Top == paddings.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Paddings",
					_provider.FormatValue(new float[] { paddings.Left, paddings.Top })));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Paddings",
					_provider.FormatValue(new float[] { paddings.Left, paddings.Top,
						paddings.Right, paddings.Bottom })));
			}
		}

		/// <summary>
		/// Формирует фон.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="background">Фон.</param>
		/// <param name="create">true, если фон можно создавать
		/// с помощью простого значения.</param>
		private void SaveBackground(string objectName, string propertyName,
			IBackground background, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (background == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// The first switch constructs the object: Default only when create is set, image and
			// gradient backgrounds always, since their type-specific properties are assigned next.
			switch (background.Type)
			{
				case BackgroundType.Default:
					if (create)
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"Obmevel.Report.Background"));
					break;
				case BackgroundType.Image:
					_provider.WriteStatement(objectName, _provider.FormatConstructor(
						"Obmevel.Report.ImageBackground"));
					break;
				case BackgroundType.LinearGradient:
					_provider.WriteStatement(objectName, _provider.FormatConstructor(
						"Obmevel.Report.LinearGradientBackground"));
					break;
			}
			// Color is written for any background type when it is not transparent.
			if (background.Color != Color.Transparent)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Color"),
					_provider.FormatValue(background.Color));
			switch (background.Type)
			{
				case BackgroundType.Image:
					// Image properties are assigned through a cast to IImageBackground. Source is
					// always written, size and offsets only when non-zero, and Repeat only for the
					// three listed modes.
					IImageBackground imageBackground = (IImageBackground)background;
					_provider.WriteStatement(_provider.FormatProperty(
						_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Source"),
						_provider.FormatValue(_provider.EscapeString(imageBackground.Source)));
					if (imageBackground.Width != 0.0f)
						_provider.WriteStatement(_provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Width"),
							_provider.FormatValue(imageBackground.Width));
					if (imageBackground.Height != 0.0f)
						_provider.WriteStatement(_provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Height"),
							_provider.FormatValue(imageBackground.Height));
					SaveHorizontalAlignment(_provider.FormatType(
						"Obmevel.Report.IImageBackground", objectName),
						imageBackground.HorizontalAlignment);
					SaveVerticalAlignment(_provider.FormatType(
						"Obmevel.Report.IImageBackground", objectName),
						imageBackground.VerticalAlignment);
					if (imageBackground.OffsetX != 0.0f)
						_provider.WriteStatement(_provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "OffsetX"),
							_provider.FormatValue(imageBackground.OffsetX));
					if (imageBackground.OffsetY != 0.0f)
						_provider.WriteStatement(_provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "OffsetY"),
							_provider.FormatValue(imageBackground.OffsetY));
					switch (imageBackground.Repeat)
					{
						case RepeatMode.Horizontal:
							_provider.WriteStatement(_provider.FormatProperty(
								_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Repeat"),
								"Obmevel.Report.RepeatMode.Horizontal");
							break;
						case RepeatMode.Vertical:
							_provider.WriteStatement(_provider.FormatProperty(
								_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Repeat"),
								"Obmevel.Report.RepeatMode.Vertical");
							break;
						case RepeatMode.All:
							_provider.WriteStatement(_provider.FormatProperty(
								_provider.FormatType("Obmevel.Report.IImageBackground", objectName), "Repeat"),
								"Obmevel.Report.RepeatMode.All");
							break;
					}
					if (imageBackground.Converter != null)
						SaveImageConverter(_provider.FormatType("Obmevel.Report.IImageBackground", objectName),
							imageBackground.Converter);
					if (imageBackground.Compressor != null)
						SaveImageCompressor(_provider.FormatType("Obmevel.Report.IImageBackground", objectName),
							imageBackground.Compressor);
					break;
				case BackgroundType.LinearGradient:
					ILinearGradientBackground linearGradientBackground =
						(ILinearGradientBackground)background;
					// A zero angle is skipped.
					if (linearGradientBackground.Angle != 0.0f)
						_provider.WriteStatement(_provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.ILinearGradientBackground", objectName), "Angle"),
							_provider.FormatValue(linearGradientBackground.Angle));
					ColorBlend blend = linearGradientBackground.Blend;
					// Without a blend, only the start and end colors are written. With a blend,
					// its colors and positions become two parallel arrays whose length is taken
					// from Colors.Length.
					if (blend == null)
					{
						if (linearGradientBackground.StartColor != Color.Transparent)
							_provider.WriteStatement(_provider.FormatProperty(
								_provider.FormatType("Obmevel.Report.ILinearGradientBackground", objectName), "StartColor"),
								_provider.FormatValue(linearGradientBackground.StartColor));
						if (linearGradientBackground.EndColor != Color.Transparent)
							_provider.WriteStatement(_provider.FormatProperty(
								_provider.FormatType("Obmevel.Report.ILinearGradientBackground", objectName), "EndColor"),
								_provider.FormatValue(linearGradientBackground.EndColor));
					}
					else
					{
						int imax = blend.Colors.Length;
						string[] colors = new string[imax];
						string[] positions = new string[imax];
						for (int i = 0; i < imax; i++)
						{
							colors[i] = _provider.FormatValue(blend.Colors[i]);
							positions[i] = _provider.FormatValue(blend.Positions[i]);
						}
						// objectName now names the Blend property, so Colors and Positions are
						// assigned on the new ColorBlend.
						objectName = _provider.FormatProperty(
							_provider.FormatType("Obmevel.Report.ILinearGradientBackground", objectName), "Blend");
						_provider.WriteStatement(objectName, _provider.FormatConstructor(
							"System.Drawing.Drawing2D.ColorBlend"));
						_provider.WriteStatement(_provider.FormatProperty(objectName, "Colors"),
							_provider.FormatArray("System.Drawing.Color", _provider.FormatParameters(colors)));
						_provider.WriteStatement(_provider.FormatProperty(objectName, "Positions"),
							_provider.FormatArray("System.Single", _provider.FormatParameters(positions)));
					}
					break;
			}
		}

		/// <summary>
		/// Формирует отступы красной строки и от краёв.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="propertyName">Имя свойства.</param>
		/// <param name="indents">Отступы красной строки и от краёв.</param>
		/// <param name="create">true, если отступы красной строки и от краёв можно
		/// создавать с помощью простого значения.</param>
		private void SaveIndents(string objectName, string propertyName,
			IIndents indents, bool create)
		{
			objectName = _provider.FormatProperty(objectName, propertyName);
			if (indents == null)
			{
				if (create)
					_provider.WriteStatement(objectName, _provider.FormatNull());
				return;
			}
			// Four-sided indents follow the spacings rules exactly, with Indents as the
			// constructed type.
			if (indents.Left == 0.0f && indents.Top == 0.0f &&
				indents.Right == 0.0f && indents.Bottom == 0.0f)
			{
				if (create)
					_provider.WriteStatement(objectName,
						_provider.FormatConstructor("Obmevel.Report.Indents"));
				return;
			}
			if (indents.Left == indents.Top && indents.Left == indents.Right &&
				indents.Left == indents.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Indents",
					_provider.FormatValue(indents.Left)));
			}
			else if (indents.Left == indents.Right && indents.Top == indents.Bottom)
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Indents",
					_provider.FormatValue(new float[] { indents.Left, indents.Top })));
			}
			else
			{
				_provider.WriteStatement(objectName,
					_provider.FormatConstructor("Obmevel.Report.Indents",
					_provider.FormatValue(new float[] { indents.Left, indents.Top,
						indents.Right, indents.Bottom })));
			}
		}

		/// <summary>
		/// Формирует ориентацию качестенного блока.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="layout">Ориентация.</param>
		public void SaveLayout(string objectName, Layout layout)
		{
			// Only Horizontal writes a statement.
			switch (layout)
			{
				case Layout.Horizontal:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Layout"),
						"Obmevel.Report.Layout.Horizontal");
					break;
			}
		}

		/// <summary>
		/// Формирует горизонтальное выравнивание примитива.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="alignment">Выравнивание примитива.</param>
		public void SaveHorizontalAlignment(string objectName, HorizontalAlignment alignment)
		{
			// Center, Right and Justify are written. Other values write nothing.
			switch (alignment)
			{
				case HorizontalAlignment.Center:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "HorizontalAlignment"),
						"Obmevel.Report.HorizontalAlignment.Center");
					break;
				case HorizontalAlignment.Right:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "HorizontalAlignment"),
						"Obmevel.Report.HorizontalAlignment.Right");
					break;
				case HorizontalAlignment.Justify:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "HorizontalAlignment"),
						"Obmevel.Report.HorizontalAlignment.Justify");
					break;
			}
		}

		/// <summary>
		/// Формирует вертикальное выравнивание примитива.
		/// </summary>
		/// <param name="objectName">Имя объекта.</param>
		/// <param name="alignment">Выравнивание примитива.</param>
		public void SaveVerticalAlignment(string objectName, VerticalAlignment alignment)
		{
			// Middle, Bottom and Justify are written. Other values write nothing.
			switch (alignment)
			{
				case VerticalAlignment.Middle:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "VerticalAlignment"),
						"Obmevel.Report.VerticalAlignment.Middle");
					break;
				case VerticalAlignment.Bottom:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "VerticalAlignment"),
						"Obmevel.Report.VerticalAlignment.Bottom");
					break;
				case VerticalAlignment.Justify:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "VerticalAlignment"),
						"Obmevel.Report.VerticalAlignment.Justify");
					break;
			}
		}

		/// <summary>
		/// Формирует примитив следа.
		/// </summary>
		/// <param name="element">Примитив следа.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveElement(IElement element, string objectName)
		{
			// Name is always written. Style is written only when it differs from the report's
			// default style, and is resolved through _styleNames.
			_provider.WriteStatement(_provider.FormatProperty(objectName, "Name"),
				_provider.FormatValue(element.Name));
			if (element.Style != _report.StyleManager.DefaultStyle)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Style"),
					_provider.FormatValue(_styleNames, element.Style));
			// Fill and Stroke are written only when true. The rotation angle is written only when
			// non-zero, and the rotation base only for the four corner values.
			if (element.Fill)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Fill"),
					_provider.FormatValue(true));
			if (element.Stroke)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Stroke"),
					_provider.FormatValue(true));
			if (element.RotationAngle != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "RotationAngle"),
					_provider.FormatValue(element.RotationAngle));
			switch (element.RotationBase)
			{
				case RotationBase.LeftTop:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "RotationBase"),
						"Obmevel.Report.RotationBase.LeftTop");
					break;
				case RotationBase.RightTop:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "RotationBase"),
						"Obmevel.Report.RotationBase.RightTop");
					break;
				case RotationBase.RightBottom:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "RotationBase"),
						"Obmevel.Report.RotationBase.RightBottom");
					break;
				case RotationBase.LeftBottom:
					_provider.WriteStatement(_provider.FormatProperty(objectName, "RotationBase"),
						"Obmevel.Report.RotationBase.LeftBottom");
					break;
			}
		}

		/// <summary>
		/// Формирует элемент, занимающий место на полотне.
		/// </summary>
		/// <param name="block">Элемент, занимающий место на полотне.</param>
		/// <param name="objectName">Имя объекта.</param>
		private void SaveBlock(IBlock block, string objectName)
		{
			SaveElement(block, objectName);
			// Position is written only when non-zero.
			if (block.Left != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Left"),
					_provider.FormatValue(block.Left));
			if (block.Top != 0.0f)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Top"),
					_provider.FormatValue(block.Top));
			// A fixed width writes Width, when non-zero, and WidthIsFixed. Otherwise
			// WidthPercentage is written when it is not 100, and always for image blocks. Example:
			// a text at 100 percent writes nothing, while an image at 100 percent writes 100.
			if (block.WidthIsFixed)
			{
				if (block.Width != 0.0f)
					_provider.WriteStatement(_provider.FormatProperty(objectName, "Width"),
						_provider.FormatValue(block.Width));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthIsFixed"),
					_provider.FormatValue(true));
			}
			else if (block.Type == ElementType.Image || block.WidthPercentage != 100.0f)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "WidthPercentage"),
					_provider.FormatValue(block.WidthPercentage));
			}
			// Height needs both the fixed flag and a non-zero value. A fixed height of zero writes
			// nothing.
			if (block.HeightIsFixed && block.Height != 0.0f)
			{
				_provider.WriteStatement(_provider.FormatProperty(objectName, "Height"),
					_provider.FormatValue(block.Height));
				_provider.WriteStatement(_provider.FormatProperty(objectName, "HeightIsFixed"),
					_provider.FormatValue(true));
			}
			if (block.KeepSolid)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepSolid"),
					_provider.FormatValue(true));
			if (block.KeepWithNext)
				_provider.WriteStatement(_provider.FormatProperty(objectName, "KeepWithNext"),
					_provider.FormatValue(true));
		}

		/// <summary>
		/// Формирует набор качественных блоков.
		/// </summary>
		/// <param name="content">Набор качественных блоков.</param>
		/// <param name="factoryName">Имя объекта, фабрики качественных блоков.</param>
		/// <param name="factoryType">Имя типа, фабрики качественных блоков.</param>
		public void SaveBlockCollection(IBlockCollection content,
			string factoryName, string factoryType)
		{
			// The indent covers the comment lines of all children.
			_indent++;
			for (int i = 0, imax = content.Size; i < imax; i++)
			{
				IBlock block = content[i];
				// Each block is dispatched on its Type tag and then cast. The cast relies on Type
				// matching the object's real interface.
				switch (block.Type)
				{
					case ElementType.Page:
						// A page block is a container, and its Page is what gets written.
						SavePage(((Obmevel.Report.Section.IPageContainer)block).Page, factoryName);
						break;
					case ElementType.Canvas:
						SaveCanvas((ICanvas)block, factoryName);
						break;
					case ElementType.Text:
						SaveText((Obmevel.Report.Text.IText)block, factoryName);
						break;
					case ElementType.Image:
						SaveImage((IImage)block, factoryName);
						break;
					case ElementType.Group:
						SaveGroup((IGroup)block, factoryName);
						// After a container, factoryName is reassigned from the stack top when the
						// caller supplied its type, because the container's subtree may have
						// reused the caller's variable name. Example: a group inside a cell inside
						// a group overwrites group.
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Band:
						SaveBand((Obmevel.Report.Band.IBand)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Flow:
						SaveFlow((Obmevel.Report.Flow.IFlow)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Table:
						SaveTable((Obmevel.Report.Table.ITable)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Grid:
						SaveGrid((Obmevel.Report.Grid.IGrid)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.List:
						SaveList((Obmevel.Report.List.IList)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Tree:
						SaveTree((Obmevel.Report.Tree.ITree)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Shape:
						SaveShape((Obmevel.Report.Shape.IShape)block, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					// Rules, stretchers, page breaks, TOCs and indexes are not followed by a
					// restore.
					case ElementType.Rule:
						SaveRule((IRule)block, factoryName);
						break;
					case ElementType.Stretcher:
						SaveStretcher((IStretcher)block, factoryName);
						break;
					case ElementType.PageBreak:
						SavePageBreak((IPageBreak)block, factoryName);
						break;
					case ElementType.TOC:
						SaveTOC((Obmevel.Report.TOC.ITOC)block, factoryName);
						break;
					case ElementType.Index:
						SaveIndex((Obmevel.Report.Index.IIndex)block, factoryName);
						break;
					default:
						// Column and row breaks have no case of their own and are recognised by
						// interface type. Any other block is skipped.
						if (block is Obmevel.Report.Flow.IColumnBreak)
							SaveFlowColumnBreak((Obmevel.Report.Flow.IColumnBreak)block, factoryName);
						else if (block is Obmevel.Report.Flow.IRowBreak)
							SaveFlowRowBreak((Obmevel.Report.Flow.IRowBreak)block, factoryName);
						break;
				}
			}
			_indent--;
		}

		/// <summary>
		/// Формирует набор примитивов следа.
		/// </summary>
		/// <param name="content">Набор примитивов следа.</param>
		/// <param name="factoryName">Имя объекта, фабрики примитивов следа.</param>
		/// <param name="factoryType">Имя типа, фабрики примитивов следа.</param>
		public void SaveElementCollection(IElementCollection content,
			string factoryName, string factoryType)
		{
			// The indent covers the comment lines of all elements.
			_indent++;
			for (int i = 0, imax = content.Size; i < imax; i++)
			{
				IElement element = content[i];
				// Accepts shape primitives and embedded figures alongside most block kinds. Pages,
				// stretchers, page breaks, TOCs, indexes and breaks have no case and are skipped.
				switch (element.Type)
				{
					case ElementType.Label:
						SaveLabel((ILabel)element, factoryName);
						break;
					case ElementType.Line:
						SaveLine((ILine)element, factoryName);
						break;
					case ElementType.Polyline:
						SavePolyline((IPolyline)element, factoryName);
						break;
					case ElementType.Rectangle:
						SaveRectangle((IRectangle)element, factoryName);
						break;
					case ElementType.RoundRect:
						SaveRoundRect((IRoundRect)element, factoryName);
						break;
					case ElementType.Arc:
						SaveArc((IArc)element, factoryName);
						break;
					case ElementType.Pie:
						SavePie((IPie)element, factoryName);
						break;
					case ElementType.Chord:
						SaveChord((IChord)element, factoryName);
						break;
					case ElementType.Ellipse:
						SaveEllipse((IEllipse)element, factoryName);
						break;
					case ElementType.Path:
						SavePath((IPath)element, factoryName);
						break;
					case ElementType.Figure:
						SaveFigure((Obmevel.Report.Shape.IFigure)element, factoryName);
						break;
					case ElementType.Canvas:
						SaveCanvas((ICanvas)element, factoryName);
						break;
					case ElementType.Text:
						SaveText((Obmevel.Report.Text.IText)element, factoryName);
						break;
					case ElementType.Image:
						SaveImage((IImage)element, factoryName);
						break;
					case ElementType.Group:
						SaveGroup((IGroup)element, factoryName);
						// Same restore rule as in SaveBlockCollection: containers are followed by
						// reassigning factoryName from the stack when a factory type is given.
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Band:
						SaveBand((Obmevel.Report.Band.IBand)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Flow:
						SaveFlow((Obmevel.Report.Flow.IFlow)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Table:
						SaveTable((Obmevel.Report.Table.ITable)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Grid:
						SaveGrid((Obmevel.Report.Grid.IGrid)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.List:
						SaveList((Obmevel.Report.List.IList)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Tree:
						SaveTree((Obmevel.Report.Tree.ITree)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Shape:
						SaveShape((Obmevel.Report.Shape.IShape)element, factoryName);
						if (factoryType != null)
							_provider.WriteStatement(factoryName, _provider.FormatType(factoryType,
								_provider.FormatMethod("stack", "Peek")));
						break;
					case ElementType.Rule:
						SaveRule((IRule)element, factoryName);
						break;
				}
			}
			_indent--;
		}
	}
}
