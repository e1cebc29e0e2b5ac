/*
 * Immutable element for a closing tag, holding only the name read between "</" and '>'.
 */
using System;

namespace Obmevel.Readers.HTML {
	internal class EndTag : Element {

		private string _name;

		public EndTag(string name) {
			_name = name;
		}

		public override ElementType Type {
			get { return ElementType.EndTag; }
		}

		public string Name {
			get { return _name; }
		}

	}

}
