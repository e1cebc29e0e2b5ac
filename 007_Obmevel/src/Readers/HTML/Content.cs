/*
 * Immutable element holding one run of text without whitespace or '<', with escapes already
 * decoded by Reader.
 */
using System;

namespace Obmevel.Readers.HTML {
	internal class Content : Element {

		private string _text;

		public Content(string text) {
			_text = text;
		}

		public override ElementType Type {
			get { return ElementType.Content; }
		}

		public string Text {
			get { return _text; }
		}

	}

}
