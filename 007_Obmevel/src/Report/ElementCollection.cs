/*
 * Defines a list of Element items, adding nothing beyond List<Element> behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Report
{
	class ElementCollection : List<Element>
	{
	}
}
