/*
 * Holds the report's sections in order and numbers their pages.
 */
namespace Obmevel.Report.Projection
{
	internal class Projection
	{
		private int _pageCount;
		private SectionCollection _sections;

		public Projection()
		{
			_sections = new SectionCollection();
		}

		public SectionCollection Sections
		{
			get { return _sections; }
		}

		public int PageCount
		{
			get { return _pageCount; }
		}

		public Section AddSection()
		{
			var section = new Section(this);
			_sections.Add(section);
			return section;
		}

		/// <summary>
		/// Renumbers every page from scratch, so call it after pages change: AbsoluteIndex counts
		/// across all sections and RelativeIndex restarts at 0 in each. Example: sections of 2 and
		/// 3 pages give absolute 0 to 4, relative 0, 1, 0, 1, 2, and PageCount 5.
		/// </summary>
		public void Update()
		{
			_pageCount = 0;

			var absoluteIndex = 0;

			foreach (var section in _sections) {
				var relativeIndex = 0;
				foreach (var page in section.Pages) {
					page.AbsoluteIndex = absoluteIndex++;
					page.RelativeIndex = relativeIndex++;
					_pageCount++;
				}
			}
		}
	}
}
