/*
 * A plain list of pages with no behaviour beyond List<Page>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Projection
{
	internal class PageCollection : List<Page>
	{
		public PageCollection()
		{
		}
	}
}
