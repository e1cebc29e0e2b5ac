using Obmevel.Graphics;

namespace Obmevel.Express
{
	/// <summary>
	/// This class is the abstract base class for all report elements.
	/// </summary>
	internal abstract class Element
	{
		#region Fields

		protected Page _page;
		protected string _id;

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the Element class.
		/// </summary>
		/// <param name="page">Reference to the page.</param>
		public Element(Page page)
		{
			_page = page;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets reference to the page.
		/// </summary>
		public Page Page
		{
			get	{ return _page; }
		}


		/// <summary>
		/// Gets or sets the element name.
		/// </summary>
		public string Id
		{
			get	{ return _id; }
			set
            {
                // The old id is unregistered before the new one is stored, so the report's Ids
                // never keep a name this element no longer carries.
                if (_id != null)
                {
                    _page.Report.Ids.Remove(_id);
                }
                _id = value;
                // A null id means the element is unnamed, so nothing is registered for it.
                if (_id != null)
                {
                    _page.Report.Ids.Add(_id, this);
                }
            }
		}


		#endregion

		#region Methods

		/// <summary>
		/// Gets the destination of the element.
		/// </summary>
		/// <returns>The destination.</returns>
		public virtual Destination GetDestination()
		{
			// By default an element's destination is the origin of its page; subclasses may
			// override this to point elsewhere.
			return new Destination(_page, 0.0f, 0.0f);
		}


		/// <summary>
		/// Draws the element.
		/// </summary>
		/// <param name="graphics">Interface to graphics.</param>
		public virtual void Draw(IGraphics graphics)
		{
		}


        /// <summary>
        /// Walks the report tree processing elements according to the visitor pattern.
        /// </summary>
        /// <param name="visitor">Reference to the visitor.</param>
        public virtual void Process(Visitor visitor)
        {
        }

		#endregion
	}
}
