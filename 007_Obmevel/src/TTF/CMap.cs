/*
 * Reads a cmap table's header and encoding records, then loads at most one Mac-platform subtable
 * (read as CMapFormat0) and one Windows-platform subtable (read as CMapFormat4). Later records for
 * an already loaded platform, and records for other platforms, are skipped.
 */
namespace Obmevel.TTF
{
	internal class CMap
	{
		private ushort _version;
		private ushort _numEncTabs;
		private CMapFormat0 _mac;
		private CMapFormat4 _win;

		public ushort Version
		{
			get { return _version; }
		}

		public ushort NumEncTabs
		{
			get { return _numEncTabs; }
		}

		public CMapFormat0 Mac
		{
			get { return _mac; }
		}

		public CMapFormat4 Win
		{
			get { return _win; }
		}

		public void Load(Reader reader)
		{
			// Subtable offsets are relative to the table's start, so the reader must be positioned
			// there on entry.
			long pos = reader.Stream.Position;
			_version = reader.ReadUShort();
			_numEncTabs = reader.ReadUShort();

			for (int i = 0; i < _numEncTabs; i++) {
				ushort platformId = reader.ReadUShort();
				ushort encodingId = reader.ReadUShort();
				uint offset = reader.ReadUInt();
				// Saved because loading a subtable moves the stream; it is restored so the next
				// 8-byte encoding record is read in sequence.
				long pos2 = reader.Stream.Position;
				reader.Stream.Position = pos + offset;

				switch (platformId) {
				case Defs.FontPlatform.Mac:
					if (_mac == null) {
						_mac = new CMapFormat0();
						_mac.Load(reader);
					}
					break;

				case Defs.FontPlatform.Win:
					if (_win == null) {
						_win = new CMapFormat4();
						_win.EncodingId = encodingId;
						_win.Load(reader);
					}
					break;
				}
				reader.Stream.Position = pos2;
			}
		}
	}
}
