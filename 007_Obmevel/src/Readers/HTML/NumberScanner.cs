/*
 * Decodes decimal escapes: for "&#65;" it sees '#', builds 65 from the digits, and on ';' yields
 * 'A'.
 */
using System;

using Obmevel.Utils;

namespace Obmevel.Readers.HTML {
	class NumberScanner : Scanner {

		private int _value;

		public override void Process(char ch) {
			if (_active) {
				_active   = false;
				_accepted = false;
				if ((_position == 0) && (ch == '#')) {
					_active = true;
				}
				if (char.IsDigit(ch)) {
					_value *= 10;
					_value += Converter.ToDigit(ch);
					_active = true;
				}
				// ';' counts only after two earlier characters, so "&#;" fails while "&66;"
				// passes.
				if ((_position > 1) && (ch == ';')) {
					_ch = (char)_value;
					_accepted = true;
				}
				_position++;
			}
		}

		public override void Reset() {
			_value = 0;
			base.Reset();
		}

	}
}
