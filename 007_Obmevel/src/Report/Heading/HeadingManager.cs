/*
 * Creates Heading objects and appends each one to the collection made in the constructor. It then
 * returns the new heading so the caller can fill it.
 */
using Obmevel.Report.Style;

using Obmevel.Report.Text;

namespace Obmevel.Report.Heading {
	public class HeadingManager : IHeadingManager {

		private IHeadingCollection _headings;

		public HeadingManager() {
			_headings = new HeadingCollection();
		}


		public IHeadingCollection Headings {
			get { return _headings; }
		}

		public IHeading AddHeading() {
			Heading h = new Heading();
			_headings.Add(h);
			return h;
		}

		public IHeading AddHeading(int level, IText text) {
			Heading h = new Heading(level, text);
			_headings.Add(h);
			return h;
		}
		
	}

}
