/*
 * Tokenizes HTML read from a TextReader. Each Next call returns one start tag, end tag, comment,
 * declaration, instruction, single whitespace character or run of text. All reading goes through
 * ReadChar and UnreadChar, which replay recently read characters so the Read* helpers can peek
 * ahead and back off. Next returns null at end of input and also when a construct cannot be
 * completed.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Obmevel.Utils;

namespace Obmevel.HTML
{
	public class Reader
	{
		private TextReader _reader;
		private ScannerCollection _escapes;
		
		/// <summary>
		/// _buffer keeps the last characters taken from _reader, at most _capacity of them.
		/// _position indexes the next one to replay and equals _buffer.Count when nothing has been
		/// pushed back.
		/// </summary>
		private List<int> _buffer;
		private int _capacity;
		private int _position;

		/*
		 * construction
		 */
		public Reader(TextReader reader)
		{
			if (reader == null) throw new ArgumentNullException("reader");
			_reader = reader;
			_escapes = new ScannerCollection();
			// Scanners are tried in this order, and the first one to accept wins.
			_escapes.Add(new NameScanner("amp;", '&'));
			_escapes.Add(new NameScanner("gt;", '>'));
			_escapes.Add(new NameScanner("lt;", '<'));
			_escapes.Add(new NameScanner("nbsp;", ' '));
			_escapes.Add(new NameScanner("tab;", '\t'));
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

		public ScannerCollection Escapes
		{
			get
			{
				return _escapes;
			}
		}

		public Element Next()
		{
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			// After '<' (60) and any whitespace, '/' (47) leads to an end tag, '!' (33) to a
			// comment or declaration and '?' (63) to an instruction. Any other character is pushed
			// back as the first character of a tag name.
			if (ch == 60)
			{
				SkipWhiteSpaces();
				ch = ReadChar();
				if (ch == -1) return null;//EOF
				switch (ch)
				{
					case 47:
						return ReadEndTag();
					case 33:
						return ReadExclam();
					case 63:
						return ReadInstruction();
					default:
						UnreadChar();
						return ReadStartTag();
				}
			}
			UnreadChar();
			return ReadContent();
		}

		/*
		 * Called to return next character from stream
		 */
		private int ReadChar()
		{
			int ch = -1;
			// Pushed-back characters are replayed first; otherwise a new character is read and
			// recorded. When the window is full, the oldest entry is dropped and _position stays
			// at 25. For example, after 30 reads the buffer holds characters 6 to 30, and after
			// one UnreadChar the next read returns character 30 again.
			if (_position < _buffer.Count)
			{
				ch = _buffer[_position];
				_position++;
			}
			else
			{
				ch = _reader.Read();
				if (ch != -1)
				{
					if (_position < _capacity)
					{
						_buffer.Add(ch);
						_position++;
					}
					else
					{
						_buffer.RemoveAt(0);
						_buffer.Add(ch);
					}
				}
			}
			return ch;
		}

		/*
		 * Called to move character reader one step back
		 */
		private void UnreadChar()
		{
			_position--;
			if (_position < 0) _position = 0;
		}

		/*
		 * Returns true if the specified char is white space
		 */
		private bool IsWhiteSpace(int ch)
		{
			switch (ch)
			{
				case 32:
				case 9:
				case 13:
				case 10:
					return true;
				default:
					return false;
			}
		}

		/*
		 * Returns true if specified char is valid name char
		 */
		private bool IsNameChar(int ch)
		{
			if (((ch >= 97) && (ch <= 122)) || ((ch >= 65) && (ch <= 90)) // a-z A-Z
				|| ((ch >= 48) && (ch <= 57)) || (ch == 95) || (ch == 45) || (ch == 46) || (ch == 58)) return true;
			else return false;
		}

		/*
		 * Advancess a steam to next position till all white spaces rotates
		 */
		private void SkipWhiteSpaces()
		{
			int ch = ReadChar();
			while (IsWhiteSpace(ch))
			{
				ch = ReadChar();
			}
			// A -1 is never stored, so pushing back after it would replay the previous character
			// instead.
			if (ch != -1) UnreadChar();
		}

		/*
		 * Returns char is the specified name is discovered
		 */
		private char ReadEscape()
		{
			// Runs just after '&' was consumed. Each character read goes to every scanner until
			// one accepts, or until none is still active. An accepting scanner's Char is returned
			// and the entity stays consumed: '&lt;' gives '<' and '&#65;' gives (char)65.
			foreach (Scanner scanner in _escapes)
			{
				scanner.Reset();
			}
			bool ok = true;
			int count = 0;
			while (ok)
			{
				int ch = ReadChar();
				if (ch == -1)
				{
					break;
				}
				ok = false;
				count++;
				foreach (Scanner scanner in _escapes)
				{
					// Characters are lowercased, so "&AMP;" decodes like "&amp;".
					scanner.Process(Char.ToLower((char)ch));
					if (scanner.Accepted) return scanner.Char;
					if (scanner.Active) ok = true;
				}
			}
			// No match: every consumed character is pushed back and a literal '&' is returned, so
			// the following text is read again as content.
			while (count > 0)
			{
				UnreadChar();
				count--;
			}
			return '&';
		}

		/*
		 * Returns name
		 */
		private string ReadName()
		{
			// Returns null for an empty name, or when input ends inside the name. The first
			// non-name character is pushed back for the caller.
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			CharBuffer buffer = new CharBuffer();
			while (IsNameChar(ch))
			{
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			UnreadChar();
			if (buffer.Count > 0) return buffer.ToString();
			return null;
		}

		/*
		 * Returns value
		 */
		private string ReadValue()
		{
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			CharBuffer buffer = new CharBuffer();
			while (!IsWhiteSpace(ch) && (ch != 62))
			{
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			UnreadChar();
			if (buffer.Count > 0) return buffer.ToString();
			return null;
		}

		/*
		 * Returns quoted value
		 */
		private string ReadValue(int quote)
		{
			// The closing quote is consumed. Tab, CR and LF become spaces, '&' is kept literally,
			// and an empty quoted value gives an empty string, not null.
			int ch = ReadChar();
			if (ch == -1) return null;
			CharBuffer buffer = new CharBuffer(15);
			while (ch != quote)
			{
				if(IsWhiteSpace(ch)) ch = 32;
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			return buffer.ToString();
		}

		/*
		 * Returns attribute
		 */
		private Attribute ReadAttribute()
		{
			// '=' (61) brings a value, with spaces allowed around it. Otherwise the character is
			// pushed back and a value-less attribute is returned. A '>' right after '=', or end of
			// input, returns null, which makes ReadStartTag drop the whole tag.
			string name = ReadName();
			if (name == null) return null;
			SkipWhiteSpaces();
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			Attribute attribute = null;
			if (ch == 61)
			{
				SkipWhiteSpaces();
				ch = ReadChar();
				if (ch == -1) return null;//EOF
				string value = null;
				switch (ch)
				{
					case 62:
						return null;
					case 34:
					case 39:
						value = ReadValue(ch);
						break;
					default:
						UnreadChar();
						value = ReadValue();
						break;
				}
				if(value != null) attribute = new Attribute(name, value);
			}
			else
			{
				UnreadChar();
				attribute = new Attribute(name);
			}
			return attribute;
		}

		/*
		 * Returns element
		 */
		private Element ReadStartTag()
		{
			SkipWhiteSpaces();
			string name = ReadName();
			if (name == null) return null;
			StartTag tag = new StartTag(name);
			while (true)
			{
				SkipWhiteSpaces();
				int ch = ReadChar();
				if (ch == -1) return null;//EOF
				// A '/' (47) anywhere before the '>' marks the tag Closed, as in '<br/>'. The loop
				// still ends only at '>' (62), and UpdateItems runs only once all attributes are
				// in.
				switch (ch)
				{
					case 62:
						tag.Attributes.UpdateItems();
						return tag;
					case 47:
						tag.Closed = true;
						break;
					default:
						UnreadChar();
						Attribute attribute = ReadAttribute();
						if (attribute != null) tag.Attributes.Add(attribute);
						else return null;
						break;
				}
			}
		}

		/*
		 * Returns end element
		 */
		private Element ReadEndTag()
		{
			// Needs a name, optional spaces, then '>'. Otherwise it returns null, and whatever was
			// read stays consumed.
			SkipWhiteSpaces();
			string name = ReadName();
			if (name == null) return null;
			SkipWhiteSpaces();
			int ch = ReadChar();//EOF
			if (ch == 62) return new EndTag(name);
			return null;
		}

		/*
		 * Returns content
		 */
		private Element ReadContent()
		{
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			// A leading whitespace character is returned alone. Otherwise text runs to whitespace,
			// '<' or end of input: 'a&lt;b c' gives Content 'a<b', and the space comes on the next
			// call.
			if (IsWhiteSpace(ch)) return new WhiteSpace((char)ch);
			CharBuffer buffer = new CharBuffer(15);
			while (!IsWhiteSpace(ch))
			{
				if(ch == 38/*&*/) buffer.Add(ReadEscape());
				else buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) break;//EOF
				if (ch == 60) break;
			}
			if (ch != -1) UnreadChar();
			return new Content(buffer.ToString());
		}

		/*
		 * Returns reserved xml element
		 */
		private Element ReadExclam()
		{
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			if (ch == 45)
			{
				UnreadChar();
				return ReadComment();
			}
			UnreadChar();
			return ReadDeclaration();
		}

		/*
		 * Returns any xml comment
		 */
		private Element ReadComment()
		{
			// Ends at '-->', which is consumed but not kept. The opening dashes are read as text,
			// so '<!-- hi -->' yields '-- hi '.
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			CharBuffer buffer = new CharBuffer();
			while (true)
			{
				if (ch == 45)
				{
					int ch2 = ReadChar();
					if (ch2 == -1) return null;//EOF
					if (ch2 == 45)
					{
						ch2 = ReadChar();
						if (ch2 == -1) return null;//EOF
						if (ch2 == 62) break;
						// Each UnreadChar undoes one peeked character, so a '-' or '--' not
						// followed by '>' is kept as text and scanned again.
						UnreadChar();
					}
					UnreadChar();
				}
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			return new Comment(buffer.ToString());
		}

		/*
		 * Returns xml declaration
		 */
		private Element ReadDeclaration()
		{
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			CharBuffer buffer = new CharBuffer();
			while (true)
			{
				if (ch == 62) break;
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			return new Declaration(buffer.ToString());
		}

		/*
		 * Returns any tag instruction
		 */
		private Element ReadInstruction()
		{
			// Ends at '?>' or at any bare '>', and neither is kept, so '<?xml v?>' gives 'xml v'.
			int ch = ReadChar();
			if (ch == -1) return null;//EOF
			CharBuffer buffer = new CharBuffer();
			while (ch != 62)
			{
				if (ch == 63)
				{
					int ch2 = ReadChar();
					if (ch2 == -1) return null;//EOF
					if (ch2 == 62) break;
					UnreadChar();
				}
				buffer.Add((char)ch);
				ch = ReadChar();
				if (ch == -1) return null;//EOF
			}
			return new Instruction(buffer.ToString());
		}
	}
}
