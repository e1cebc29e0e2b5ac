/*
 * Holds a segment-mapping cmap subtable: seven header words, four parallel per-segment arrays (end
 * codes, start codes, signed deltas and range offsets), then whatever glyph index words remain
 * within the stated Length. EncodingId is not read from the subtable. CMap sets it from the
 * encoding record before calling Load.
 */
namespace Obmevel.TTF
{
	internal class CMapFormat4
	{
		private ushort _encodingId;
		private ushort _format;
		private ushort _length;
		private ushort _version;
		private ushort _segCountX2;
		private ushort _searchRange;
		private ushort _entrySelector;
		private ushort _rangeShift;
		private ushort[] _endCode;
		private ushort[] _startCode;
		private short[] _idDelta;
		private ushort[] _idRangeOffs;
		private ushort[] _glyphIdArray;

		public ushort EncodingId
		{
			get { return _encodingId; }
			set { _encodingId = value; }
		}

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

		public ushort SegCountX2
		{
			get { return _segCountX2; }
		}

		public ushort SearchRange
		{
			get { return _searchRange; }
		}

		public ushort EntrySelector
		{
			get { return _entrySelector; }
		}

		public ushort RangeShift
		{
			get { return _rangeShift; }
		}

		public ushort[] EndCode
		{
			get { return _endCode; }
		}

		public ushort[] StartCode
		{
			get { return _startCode; }
		}

		public short[] IdDelta
		{
			get { return _idDelta; }
		}

		public ushort[] IdRangeOffs
		{
			get { return _idRangeOffs; }
		}

		public ushort[] GlyphIdArray
		{
			get { return _glyphIdArray; }
		}

		public void Load(Reader reader)
		{
			_format = reader.ReadUShort();
			_length = reader.ReadUShort();
			_version = reader.ReadUShort();
			_segCountX2 = reader.ReadUShort();
			_searchRange = reader.ReadUShort();
			_entrySelector = reader.ReadUShort();
			_rangeShift = reader.ReadUShort();

			// The header stores twice the segment count.
			int segs = _segCountX2 / 2;
			// The 14-byte header, the 2-byte pad and 8 bytes per segment come before the glyph
			// array, and the rest of Length, counted in 2-byte words, is that array's size.
			// Example: Length 64 and segCountX2 8 give segs 4, and (64 - 48) / 2 = 8 entries.
			int remain = (_length - (16 + segs * 8)) / 2;

			_endCode = new ushort[segs];
			_startCode = new ushort[segs];
			_idDelta = new short[segs];
			_idRangeOffs = new ushort[segs];
			// When remain is zero or negative the array stays null, so GlyphIdArray can be null
			// after Load and the final loop runs no times.
			if (remain > 0) {
				//some fonts contain no data in glyphIdArray...
				_glyphIdArray = new ushort[remain];
			}

			for (int i = 0; i < segs; ++i) {
				_endCode[i] = reader.ReadUShort();
			}
			// Skips the reserved 2-byte pad between the end-code and start-code arrays.
			reader.Stream.Position += 2;
			for (int i = 0; i < segs; ++i) {
				_startCode[i] = reader.ReadUShort();
			}
			for (int i = 0; i < segs; ++i) {
				// Deltas are signed, unlike the other per-segment arrays.
				_idDelta[i] = reader.ReadShort();
			}
			for (int i = 0; i < segs; ++i) {
				_idRangeOffs[i] = reader.ReadUShort();
			}
			for (int i = 0; i < remain; ++i) {
				_glyphIdArray[i] = reader.ReadUShort();
			}
		}
	}
}
