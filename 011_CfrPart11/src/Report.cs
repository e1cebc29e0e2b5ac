using System.Diagnostics;
using System.Reflection;

using Obmevel.Graphics;

using Obmevel.Report;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Fonts = Obmevel.Graphics.Fonts;

using CfrPart11.Properties;

namespace CfrPart11
{
  /// <summary>
  /// Builds an A4 report with page numbering and a repeating header showing the logo, product
  /// version and creation time. Derived classes call InitialiseReport before using section or
  /// header.
  /// </summary>
  class Report
  {
		/// <summary>
		/// Report
		/// </summary>
		internal Obmevel.Report.Report report;
		/// <summary>
		/// Section
		/// </summary>
		internal ISection section;
		/// <summary>
		/// Header
		/// </summary>
		internal IHeader header;

		/// <summary>
		/// Logo Filename
		/// </summary>
		private readonly string logoFileName;

    public Report (string logoFileName)
    {
			// Determine absolute path of logo file
			string directoryName = System.IO.Path.GetDirectoryName (Assembly.GetEntryAssembly ().Location);
			// The logo is resolved against the entry assembly's folder, so the working directory
			// does not matter.
			this.logoFileName = System.IO.Path.Combine (directoryName, logoFileName);
    }

		/// <summary>
		/// Initialise Report
		/// </summary>
		protected void InitialiseReport ()
		{
			// Each call replaces the previous report, and section and header are rebuilt to match
			// it.
			report = new Obmevel.Report.Report ();

			// Store info about Report
			Assembly assembly = Assembly.GetExecutingAssembly ();
			if (assembly != null)
			{
				string location = assembly.Location;
				if (location != null)
				{
					FileVersionInfo fvi = FileVersionInfo.GetVersionInfo (location);

					report.Info.Title		= "Analysis Report";
					report.Info.Author	= fvi.CompanyName;
					report.Info.Copyright	= fvi.LegalCopyright;
				}
			}

			// Initialise section
			InitialiseSection ();

			// Initialise header
			InitialiseHeader ();
		}

		/// <summary>
		/// Initialise Section
		/// </summary>
		private void InitialiseSection ()
		{
			// Create section
			section = report.AddSection ();

			// Set page size to A4
			section.Size	= PageSize.A4;

			// Set margins
			section.Spacings.All	= 35F;

			// Page Numbering: in a footer repeated on every page, the first included, counted from 1.
			// The number takes no room, so the footer is given its height; right-aligned 10 points
			// inside the right margin.
			IFooter footer = section.AddFooter ();
			footer.Height = new DirectHeight (20);
			IPageNumber pageNumbering			= footer.AddPageNumber (section.Size.Width - section.Spacings.Left - section.Spacings.Right - 10F, 0F);
			pageNumbering.Style		= new Style (new Fonts.Arial (12F), Brushes.Black);
			// i18n: reportnumbering
			pageNumbering.Template= Resources.ReportNumbering;
			pageNumbering.Alignment	= NumberAlignment.Right;
		}

		/// <summary>
		/// Initialise Header
		/// </summary>
		private void InitialiseHeader ()
		{
			// Initialise Header
			header				= section.AddHeader ();
			header.Height = new DirectHeight (50);
			header.Repeat	= true;

			Obmevel.Graphics.Image image	= new Obmevel.Graphics.Image (logoFileName);
			// Right-aligns the logo inside the right margin: with page width 600, margin 35 and
			// image width 100, x = 465.
			header.AddImage (image, section.Size.Width - section.Spacings.Right - image.Width, 0);

			// Add Version info and date to Header
			Assembly assembly = Assembly.GetExecutingAssembly ();
			// Without an assembly location the header keeps only the logo.
			if (assembly == null || assembly.Location == null)
			{
				return;
			}

			FileVersionInfo fvi	= FileVersionInfo.GetVersionInfo (assembly.Location);
			string version			= fvi.FileMajorPart.ToString (System.Globalization.CultureInfo.InvariantCulture)
												+ "."
												+ fvi.FileMinorPart.ToString (System.Globalization.CultureInfo.InvariantCulture);

			IText text = header.AddText (0, 0);
			text.Style = headerStyle;
			// i18n: reportversion
			text.AddContent (string.Format (System.Globalization.CultureInfo.InvariantCulture,
																			Resources.ReportVersionFormat,
																			fvi.ProductName,
																			version));

			text = header.AddText (0, 12);
			text.Style = headerStyle;
			// The zone name follows whether daylight saving is in effect at the moment the report
			// is built.
			string time_zone = System.TimeZone.CurrentTimeZone.StandardName;
			if (System.TimeZone.CurrentTimeZone.IsDaylightSavingTime(System.DateTime.Now))
			{
				time_zone = System.TimeZone.CurrentTimeZone.DaylightName;
			}
			// i18n: reportdate
			text.AddContent (string.Format (System.Globalization.CultureInfo.InvariantCulture,
																			Resources.ReportDate,
																			System.DateTime.Now.ToLocalTime().ToShortTimeString (),
																			System.DateTime.Now.ToLocalTime().ToShortDateString (),
																			time_zone));
		}

		/// <summary>
		/// Static, so every report shares the same header style.
		/// </summary>
		protected static Style headerStyle = new Style (new Fonts.Arial (8), Brushes.Black);
	}
}
