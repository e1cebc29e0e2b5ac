/*
 * Ordered list of scanners that Reader tries on each escape.
 */
using System.Collections.Generic;

namespace Obmevel.HTML
{
	public class ScannerCollection : List<Scanner>
	{
	}
}
