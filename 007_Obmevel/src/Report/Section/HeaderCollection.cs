/*
 * Typed list of section headers, adding nothing to List<Header>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Section
{
	internal class HeaderCollection:List<Header>
	{
		public HeaderCollection() {}
	}
}
