/*
 * Wraps font data as a stream plus a point size, and builds a native font for each platform only
 * when first asked, caching it by platform index. For GDI+ the whole stream is copied into
 * unmanaged memory, registered in a private font collection and opened from its first family. The
 * finalizer disposes the collection and frees that memory. Equality and hashing use the stream
 * reference and the size.
 */
using System;
using SD = System.Drawing;
using SD2D = System.Drawing.Drawing2D;
using S3DT = System.Drawing.Text;
using IO = System.IO;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a font.</summary>
 */
public class Font
{

	/// <summary>
	/// Created on the first GDI+ conversion; the finalizer disposes it only when _fontMemory is
	/// set.
	/// </summary>
	private S3DT.PrivateFontCollection _pfc;
	private object[] _nativeFonts;
	private IntPtr _fontMemory = IntPtr.Zero;

	/// <summary>
	/// Disposes the collection before freeing the memory it was built from, then zeroes the pointer
	/// so the block cannot be freed twice.
	/// </summary>
	~Font()
	{
		if (_fontMemory != IntPtr.Zero)
		{
			if (_pfc != null)
				_pfc.Dispose();
			System.Runtime.InteropServices.Marshal.FreeHGlobal(_fontMemory);
			_fontMemory = IntPtr.Zero;
		}
	}
	

	public IO.Stream Stream { get; private set; }

	public float Size { get; private set; }

	/**
	 * <summary>Gets/sets smart TrueType font.</summary>
	 */
	internal Obmevel.TTF.Font TTFont { get; set; }


	public Font(string source, float size)
	{
		if (source == null)
			throw new ArgumentNullException("source");
		if (size <= 0)
			throw new ArgumentOutOfRangeException("size", "(0.0, ...)");

		Stream = new IO.MemoryStream(IO.File.ReadAllBytes(source));
		Size = size;
	}

	public Font(IO.Stream stream, float size)
	{
		if (stream == null)
			throw new ArgumentNullException("stream");
		if (size <= 0)
			throw new ArgumentOutOfRangeException("size", "(0.0, ...]");
		Stream = stream;
		Size = size;
	}


	public override int GetHashCode()
	{
		return Stream.GetHashCode() ^ Size.GetHashCode();
	}

	public override bool Equals(object obj)
	{
		if (obj == null)
			return false;

		if (obj == this)
			return true;

		if (obj is Font)
		{
			Font cmp = (Font)obj;
			if (Stream == cmp.Stream && Size == cmp.Size)
				return true;
		}

		return false;
	}

	/// <summary>
	/// The result shares this font's stream and so equals it only if the size matches. A
	/// non-positive size becomes 1 rather than throwing.
	/// </summary>
	internal Font Resize(float size)
	{
		if (size <= 0) size = 1;
		return new Font(Stream, size);
	}


	private static readonly SD.FontStyle[] _fontStyles = new SD.FontStyle[]
			{ SD.FontStyle.Regular, SD.FontStyle.Bold, SD.FontStyle.Italic, SD.FontStyle.Bold | SD.FontStyle.Italic };

	internal virtual object ToNative(Native.Platform platform)
	{
		object native = null;

		if (_nativeFonts != null)
			native = _nativeFonts[(int)platform];
		else
			_nativeFonts = new object[Native.PlatformCount];

		if (native != null)
			return native;

		switch (platform)
		{
		case Native.Platform.GDIPlus:

			int length;
			byte[] memoryFont;

			// The stream can be shared, for example by fonts made with Resize. The lock keeps the
			// rewind and the full read together.
			lock (Stream)
			{
				length = (int)Stream.Length;
				memoryFont = new byte[length];
				Stream.Position = 0;
				new Obmevel.TTF.Reader(Stream).ReadBlock(memoryFont, 0, length);
			}
			IntPtr pMF = System.Runtime.InteropServices.Marshal
					.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(typeof(byte)) * length);
			System.Runtime.InteropServices.Marshal.Copy(memoryFont, 0, pMF, length);

			if (_pfc == null)
				_pfc = new S3DT.PrivateFontCollection();

			// AddMemoryFont is given unmanaged memory that is kept until this font is finalized.
			_pfc.AddMemoryFont(pMF, length);
			_fontMemory = pMF;


			// Styles are tried in order. For a family that only supports Bold, Regular throws, the
			// catch moves on, and the Bold font is kept.
			foreach (SD.FontStyle style in _fontStyles)
			{
				try { native = new SD.Font(_pfc.Families[0], Size, style); }
				catch { continue; }
				break;
			}

			if (native == null)
				native = new SD.Font("Arial", Size);

			break;
		// No native font exists for this platform, so null is returned and nothing is cached.
		case Native.Platform.Other:
			return null;
		}
		
		_nativeFonts[(int)platform] = native;
		return native;
	}
} //Font class

}//namespace
