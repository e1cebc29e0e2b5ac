/*
 * A plain ordered list of pages, adding nothing to List<Page>.
 */
using System.Collections.Generic;

namespace Obmevel.Express
{
	internal class PageCollection : List<Page>
	{
		public PageCollection()
		{
		}
	}
}
