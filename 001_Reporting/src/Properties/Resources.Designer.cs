using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

namespace Reporting.Properties
{
	[DebuggerNonUserCode]
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	internal class Resources
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		internal Resources()
		{
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					ResourceManager resourceManager = new ResourceManager("Reporting.Properties.Resources", typeof(Resources).Assembly);
					resourceMan = resourceManager;
				}
				return resourceMan;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static string BandFormat
		{
			get
			{
				return ResourceManager.GetString("BandFormat", resourceCulture);
			}
		}

		internal static string BandTableTitle
		{
			get
			{
				return ResourceManager.GetString("BandTableTitle", resourceCulture);
			}
		}

		internal static string GelDataReportTitle
		{
			get
			{
				return ResourceManager.GetString("GelDataReportTitle", resourceCulture);
			}
		}

		internal static string GelDataReportTitleForDS
		{
			get
			{
				return ResourceManager.GetString("GelDataReportTitleForDS", resourceCulture);
			}
		}

		internal static string LaneDataReportTitle
		{
			get
			{
				return ResourceManager.GetString("LaneDataReportTitle", resourceCulture);
			}
		}

		internal static string LaneDataReportTitleForDS
		{
			get
			{
				return ResourceManager.GetString("LaneDataReportTitleForDS", resourceCulture);
			}
		}

		internal static string LaneTableChannelTitle
		{
			get
			{
				return ResourceManager.GetString("LaneTableChannelTitle", resourceCulture);
			}
		}

		internal static string LaneTableTitle
		{
			get
			{
				return ResourceManager.GetString("LaneTableTitle", resourceCulture);
			}
		}

		internal static string MWCurveDataReportTitle
		{
			get
			{
				return ResourceManager.GetString("MWCurveDataReportTitle", resourceCulture);
			}
		}

		internal static string PDFCannotOpen
		{
			get
			{
				return ResourceManager.GetString("PDFCannotOpen", resourceCulture);
			}
		}

		internal static string ProgramName
		{
			get
			{
				return ResourceManager.GetString("ProgramName", resourceCulture);
			}
		}

		internal static string ProgramRunning
		{
			get
			{
				return ResourceManager.GetString("ProgramRunning", resourceCulture);
			}
		}

		internal static string QCalCurveDataReportTitle
		{
			get
			{
				return ResourceManager.GetString("QCalCurveDataReportTitle", resourceCulture);
			}
		}

		internal static string RectangleFormat
		{
			get
			{
				return ResourceManager.GetString("RectangleFormat", resourceCulture);
			}
		}

		internal static string ReportDate
		{
			get
			{
				return ResourceManager.GetString("ReportDate", resourceCulture);
			}
		}

		internal static string ReportNumbering
		{
			get
			{
				return ResourceManager.GetString("ReportNumbering", resourceCulture);
			}
		}

		internal static string ReportVersionFormat
		{
			get
			{
				return ResourceManager.GetString("ReportVersionFormat", resourceCulture);
			}
		}

		internal static string Unapproved
		{
			get
			{
				return ResourceManager.GetString("Unapproved", resourceCulture);
			}
		}
	}
}
