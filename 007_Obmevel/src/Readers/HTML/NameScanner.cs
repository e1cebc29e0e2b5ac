/*
 * Matches one fixed escape name character by character, becoming Accepted on its last character
 * and inactive at the first mismatch.
 */
namespace Obmevel.Readers.HTML {
	class NameScanner : Scanner {

		private string _name;

		public NameScanner(string name, char ch) {
			_name = name;
			_ch = ch;
		}

		public string Name {
			get { return _name; }
		}

		public override void Process(char ch) {
			if (_active) {
				_active   = false;
				_accepted = false;
				char name = _name[_position];
				_position++;
				if (ch == name) {
					if (_position == _name.Length) {
						_accepted = true;
					}
					else {
						_active = true;
					}
				}
			}
		}

	}

}
