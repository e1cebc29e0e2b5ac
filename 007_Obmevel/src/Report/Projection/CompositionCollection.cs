/*
 * A plain list of compositions with no behaviour beyond List<Composition>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Projection
{
	internal class CompositionCollection : List<Composition>
	{
		public CompositionCollection()
		{
		}
	}
}
