using System.Collections.Generic;

namespace Obmevel.Express
{
	/// <summary>
	/// This class represents a collection of elements.
	/// </summary>
	internal class ElementCollection : List<Element>
	{
        #region Construction

		/// <summary>
		/// Initializes a new instance of the ElementCollection class.
		/// </summary>
		public ElementCollection()
		{
		}

		#endregion
	}
}
