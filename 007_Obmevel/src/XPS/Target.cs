/*
 * Names a point on a page that bookmarks can jump to, and identifies that point by page and
 * coordinates rather than by its number.
 */
namespace Obmevel.XPS
{
	internal class Target
	{
		private int _index;
		private Page _page;
		private float _x;
		private float _y;

		public Target(int index, Page page, float x, float y)
		{
			_index = index;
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

		public string ResourceName()
		{
			return "Target" + _index;
		}

		/// <summary>
		/// Equality uses the page reference and exact coordinates but ignores the index. This lets
		/// Document.GetTarget probe with a freshly numbered instance and find an earlier target at
		/// the same spot.
		/// </summary>
		public override int GetHashCode()
		{
			return _page.GetHashCode() ^ _x.GetHashCode() ^ _y.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (obj == this)
				return true;
			if (obj is Target)
			{
				Target target = (Target)obj;

				if (_page == target.Page && _x == target.X && _y == target.Y)
					return true;
			}

			return false;
		}
	}
}
