/*
 * Immutable element for a single whitespace character outside tags; Reader yields one per
 * character.
 */
using System;

namespace Obmevel.Readers.HTML {
	internal class WhiteSpace : Element {

		private char _ch;

		public WhiteSpace(char ch) {
			_ch = ch;
		}

		public override ElementType Type {
			get { return ElementType.WhiteSpace; }
		}

		public char Char {
			get { return _ch; }
		}

	}

}
