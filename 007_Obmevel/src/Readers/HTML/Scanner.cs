/*
 * Base state machine for escape decoding: Reset before each escape, then Process one character at
 * a time until Accepted gives Char or Active turns false.
 */
using System;

namespace Obmevel.Readers.HTML {
	class Scanner {

		protected bool _active;
		protected bool _accepted;
		protected int _position;

		protected char _ch;

		public Scanner() {
			_active = true;
		}

		public bool Active {
			get { return _active; }
		}

		public bool Accepted {
			get { return _accepted; }
		}

		public char Char {
			get { return _ch; }
		}

		public virtual void Process(char ch) { }

		public virtual void Reset() {
			_active   = true;
			_accepted = false;
			_position = 0;
		}

	}

}
