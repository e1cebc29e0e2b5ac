/*
 * Typed list of section watermarks, adding nothing to List<Watermark>.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Section
{
	internal class WatermarkCollection:List<Watermark>
	{
		public WatermarkCollection() {}
	}
}
