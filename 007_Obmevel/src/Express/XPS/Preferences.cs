/*
 * Holds the XPS info settings, created once and reached through a read-only property.
 */
namespace Obmevel.Express.XPS
{
	internal class Preferences : IPreferences
	{
		private IInfo _info;

		public Preferences()
		{
			_info = new Info();
		}

		//-------------------------------------------------

		public IInfo Info
		{
			get { return _info; }
		}
	}
}
