/*
 * Wraps a System.Drawing image as a library image whose data is the image re-encoded: as PNG by
 * default, as JPEG at a given quality, or as raw pixels in a chosen format through RawImage. For
 * GDI+, ToNative returns the weakly held source image while it lives. After collection it rebuilds
 * a native image from the encoded data and caches that weakly.
 */
using System;
using System.IO;
using Obmevel.Graphics;
using static Obmevel.Graphics.Native;
using gdi = System.Drawing;

namespace Obmevel.Wrappers.GDIPlus
{
	public class Image : Obmevel.Graphics.Image
	{
		private WeakReference _image;

		public Image(gdi.Image image) : base(GetData(image))
		{
			_image = new WeakReference(image);
		}

		public Image(gdi.Image image, int quality) : base(GetData(image, quality))
		{
			_image = new WeakReference(image);
		}

		public Image(gdi.Image image, PixelFormat format) : base(GetData(image, format, true))
		{
			// Only ARGB and RGB keep the source as the GDI+ form. Other formats start with an
			// empty reference, so ToNative builds the native image from the converted data.
			if (format == PixelFormat.ARGB || format == PixelFormat.RGB) {
				_image = new WeakReference(image);
			} else {
				_image = new WeakReference(null);
			}
		}

		public static MemoryStream GetData(gdi.Image image)
		{
			if (image == null) {
				throw new ArgumentNullException("image");
			}

			MemoryStream stream = new MemoryStream();
			image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
			return stream;
		}

		public static MemoryStream GetData(gdi.Image image, int quality)
		{
			if (image == null) {
				throw new ArgumentNullException("image");
			}
			// GetEncoderInfo returns null when no JPEG encoder is installed.
			var encoder = GetEncoderInfo("image/jpeg");
			var qParam = System.Drawing.Imaging.Encoder.Quality;
			var encoderParams = new System.Drawing.Imaging.EncoderParameters(1);
			// Quality goes to GDI+ as a long encoder parameter; it is not range-checked here.
			var param = new System.Drawing.Imaging.EncoderParameter(qParam, (long)quality);
			encoderParams.Param[0] = param;
			MemoryStream stream = new MemoryStream();
			image.Save(stream, encoder, encoderParams);
			return stream;
		}

		public static System.Drawing.Imaging.ImageCodecInfo GetEncoderInfo(String mimeType)
		{
			// Linear search over the installed encoders by exact MIME string; the first match
			// wins, and null is returned when there is none.
			var list = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders();
			int j = list.Length;
			for (int i = 0; i < j; ++i) {
				var e = list[i];
				if (e.MimeType == mimeType) {
					return e;
				}
			}
			return null;
		}

		public static MemoryStream GetData(gdi.Image image, PixelFormat format, bool compressed)
		{
			if (image == null) {
				throw new ArgumentNullException("image");
			}
			return RawImage.GetData(image, format, compressed);
		}

		internal override object ToNative(Platform platform)
		{
			switch (platform) {
			case Platform.GDIPlus:
				object o = this._image.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._image.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}
	}
}
