/*
 * Immutable element holding the raw text after "<!" up to the first '>', such as a doctype,
 * undecoded.
 */
using System;

namespace Obmevel.Readers.HTML {
	internal class Declaration : Element {

		private string _content;

		public Declaration(string content) {
			_content = content;
		}

		public override ElementType Type {
			get { return ElementType.Declaration; }
		}

		public string Content {
			get { return _content; }
		}

	}

}
