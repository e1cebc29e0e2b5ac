/*
 * Produces a single-font TrueType stream for a System.Drawing font. On Windows it selects the font
 * into the screen's device context and asks GDI for the font data. When collection data is
 * returned, it walks the faces, takes the first whose name-table family equals the font's name,
 * and rebuilds a standalone file from that face's tables. On Mono it finds the file through
 * fc-match instead. GetDataFromTTC does the same rebuild for an explicit face index. Both rebuilds
 * share GetEntrySelector for the header search fields and TablesInRange to reject tables that run
 * past the data.
 */
using System;
using System.IO;
using System.Drawing;
using System.Security;
using System.Runtime.InteropServices;

namespace Obmevel.TTF
{
	internal class FontData
	{
		[DllImport("user32.dll")]
		[SuppressUnmanagedCodeSecurity]
		private static extern int GetDC(int hWnd);

		[DllImport("user32.dll")]
		[SuppressUnmanagedCodeSecurity]
		private static extern int ReleaseDC(int hWnd, int hDC);

		[DllImport("gdi32.dll")]
		[SuppressUnmanagedCodeSecurity]
		private static extern int SelectObject(int hDC, int hGDIObj);

		[DllImport("gdi32.dll")]
		[SuppressUnmanagedCodeSecurity]
		private static extern int DeleteObject(int hGDIObj);

		/// <summary>
		/// Takes a table tag, or 0 for the whole font. With a null buffer and zero length it
		/// returns the needed size. A failure comes back as a negative int, so the length &gt; 0
		/// checks also screen out errors.
		/// </summary>
		[DllImport("gdi32.dll")]
		[SuppressUnmanagedCodeSecurity]
		private static extern int GetFontData(int hDC, int table, int offset, [In, Out] byte[] buffer, int length);

		[SecurityCritical]
		public static MemoryStream GetData(System.Drawing.Font font)
		{
			// Mono has no gdi32/user32, and its ToHfont gives no handle that a replacement of
			// GetFontData could map back to a font, so there the family's file is read whole.
			if (Type.GetType("Mono.Runtime") != null)
				return GetDataFromFile(font);
			MemoryStream stream = null;
			int hWnd = 0;
			// Window handle 0 asks for the device context of the whole screen.
			int hDC = GetDC(hWnd);
			// ToHfont creates a GDI font handle owned here; it is deleted only after the previous
			// font is selected back.
			int hGDIObj = font.ToHfont().ToInt32();

			// Keeps the font that was selected before, so it can be restored before cleanup.
			int hFont = SelectObject(hDC, hGDIObj);
			// The collection tag is tried first; a positive size means the font lives in a
			// collection.
			int length = GetFontData(hDC, Defs.TagTTC, 0, null, 0);
			if (length > 0) {
				//For True Type Collection
				byte[] ttc = new byte[length];
				GetFontData(hDC, Defs.TagTTC, 0, ttc, length);

				MemoryStream original = new MemoryStream(ttc);
				Reader reader = new Reader(original);

				// Skips the 4-byte tag and 4-byte version to reach the face count, which is
				// followed by one 4-byte offset per face.
				reader.Stream.Position = 8;
				uint count = reader.ReadUInt();
				for (int i = 0; i < count; ++i) {
					uint offset = reader.ReadUInt();
					// Remembers where the next face offset sits, so the scan can continue after
					// this face's tables are read.
					long pos = reader.Stream.Position;
					reader.Stream.Position = offset;
					//Skip version
					reader.Stream.Position += 4;
					ushort numTables = reader.ReadUShort();
					DirectoryCollection dirs = new DirectoryCollection();
					// Skips the three 2-byte search fields; 16-byte directory records follow.
					reader.Stream.Position += 6;
					for (int j = 0; j < numTables; ++j) {
						Directory dir = new Directory();
						dir.Load(reader);
						// On duplicate tags the first record is kept.
						if (!dirs.ContainsKey(dir.Tag)) {
							dirs.Add(dir.Tag, dir);
						}
					}
					if (dirs.ContainsKey(Defs.TagName)) {
						reader.Stream.Position = dirs[Defs.TagName].Offset;
						Name name = new Name();
						name.Load(reader);
						// Index 1 is used as the family name; a face with an empty one is skipped.
						if (name.Names[1].Length > 0) {
							string familyName = name.Names[1];
							// A face is extracted only if its family matches and every table lies
							// inside the collection data. The break below makes the first such
							// face the one returned.
							if (font.Name == familyName && TablesInRange(dirs.Values, original.Length)) {
								stream = new MemoryStream();
								Writer writer = new Writer(stream);

								// Writes the sfnt header: version 1.0, the table count and the
								// three binary-search fields.
								writer.WriteUInt(0x00010000);
								writer.WriteUShort(numTables);
								int entrySelector = GetEntrySelector(numTables);
								// Example: 13 tables give entrySelector 3, searchRange 8 * 16 =
								// 128 and rangeShift (13 - 8) * 16 = 80.
								writer.WriteUShort((ushort)((1 << entrySelector) * 16));
								writer.WriteUShort((ushort)entrySelector);
								writer.WriteUShort((ushort)((numTables - (1 << entrySelector)) * 16));

								// Table data starts after the 12-byte header and the 16-byte
								// directory records, and each table's offset is the running total.
								uint dirSize = 16u * numTables + 12;
								var newTables = dirs.Values;
								foreach (var dir in newTables) {
									writer.WriteUInt(dir.Tag);
									writer.WriteUInt(dir.Checksum);
									uint tableLength = dir.Length;
									writer.WriteUInt(dirSize);
									writer.WriteUInt(tableLength);
									// Rounding each length up to a multiple of 4 keeps every table
									// 4-byte aligned; for example, 37 becomes 40.
									tableLength = (tableLength + 3u) & 0xfffffffcu;
									dirSize += tableLength;
								}
								// Walks the same collection as the directory loop. Each buffer is
								// the padded size with only dir.Length bytes filled, so the zero
								// bytes that remain become the padding the offsets assumed.
								foreach (var dir in newTables) {
									byte[] buff = new byte[(dir.Length + 3u) & 0xfffffffcu];
									reader.Stream.Position = dir.Offset;
									reader.ReadBlock(buff, (int)dir.Length);
									writer.WriteBlock(buff);
								}

								break;
							}
						}
					}
					reader.Stream.Position = pos;
				}
			} else {
				// Not a collection: tag 0 asks for the whole font file.
				length = GetFontData(hDC, 0, 0, null, 0);
				if (length > 0) {
					byte[] ttf = new byte[length];
					GetFontData(hDC, 0, 0, ttf, length);
					stream = new MemoryStream(ttf);
				}
			}
			// Cleanup runs for both branches. stream is still null if no face matched or GDI
			// returned no data.
			SelectObject(hDC, hFont);
			DeleteObject(hGDIObj);
			ReleaseDC(hWnd, hDC);
			return stream;
		}

		/// <summary>
		/// Finds the file of the font's family and style through fontconfig (fc-match) and reads
		/// it; a collection (.ttc) gives the face fontconfig names.
		/// </summary>
		private static MemoryStream GetDataFromFile(System.Drawing.Font font)
		{
			// Maps the Bold and Italic flags to one of four fontconfig style names.
			string style = font.Bold ? (font.Italic ? "Bold Italic" : "Bold") : (font.Italic ? "Italic" : "Regular");
			// The -f format prints the matched file path and the face index, separated by '|',
			// which the Split below relies on.
			var info = new System.Diagnostics.ProcessStartInfo("fc-match", "-f \"%{file}|%{index}\" \"" + font.Name + ":style=" + style + "\"");
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			string[] match;
			using (var process = System.Diagnostics.Process.Start(info))
			{
				match = process.StandardOutput.ReadToEnd().Split('|');
				process.WaitForExit();
			}
			var stream = new MemoryStream(File.ReadAllBytes(match[0]));
			// Only a collection file uses the face index reported by fontconfig.
			if (new Reader(stream).ReadUInt() == 0x74746366) // "ttcf"
				return GetDataFromTTC(stream, int.Parse(match[1]));
			// Rewinds after the tag check, so a plain font file is returned from its start.
			stream.Position = 0;
			return stream;
		}

		public static MemoryStream GetDataFromTTC(Stream stream, int fontIndex)
		{
			// A negative index returns null rather than throwing.
			if (fontIndex < 0) {
				return null;
			}
			Reader reader = new Reader(stream);
			reader.Stream.Position = 8;
			uint count = reader.ReadUInt();
			// Turns the index into a count of offsets to read. Example: with 3 faces, index 2
			// becomes 3, three offsets are read and the last is face 2's; index 3 becomes 4 and
			// returns null.
			++fontIndex;
			if (fontIndex > count) {
				return null;
			}
			uint offset = 0;
			//Read the offsets up to the requested font
			for (int i = 0; i < fontIndex; ++i) {
				offset = reader.ReadUInt();
			}
			// The face's 12-byte offset table must fit in the stream.
			if (offset + 12L > reader.Stream.Length) {
				return null;
			}
			reader.Stream.Position = offset;
			//Skip font version
			reader.Stream.Position += 4;
			ushort numTables = reader.ReadUShort();
			// The remaining 6 header bytes and all 16-byte directory records must also fit.
			if (reader.Stream.Position + 6L + 16L * numTables > reader.Stream.Length) {
				return null;
			}
			// Unlike GetData, duplicate tags are kept here, in file order.
			var dirs = new System.Collections.Generic.List<Directory>();
			reader.Stream.Position += 6;
			for (int j = 0; j < numTables; ++j) {
				Directory dir = new Directory();
				dir.Load(reader);
				dirs.Add(dir);
			}
			if (!TablesInRange(dirs, reader.Stream.Length)) {
				return null;
			}

			MemoryStream ms = new MemoryStream();
			Writer writer = new Writer(ms);

			writer.WriteUInt(0x00010000);
			writer.WriteUShort(numTables);
			int entrySelector = GetEntrySelector(numTables);
			writer.WriteUShort((ushort)((1 << entrySelector) * 16));
			writer.WriteUShort((ushort)entrySelector);
			writer.WriteUShort((ushort)((numTables - (1 << entrySelector)) * 16));
			uint dirSize = 16u * numTables + 12;
			foreach (var dir in dirs) {
				writer.WriteUInt(dir.Tag);
				writer.WriteUInt(dir.Checksum);
				uint length = dir.Length;
				writer.WriteUInt(dirSize);
				writer.WriteUInt(length);
				length = (length + 3u) & 0xfffffffcu;
				dirSize += length;
			}
			foreach (var dir in dirs) {
				byte[] buff = new byte[(dir.Length + 3u) & 0xfffffffcu];
				reader.Stream.Position = dir.Offset;
				reader.ReadBlock(buff, (int)dir.Length);
				writer.WriteBlock(buff);
			}
			return ms;
		}

		/// <summary>
		/// Returns floor(log2(numTables)), taken from the lookup table for counts below its length
		/// and otherwise found by doubling. Example: 40 gives 5, because 2 &lt;&lt; 5 = 64 is the
		/// first value above 40.
		/// </summary>
		private static int GetEntrySelector(int numTables)
		{
			if (numTables < Defs.EntrySelector.Length) {
				return Defs.EntrySelector[numTables];
			}
			int entrySelector = 0;
			while ((2 << entrySelector) <= numTables) {
				++entrySelector;
			}
			return entrySelector;
		}

		/// <summary>
		/// Checks Length against size - Offset instead of adding the two, which avoids overflow. A
		/// table that starts exactly at size passes only with zero length.
		/// </summary>
		private static bool TablesInRange(System.Collections.Generic.IEnumerable<Directory> dirs, long size)
		{
			foreach (var dir in dirs) {
				if (dir.Offset > size || dir.Length > size - dir.Offset) {
					return false;
				}
			}
			return true;
		}
	}
}
