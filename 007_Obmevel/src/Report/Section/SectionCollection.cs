/*
 * Typed list of sections, adding nothing to List<Section>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Section
{
	internal class SectionCollection:List<Section>
	{
		public SectionCollection() {}
	}
}
