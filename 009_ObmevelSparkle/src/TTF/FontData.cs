/*
 * Extracts a System.Drawing font's TrueType bytes through GDI GetFontData on the screen device
 * context. If the Defs.TagTTC query returns data, each face's name table is read, and the face
 * whose family name equals font.Name is rebuilt as a standalone font with a fresh header,
 * recomputed directory offsets and four-byte-padded tables; otherwise the whole font file is
 * requested. Null means nothing was found or matched.
 */
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Security;
using System.Runtime.InteropServices;

namespace Obmevel.Sparkle.TTF
{
	class FontData
	{
		[DllImport("user32.dll"), SuppressUnmanagedCodeSecurity]
		private static extern int GetDC(int hWnd);
		[DllImport("user32.dll"), SuppressUnmanagedCodeSecurity]
		private static extern int ReleaseDC(int hWnd, int hDC);
		[DllImport("gdi32.dll"), SuppressUnmanagedCodeSecurity]
		private static extern int SelectObject(int hDC, int hGDIObj);
		[DllImport("gdi32.dll"), SuppressUnmanagedCodeSecurity]
		private static extern int DeleteObject(int hGDIObj);
		[DllImport("gdi32.dll"), SuppressUnmanagedCodeSecurity]
		private static extern int GetFontData(int hDC, int table, int offset, [In, Out] byte[] buffer, int length);
		[SecurityCritical]
		public static MemoryStream GetData(Font font)
		{
			MemoryStream stream = null;
			int hWnd = 0, hDC = GetDC(hWnd);
			int hObject = font.ToHfont().ToInt32(), hFont = SelectObject(hDC, hObject);
			// A null buffer with zero length only asks for the size needed.
			int length = GetFontData(hDC, Defs.TagTTC, 0, null, 0);
			if (length > 0)
			{
				byte[] data = new byte[length];
				GetFontData(hDC, Defs.TagTTC, 0, data, length);
				Reader reader = new Reader(new MemoryStream(data));
				// Skips 8 header bytes to a face count; each following uint is one face's
				// directory offset.
				reader.Stream.Position = 8;
				uint numOffset = reader.ReadUInt();
				for (int i = 0; i < (long)numOffset; i++)
				{
					uint offset = reader.ReadUInt();
					long pos = reader.Stream.Position;
					reader.Stream.Position = offset;
					// Skips 4 bytes before the table count and 6 after it, reaching the first
					// directory entry.
					reader.Stream.Position += 4;
					ushort numTable = reader.ReadUShort();
					DirectoryCollection dirs = new DirectoryCollection();
					reader.Stream.Position += 6;
					for (int j = 0; j < numTable; j++)
					{
						Directory dir = new Directory();
						dir.Load(reader);
						// On a repeated tag the first entry wins.
						if (!dirs.ContainsKey(dir.Tag))
							dirs.Add(dir.Tag, dir);
					}
					if (dirs.ContainsKey(Defs.TagName))
					{
						reader.Stream.Position = dirs[Defs.TagName].Offset;
						Name name = new Name();
						name.Load(reader);
						// Name ID 1 is the face's family name; empty names are skipped and never match.
						if (name.Names[1].Length > 0)
						{
							string str = name.Names[1];
							if (font.Name == str)
							{
								stream = new MemoryStream();
								Writer writer = new Writer(stream);
								// Header: 65536, table count, searchRange, entrySelector,
								// rangeShift; 20 tables with entry 4 give 256, 4 and 64.
								writer.WriteUInt(65536);
								writer.WriteUShort(numTable);
								int entry = Defs.EntrySelector[numTable];
								writer.WriteUShort((ushort)((1 << entry) * 16));
								writer.WriteUShort((ushort)entry);
								writer.WriteUShort((ushort)((numTable - (1 << entry)) * 16));
								// Table data starts after the 12-byte header plus 16 bytes per
								// entry, so 20 tables give 332.
								uint shift = (uint)numTable * 16 + 12;
								ICollection<Directory> values = dirs.Values;
								foreach (Directory directory in values)
								{
									writer.WriteUInt(directory.Tag);
									writer.WriteUInt(directory.Checksum);
									uint actualLength = directory.Length;
									writer.WriteUInt(shift);
									writer.WriteUInt(actualLength);
									// Rounds up to a multiple of four, so 5 becomes 8, keeping the
									// next table's offset aligned.
									actualLength = (actualLength + 3u) & ~3u;
									shift += actualLength;
								}
								foreach (Directory directory in values)
								{
									uint actualLength = directory.Length;
									actualLength = (actualLength + 3u) & ~3u;
									byte[] temp = new byte[actualLength];
									reader.Stream.Position = directory.Offset;
									reader.ReadBlock(temp, (int)directory.Length);
									writer.WriteBlock(temp);
								}
								break;
							}
						}
					}
					reader.Stream.Position = pos;
				}
			}
			else
			{
				// Table 0 asks for the whole font file from offset 0.
				length = GetFontData(hDC, 0, 0, null, 0);
				if (length > 0)
				{
					byte[] data = new byte[length];
					GetFontData(hDC, 0, 0, data, length);
					stream = new MemoryStream(data);
				}
			}
			// Restores the DC's previous font, deletes the handle ToHfont made, then releases the
			// screen DC.
			SelectObject(hDC, hFont);
			DeleteObject(hObject);
			ReleaseDC(hWnd, hDC);
			return stream;
		}
	}
}
