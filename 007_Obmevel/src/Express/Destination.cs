namespace Obmevel.Express
{
	/// <summary>
	/// This class represents a concrete destination.
	/// </summary>
	internal class Destination
	{
		#region Fields

		/// <summary>
		/// A destination is a point on a page; after the parameterless constructor the page is null
		/// and both coordinates are zero until set.
		/// </summary>
		private Page _page;
		private float _x;
		private float _y;

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the Destination class.
		/// </summary>
		public Destination()
		{
		}


		/// <summary>
		/// Initializes a new instance of the Destination class.
		/// </summary>
		/// <param name="page">Reference to the page.</param>
        /// <param name="x">Horizontal coordinate of the point.</param>
        /// <param name="y">Vertical coordinate of the point.</param>
		public Destination(Page page, float x, float y)
		{
			_page = page;
			_x = x;
			_y = y;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the page reference.
		/// </summary>
		public Page Page
		{
			get	{ return _page;	}
			set	{ _page = value; }
		}


		/// <summary>
		/// Gets or sets the x coordinate.
		/// </summary>
		public float X
		{
			get	{ return _x; }
			set	{ _x = value; }
		}


		/// <summary>
		/// Gets or sets the y coordinate.
		/// </summary>
		public float Y
		{
			get {	return _y;	}
			set	{ _y = value; }
		}


		#endregion
	}
}
