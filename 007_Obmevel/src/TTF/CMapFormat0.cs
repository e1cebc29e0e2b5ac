/*
 * Holds a byte-encoding cmap subtable: three header words and then a 256-entry array giving a
 * glyph index for each single-byte code.
 */
namespace Obmevel.TTF
{
	internal class CMapFormat0
	{
		private ushort _format;
		private ushort _length;
		private ushort _version;
		private byte[] _glyphIdArray;

		public ushort Format
		{
			get { return _format; }
		}

		public ushort Length
		{
			get { return _length; }
		}

		public ushort Version
		{
			get { return _version; }
		}

		public byte[] GlyphIdArray
		{
			get { return _glyphIdArray; }
		}

		/// <summary>
		/// Expects the reader at the subtable's start and consumes 262 bytes (6 header plus 256).
		/// </summary>
		public void Load(Reader reader)
		{
			_format = reader.ReadUShort();
			_length = reader.ReadUShort();
			_version = reader.ReadUShort();
			_glyphIdArray = reader.ReadBlock(256);
		}
	}
}
