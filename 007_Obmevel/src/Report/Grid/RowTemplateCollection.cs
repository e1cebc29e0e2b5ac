/*
 * Typed list of row templates, adding nothing beyond List<RowTemplate>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
	internal class RowTemplateCollection: List<RowTemplate>
	{
	}
}
