/*
 * Keeps an image's encoded bytes in a stream, reads its pixel size and resolution once at
 * construction, and decodes it to a native object only on the first ToNative call for a platform.
 * Streams carrying the RawImage tag go through RawImage and get a fixed 96 dpi; all others go
 * through System.Drawing. Because the stream is read again at conversion, each use rewinds it
 * under a lock on the stream.
 */
using System;
using SD = System.Drawing;
using IO = System.IO;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents an image.</summary>
 */
public class Image
{

	private object[] _nativeImages;
	private IO.Stream _stream;
	private int _width;
	private int _height;
	private float _horizontalResolution;
	private float _verticalResolution;
	
	public bool NoDCTDecoder { get; private set; }


	public Image(string source)
	{
		if (source == null)
			throw new ArgumentNullException("source");

		// The file is copied whole into a MemoryStream and closed, so later rewinds and decodes
		// never touch the file.
		IO.FileStream fs = new IO.FileStream(source, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read);
		byte[] buffer = new byte[fs.Length];
		fs.Read(buffer, 0, buffer.Length);
		fs.Close();

		_stream = new IO.MemoryStream(buffer);

		if (RawImage.CheckTag(_stream))
		{
			RawImage.Header h = RawImage.LoadHeader(_stream);
			_width = h.Width;
			_height = h.Height;
			_horizontalResolution = 96;
			_verticalResolution = 96;
		}
		else
		{
			// CheckTag may have moved the position, so the stream is rewound before System.Drawing
			// decodes it.
			_stream.Position = 0;
			SD.Image image = SD.Image.FromStream(_stream);
			_width = image.Width;
			_height = image.Height;
			_horizontalResolution = image.HorizontalResolution;
			_verticalResolution = image.VerticalResolution;
		}
	}

	public Image(IO.Stream stream)
	{
		if (stream == null)
			throw new ArgumentNullException("stream");

		// The caller's stream is kept, not copied. The lock keeps the rewind and reads together
		// against other code that locks the same stream.
		lock (stream)
		{
			_stream = stream;
			_stream.Position = 0;

			if (RawImage.CheckTag(_stream))
			{
				RawImage.Header h = RawImage.LoadHeader(_stream);
				_width = h.Width;
				_height = h.Height;
				_horizontalResolution = 96;
				_verticalResolution = 96;
			}
			else
			{
				_stream.Position = 0;
				SD.Image image = SD.Image.FromStream(_stream);
				_width = image.Width;
				_height = image.Height;
				_horizontalResolution = image.HorizontalResolution;
				_verticalResolution = image.VerticalResolution;
				if ((image.PixelFormat & SD.Imaging.PixelFormat.Indexed) > 0)
					NoDCTDecoder = true;
			}
		}
	}


	public IO.Stream Stream { get { return _stream; } }

	public int Width { get { return _width; } }

	public int Height { get { return _height; } }

	public float HorizontalResolution { get { return _horizontalResolution; } }

	public float VerticalResolution { get { return _verticalResolution; } }


	internal virtual object ToNative(Native.Platform platform)
	{
		object native = null;

		if (_nativeImages != null)
			native = _nativeImages[(int)platform];
		else
			_nativeImages = new object[Native.PlatformCount];

		if (native != null)
			return native;

		switch (platform)
		{
		case Native.Platform.GDIPlus:
			if (native == null)
			{
				// Construction and earlier reads leave the position elsewhere, so decoding starts
				// from a rewind.
				lock (_stream)
				{
					_stream.Position = 0;
					if (RawImage.CheckTag(_stream))
						native = RawImage.ToBitmap(_stream);
					else
						native = SD.Image.FromStream(_stream);
				}
			}
			break;
		case Native.Platform.Other:
			return null;
		}
		
		_nativeImages[(int)platform] = native;
		return native;
	}
} //Image class

}//namespace
