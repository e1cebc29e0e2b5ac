/*
 * Holds one PDF and one XPS preferences object, each created once and returned by a read-only
 * property so settings are edited in place. The aliases name the nested preference namespaces.
 */
namespace Obmevel.Express
{
    using PDF = Obmevel.Report.Preferences.PDF;
    using XPS = Obmevel.Report.Preferences.XPS;

	internal class Preferences : IPreferences
	{
		private PDF.IPreferences _pdf;
		private XPS.IPreferences _xps;

		public Preferences()
		{
			_pdf = new PDF.Preferences();
			_xps = new XPS.Preferences();
		}

		//-------------------------------------------------

		public PDF.IPreferences PDF
		{
			get { return _pdf; }
		}

		public XPS.IPreferences XPS
		{
			get { return _xps; }
		}
	}
}
