namespace Obmevel.Report.Target
{
	/// <summary>
	/// Implements IDestination.
	/// </summary>
	public class Destination : IDestination
	{
		/// <summary>
		/// Both coordinates default to 0 and are in points.
		/// </summary>
		private float _x;
		private float _y;

		/// <summary>
		/// Null until the page holding the target is known.
		/// </summary>
		private Projection.IPage _page;

		/// <summary>
		/// Sole constructor.
		/// </summary>
		public Destination()
		{
			_x = 0;
			_y = 0;

			_page = null;
		}

		/// <summary>
		/// Left position of target on page. The value measures in points.
		/// </summary>
		public float X
		{
			get { return _x; }
			set { _x = value; }
		}

		/// <summary>
		/// Top position of target on page. The value measures in points.
		/// </summary>
		public float Y
		{
			get { return _y; }
			set { _y = value; }
		}

		/// <summary>
		/// Could provide the page on which target detected.
		/// </summary>
		public Projection.IPage Page
		{
			get { return _page; }
			set { _page = value; }
		}
	}
}
