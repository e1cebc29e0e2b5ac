/*
 * Splits HTML text into elements, one per call to Next: tags with attributes, comments,
 * declarations, instructions, text runs with decoded escapes and single whitespace characters. All
 * helpers read through ReadChar and back up with UnreadChar over a window of recent characters, so
 * each can peek ahead and leave the next element's first character unread.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using Obmevel.Utils;

namespace Obmevel.Readers.HTML {
	class Reader {

		private System.IO.TextReader _reader;

		/// <summary>
		/// ReadEscape resets and tries every scanner here in order, including any added through
		/// Escapes.
		/// </summary>
		private ScannerCollection _escapes;

		/// <summary>
		/// Window of the last 25 characters read; _position indexes it and equals Count unless
		/// characters were pushed back.
		/// </summary>
		private List<int> _buffer;
		private int _capacity;
		private int _position;

		public Reader(System.IO.TextReader reader) {
			_reader = reader;

			_escapes = new ScannerCollection();

			// Names end with ';', so "&amp" without it stays literal text.
			_escapes.Add(new NameScanner("amp;"	, '&'));
			_escapes.Add(new NameScanner("gt;"	, '>'));
			_escapes.Add(new NameScanner("lt;"	, '<'));
			_escapes.Add(new NameScanner("nbsp;", ' '));
			_escapes.Add(new NameScanner("tab;"	, '\t'));
			_escapes.Add(new NameScanner("quot;", '"'));
			_escapes.Add(new NameScanner("apos;", '\''));
			_escapes.Add(new NameScanner("cent;", '¢'));
			_escapes.Add(new NameScanner("pound;", '£'));
			_escapes.Add(new NameScanner("curren;", '¤'));
			_escapes.Add(new NameScanner("yen;", '¥'));
			_escapes.Add(new NameScanner("copy;", '©'));
			_escapes.Add(new NameScanner("acute;", '´'));
			_escapes.Add(new NameScanner("middot;", '·'));
			_escapes.Add(new NumberScanner());

			_buffer = new List<int>(25);
			_capacity = 25;
		}

		public ScannerCollection Escapes {
			get { return _escapes; }
		}

		/// <summary>
		/// Null means end of input or malformed markup; "&lt;&gt;" gives null with '&gt;' left
		/// unread.
		/// </summary>
		public Element Next() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			if (ich == '<') {
				SkipWhiteSpaces();
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
				switch (ich) {
					case '/' : {
						return ReadEndTag();
					}
					case '!' : {
						return ReadExclam();
					}
					case '?' : {
						return ReadInstruction();
					}
					default : {
						UnreadChar();
						return ReadStartTag();
					}
				}
			}
			else {
				UnreadChar();
				return ReadContent();
			}
		}

		/// <summary>
		/// Replays pushed-back characters first; otherwise reads from the source and records the
		/// character, dropping the oldest once 25 are held while _position stays 25. After 26 reads
		/// the window holds reads 2 to 26, so two UnreadChar calls followed by ReadChar return read
		/// 25.
		/// </summary>
		private int ReadChar() {
			int ich = -1;
			if (_position < _buffer.Count) {
				ich = _buffer[_position];
				_position++;
			}
			else {
				ich = _reader.Read();
				// End of input is neither recorded nor counted, so UnreadChar after -1 would step
				// back over a real character.
				if (ich != -1) {
					if (_position < _capacity) {
						_buffer.Add(ich);
						_position++;
					}
					else {
						_buffer.RemoveAt(0);
						_buffer.Add(ich);
					}
				}
			}
			return ich;
		}

		/// <summary>
		/// Clamps at 0, so backing up past the 25 kept characters stops at the oldest.
		/// </summary>
		private void UnreadChar() {
			_position--;
			if (_position < 0) {
				_position = 0;
			}
		}

		private bool IsWhiteSpace(int ch) {
			if ((ch == ' ') || (ch == '\t') || (ch == '\r') || (ch == '\n')) {
				return true;
			}
			return false;
		}

		private bool IsNameChar(int ch) {
			if (((ch >= 'a') && (ch <= 'z')) ||
				((ch >= 'A') && (ch <= 'Z')) ||
				((ch >= '0') && (ch <= '9')) ||
				(ch == '_') || (ch == '-') || (ch == '.') || (ch == ':')) {
				return true;
			}
			return false;
		}

		private void SkipWhiteSpaces() {
			int ich = ReadChar();
			while (IsWhiteSpace(ich)) {
				ich = ReadChar();
			}
			if (ich != -1) {
				UnreadChar();
			}
		}

		/// <summary>
		/// Called after '&amp;' is consumed; feeds lowercased characters to every scanner until one
		/// accepts or none stays active, so "gt;" returns '&gt;' on ';'. Otherwise all characters
		/// read are pushed back and '&amp;' is returned, leaving them to be read as plain text.
		/// </summary>
		private char ReadEscape() {
			foreach (Scanner scanner in _escapes) {
				scanner.Reset();
			}
			bool scan = true;
			int pos   = 0;
			while (scan) {
				int ich = ReadChar();
				if (ich == -1) {
					break;
				}
				scan = false;
				pos++;
				foreach(Scanner scanner in _escapes) {
					// Characters are lower-cased first, so "&AMP;" decodes too.
					scanner.Process(char.ToLower((char)ich));
					if (scanner.Accepted) {
						return scanner.Char;
					}
					else if (scanner.Active) {
						scan = true;
					}
				}
			}
			while(pos > 0) {
				UnreadChar();
				pos--;
			}
			return '&';
		}

		/// <summary>
		/// Null if no name character comes first or input ends inside the name; the stopping
		/// character is pushed back.
		/// </summary>
		private string ReadName() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer();
			while (IsNameChar(ich)) {
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			UnreadChar();
			if (buffer.Count > 0) {
				return buffer.ToString();
			}
			return null;
		}

		/// <summary>
		/// Unquoted value ending at whitespace or '&gt;', which is pushed back; null if empty or
		/// cut off by end of input.
		/// </summary>
		private string ReadValue() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer();
			while (!IsWhiteSpace(ich) && (ich != '>')) {
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			UnreadChar();
			if (buffer.Count > 0) {
				return buffer.ToString();
			}
			return null;
		}

		/// <summary>
		/// Consumes the closing quote and turns inner whitespace into spaces; unlike the unquoted
		/// form it returns the buffer even when empty.
		/// </summary>
		private string ReadValue(int quote) {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer(15);
			while (ich != quote) {
				if (IsWhiteSpace(ich)) {
					ich = ' ';
				}
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			return buffer.ToString();
		}

		/// <summary>
		/// Without '=' the name becomes a valueless attribute; '=' then '&gt;' or a missing value
		/// gives null, which makes ReadStartTag discard the tag.
		/// </summary>
		private Attribute ReadAttribute() {
			string name = ReadName();
			if (name == null) {
				return null;
			}
			SkipWhiteSpaces();
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			Attribute attribute = null;
			if (ich == '=') {
				SkipWhiteSpaces();
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
				string value = null;
				switch (ich) {
					case '"'	:
					case '\''	: {
						value = ReadValue(ich);
						break;
						}
					default: {
						if (ich == '>') {
							return null;
						}
						else {
							UnreadChar();
							value = ReadValue();
						}
						break;
					}
				}
				if (value != null) {
					attribute = new Attribute(name, value);
				}
			}
			else {
				UnreadChar();
				attribute = new Attribute(name);
			}
			return attribute;
		}

		private Element ReadStartTag() {
			SkipWhiteSpaces();
			string name = ReadName();
			if (name == null) {
				return null;
			}
			StartTag tag = new StartTag(name);
			while (true) {
				SkipWhiteSpaces();
				int ich = ReadChar();
				if (ich == -1) {
					return null;
				}
				switch (ich) {
					case '/': {
						// '/' only sets Closed and the loop continues, so "<br/>" and "<br / >"
						// both end at '>'.
						tag.Closed = true;
						break;
					}
					case '>': {
						tag.Attributes.UpdateItems();
						return tag;
					}
					default: {
						UnreadChar();
						Attribute attribute = ReadAttribute();
						if (attribute == null) {
							return null;
						}
						tag.Attributes.Add(attribute);
						break;
					}
				}
			}
		}

		private Element ReadEndTag() {
			SkipWhiteSpaces();
			string name = ReadName();
			if (name == null) {
				return null;
			}
			SkipWhiteSpaces();
			int ich = ReadChar();
			if (ich != '>') {
				return null;
			}
			return new EndTag(name);
		}

		private Element ReadContent() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			// A whitespace character becomes its own element, so "a  b" yields Content, two
			// WhiteSpace, Content.
			if (IsWhiteSpace(ich)) {
				return new WhiteSpace((char)ich);
			}
			CharBuffer buffer = new CharBuffer(15);
			while (!IsWhiteSpace(ich) && (ich != '<')) {
				if (ich == '&') {
					buffer.Add(ReadEscape());
				}
				else {
					buffer.Add((char)ich);
				}
				ich = ReadChar();
				if (ich == -1) {
					break;
				}
			}
			if (ich != -1) {
				UnreadChar();
			}
			return new Content(buffer.ToString());
		}

		/// <summary>
		/// Called after "&lt;!"; the peeked character is pushed back so the chosen reader sees it.
		/// </summary>
		private Element  ReadExclam() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			if (ich == '-') {
				UnreadChar();
				return ReadComment();
			}
			else {
				UnreadChar();
				return ReadDeclaration();
			}
		}

		/// <summary>
		/// Text starts with the first '-' and ends before "--&gt;", so "&lt;!--x--&gt;" gives
		/// "--x"; a '-' not followed by "-&gt;" is kept by pushing the peeked characters back.
		/// </summary>
		private Element ReadComment() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer();
			while (true) {
				if (ich == '-') {
					int ch = ReadChar();
					if (ch == -1) {
						return null;
					}
					if (ch == '-') {
						ch = ReadChar();
						if (ch == -1) {
							return null;
						}
						if (ch == '>') {
							break;
						}
						UnreadChar();
					}
					UnreadChar();
				}
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			return new Comment(buffer.ToString());
		}

		/// <summary>
		/// Collects everything up to the first '&gt;', excluding it, so "&lt;!DOCTYPE html&gt;"
		/// gives "DOCTYPE html".
		/// </summary>
		private Element ReadDeclaration() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer();
			while (ich != '>') {
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			return new Declaration(buffer.ToString());
		}

		/// <summary>
		/// Ends at "?&gt;" or at any bare '&gt;', neither kept, so "&lt;?xml v?&gt;" gives "xml v".
		/// </summary>
		private Element ReadInstruction() {
			int ich = ReadChar();
			if (ich == -1) {
				return null;
			}
			CharBuffer buffer = new CharBuffer();
			while (ich != '>') {
				if (ich == '?') {
					int ch = ReadChar();
					if (ch == -1) {
						return null;
					}
					if (ch == '>') {
						break;
					}
					UnreadChar();
				}
				buffer.Add((char)ich);
				ich = ReadChar();
				if (ich == -1) {
					return null;
				}
			}
			return new Instruction(buffer.ToString());
		}

	}

}
