namespace Obmevel.Report.Projection
{
	/// <summary>
	/// Place on a laid-out page that a bookmark or link points at, in points from the page's
	/// top-left corner.
	/// </summary>
	internal class Destination
	{
		private Page _page;
		private float _x;
		private float _y;

		public Destination(Page page, float x, float y)
		{
			_page = page;
			_x = x;
			_y = y;
		}

		public Page Page
		{
			get { return _page; }
		}

		public float X
		{
			get { return _x; }
		}

		public float Y
		{
			get { return _y; }
		}
	}
}
