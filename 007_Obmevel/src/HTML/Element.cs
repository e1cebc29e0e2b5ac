/*
 * Abstract base of the items Reader returns, each reporting its kind through Type.
 */
using System;

namespace Obmevel.HTML
{
	public abstract class Element
	{
		public abstract ElementType Type
		{
			get;
		}

		/*
		 * construction
		 */
		protected Element()
		{
		}
	}
}
