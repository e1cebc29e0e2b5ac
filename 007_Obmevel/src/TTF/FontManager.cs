/*
 * Caches one Font per stream, so repeated requests for the same stream return the object built the
 * first time. A key pairs the stream reference with its length at lookup time. Equals compares
 * streams by reference and GetHashCode combines the stream's own hash with that length.
 */
using System.Collections.Generic;
using System.IO;

namespace Obmevel.TTF
{
	internal class FontManager
	{
		private class HashKey
		{
			private Stream _stream;
			private int _size;

			public HashKey(Stream stream, int size)
			{
				_stream = stream;
				_size = size;
			}

			public Stream Stream
			{
				get { return _stream; }
			}

			public int Size
			{
				get { return _size; }
			}

			public override int GetHashCode()
			{
				return _stream.GetHashCode() ^ _size.GetHashCode();
			}

			public override bool Equals(object obj)
			{
				if (obj == null) {
					return false;
				}
				if (obj == this) {
					return true;
				}
				HashKey hk = obj as HashKey;
				if (hk != null) {
					if ((hk.Stream == _stream) && (hk.Size == _size)) {
						return true;
					}
				}
				return false;
			}
		}

		private Dictionary<HashKey, Font> _fonts;

		public FontManager()
		{
			_fonts = new Dictionary<HashKey, Font>(25);
		}

		public Font GetFont(Stream stream)
		{
			// The length is part of the key, so the same stream with a changed length builds a new
			// Font under a new entry.
			HashKey hk = new HashKey(stream, (int)stream.Length);
			if (_fonts.ContainsKey(hk)) {
				return _fonts[hk];
			}
			Font font = new Font(stream);
			_fonts.Add(hk, font);
			return font;
		}
	}
}
