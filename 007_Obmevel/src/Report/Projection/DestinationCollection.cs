/*
 * Plain ordered list of the destinations that bookmarks and links point at.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Projection
{
	internal class DestinationCollection : List<Destination>
	{
		public DestinationCollection()
		{
		}
	}
}
