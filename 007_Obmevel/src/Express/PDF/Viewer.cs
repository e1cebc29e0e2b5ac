/*
 * Six viewer display flags copied straight into the PDF document's viewer preferences on publish.
 * No constructor sets them, so all start false, the C# default for bool. The XPS branch of
 * Page.Publish does not read them.
 */
namespace Obmevel.Express.PDF
{
	internal class Viewer : IViewer
	{
		private bool _hideToolbar;
		private bool _hideMenubar;
		private bool _hideWindowUI;
		private bool _fitWindow;
		private bool _centerWindow;
		private bool _displayDocTitle;

		public bool HideToolbar
		{
			get { return _hideToolbar; }

			set { _hideToolbar = value; }
		}

		public bool HideMenubar
		{
			get { return _hideMenubar; }

			set { _hideMenubar = value; }
		}

		public bool HideWindowUI
		{
			get { return _hideWindowUI; }

			set { _hideWindowUI = value; }
		}

		public bool FitWindow
		{
			get { return _fitWindow; }

			set { _fitWindow = value; }
		}

		public bool CenterWindow
		{
			get { return _centerWindow; }

			set { _centerWindow = value; }
		}

		public bool DisplayDocTitle
		{
			get { return _displayDocTitle; }

			set { _displayDocTitle = value; }
		}

	}
}
