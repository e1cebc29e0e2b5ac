namespace Obmevel.Report.Projection
{
	/// <summary>
	/// Pages laid out for one report section, in page order.
	/// </summary>
	internal class Section
	{
		private Projection _projection;
		private PageCollection _pages;

		public Section(Projection projection)
		{
			_projection = projection;
			_pages = new PageCollection();
		}

		public Projection Projection
		{
			get { return _projection; }
		}

		public PageCollection Pages
		{
			get { return _pages; }
		}

		public Page AddPage(float width, float height)
		{
			var page = new Page(this, width, height);
			_pages.Add(page);
			return page;
		}
	}
}
