/*
 * Bundles the PDF-only settings: info, encryption and viewer objects, each created once and
 * reached through read-only properties, plus a colour space that defaults to RGB. Page.Publish
 * maps the colour space onto the PDF document's own enum.
 */
namespace Obmevel.Express.PDF
{
	internal class Preferences : IPreferences
	{
		private IInfo _info;
		private IEncryptor _encryptor;
		private IViewer _viewer;

		private ColorSpace _colorSpace;

		public Preferences()
		{
			_info = new Info();
			_encryptor = new Encryptor();
			_viewer = new Viewer();

			_colorSpace = ColorSpace.RGB;
		}

		//-------------------------------------------------

		public IInfo Info
		{
			get { return _info; }
		}

		public IEncryptor Encryptor
		{
			get { return _encryptor; }
		}

		public IViewer Viewer
		{
			get { return _viewer; }
		}

		public ColorSpace ColorSpace
		{
			get { return _colorSpace; }

			set { _colorSpace = value; }
		}

	}
}
