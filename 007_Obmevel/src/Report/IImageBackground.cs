/*
 * Image background settings. Source names the image, InternalImage caches the loaded picture that
 * ImageBackground.UpdateResources fills, and the size, alignment, offset and Repeat members place
 * it. Converter and Compressor hold Obmevel.Drawing.Imaging objects.
 */
using System;
using System.Drawing;

using Obmevel.Drawing;
using Obmevel.Drawing.Imaging;
using Obmevel.Drawing.Imaging.Converters;
using Obmevel.Drawing.Imaging.Compressors;

namespace Obmevel.Report
{
	// public
	public interface IImageBackground : IBackground
	{
		string Source { set; get; }
		System.Drawing.Image InternalImage { set; get; }
		IConverter Converter { set; get; }
		ICompressor Compressor { set; get; }
		float Width { set; get; }
		float Height { set; get; }
		HorizontalAlignment HorizontalAlignment { set; get; }
		VerticalAlignment VerticalAlignment { set; get; }
		float OffsetX { set; get; }
		float OffsetY { set; get; }
		RepeatMode Repeat { set; get; }
	}
}
