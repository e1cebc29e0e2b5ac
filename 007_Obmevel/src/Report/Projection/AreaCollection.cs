/*
 * A plain list of areas with no behaviour beyond List<Area>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Projection
{
	internal class AreaCollection : List<Area>
	{
		public AreaCollection()
		{
		}
	}
}
