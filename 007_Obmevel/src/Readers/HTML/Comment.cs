/*
 * Immutable element carrying the comment text Reader collected before the closing "-->", exposed
 * read-only.
 */
using System;

namespace Obmevel.Readers.HTML {
	class Comment : Element {

		private string _text;

		public Comment (string text) {
			_text = text;
		}

		public override ElementType Type {
			get { return ElementType.Comment; }
		}

		public string Text {
			get { return _text; }
		}

	}

}
