/*
 * Wraps one TrueType font for embedding. It copies the font's metrics, collects the glyphs
 * measured through GlyphWidth, and produces a subset whose first 32 bytes are XORed with a
 * per-font 16-byte key. The key's string form also names the part, so the name in relationships
 * and the key applied to the data come from the same bytes.
 */
using System;
using System.IO;
using Obmevel.TTF;

namespace Obmevel.XPS
{
	internal class Font
	{
		private Document _document;
		private int _index;
		private int _relationId;
		private Obmevel.TTF.Font _ttFont;
		private ActiveGlyphs _activeGlyphs;
		private string _name;
		private float _size;
		private float _ascent;
		private float _descent;
		private float _height;
		/// <summary>
		/// Holds 14 random bytes followed by the font index in big-endian order in bytes 14 and 15;
		/// for example, index 258 gives 0x01 then 0x02.
		/// </summary>
		private byte[] _guid;
		private string _obfuscatedName;

		public Font(Document document, int index, int relationId, Obmevel.TTF.Font ttFont)
		{
			_document = document;
			_index = index;
			_relationId = relationId;
			_ttFont = ttFont;
			_activeGlyphs = new ActiveGlyphs();
			if (_ttFont.Name != null)
				_name = _ttFont.Name;
			else
				_name = "XPS_" + _index;
			_ascent = _ttFont.Ascent;
			_descent = _ttFont.Descent;
			_height = _ttFont.Height;

			_guid = new byte[16];

			Random rand = new Random();
			int i;

			for (i = 0; i < 14; i++)
				_guid[i] = (byte)rand.Next(256);
			_guid[14] = (byte)(_index >> 8);
			_guid[15] = (byte)_index;

			// Builds the name from bytes 3,2,1,0, a dash, 5,4, a dash, 7,6, a dash, 8,9, a dash,
			// then bytes 10 to 15 in order.
			Obmevel.Utils.CharBuffer cb = new Obmevel.Utils.CharBuffer();

			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[3]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[2]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[1]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[0]));
			cb.Add('-');
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[5]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[4]));
			cb.Add('-');
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[7]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[6]));
			cb.Add('-');
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[8]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[9]));
			cb.Add('-');
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[10]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[11]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[12]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[13]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[14]));
			cb.Add(Obmevel.Utils.Converter.ToHex(_guid[15]));

			_obfuscatedName = cb.ToString();
		}

		public Obmevel.TTF.Font TTFont
		{
			get { return _ttFont; }
		}

		public string Name
		{
			get { return _name; }
		}

		public float Size
		{
			get { return _size; }
			set { _size = value; }
		}

		public float Ascent
		{
			get { return _ascent; }
		}

		public float Descent
		{
			get { return _descent; }
		}

		public float Height
		{
			get { return _height; }
		}

		public string ObfuscatedName
		{
			get { return _obfuscatedName; }
		}

		public int GlyphWidth(char ch)
		{
			// Records the glyph so that GetData's subset includes it; a glyph never measured here
			// is left out of the embedded data.
			_activeGlyphs.Add(_ttFont.GlyphId(ch));
			return _ttFont.GlyphWidth(ch);
		}

		public string ResourceName(bool relative)
		{
			if (relative)
				return "../Resources/Fonts/" + _obfuscatedName + ".odttf";
			return "Documents/1/Resources/Fonts/" + _obfuscatedName + ".odttf";
		}

		public string RelationId()
		{
			return "rId" + _relationId;
		}

		public Stream GetData()
		{
			// Throws before any other work when the font is restricted and the owning Document
			// does not allow restricted fonts to be embedded.
			if (_ttFont.Restricted && !_document.AllowToEmbedRestrictedFonts)
				throw new Exception(string.Format("The font \"{0}\" is prohibited from embedding.", _ttFont.Name));

			MemoryStream s = new MemoryStream();
			Stream stm = _ttFont.Subset(_activeGlyphs, true, false);
			int i, l;

			stm.Position = 0;

			// Two passes over the 16 key bytes XOR the first 32 bytes of the subset. The key order
			// 15..8, 6,7,4,5,0,1,2,3 is the exact reverse of the byte order used to build the name
			// string.
			for (i = 0; i < 2; i++)
			{
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[15])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[14])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[13])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[12])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[11])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[10])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[9])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[8])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[6])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[7])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[4])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[5])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[0])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[1])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[2])));
				s.WriteByte((byte)((stm.ReadByte() ^ _guid[3])));
			}

			// Every byte after the first 32 is copied unchanged.
			l = (int)stm.Position;
			while (l < stm.Length)
			{
				s.WriteByte((byte)(stm.ReadByte()));
				l++;
			}

			return s;
		}
	}
}
