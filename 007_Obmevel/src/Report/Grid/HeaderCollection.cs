/*
 * Typed list of grid headers, adding nothing beyond List<Header>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	internal class HeaderCollection: List<Header>
	{
	}
}
