/*
 * Plain ordered list holding the laid-out sections of a projection.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Projection
{
	internal class SectionCollection : List<Section>
	{
		public SectionCollection()
		{
		}
	}
}
