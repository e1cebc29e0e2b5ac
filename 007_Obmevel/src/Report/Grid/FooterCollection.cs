/*
 * Typed list of grid footers, adding nothing beyond List<Footer>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	internal class FooterCollection: List<Footer>
	{
	}
}
