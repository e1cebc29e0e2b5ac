/*
 * Immutable element holding the text after "<?" up to "?>" or a bare '>', with neither delimiter
 * included.
 */
using System;

namespace Obmevel.Readers.HTML {
	internal class Instruction : Element {

		private string _content;

		public Instruction(string content) {
			_content = content;
		}

		public override ElementType Type {
			get { return ElementType.Instruction; }
		}

		public string Content {
			get { return _content; }
		}

	}

}
