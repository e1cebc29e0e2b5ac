/*
 * Plain list of scanners; Reader tries them in insertion order on every character.
 */
using System.Collections.Generic;

namespace Obmevel.Readers.HTML {
	class ScannerCollection : List<Scanner> {
	}

}
