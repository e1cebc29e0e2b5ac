/*
 * Pairs an image with a fixed transform, and on the first request for each platform turns them
 * into a GDI+ texture brush that is cached through DirectBrush.
 */
using System;
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a texture direct brush.</summary>
 */
public class TextureDirectBrush: DirectBrush
{

	Image _image;
	Matrix _transform;

	
	public TextureDirectBrush(Image image, Matrix transform)
	{
		if (image == null)
			throw new ArgumentNullException("image");
		if (transform == null)
			throw new ArgumentNullException("transform");

		_image = image;
		_transform = transform;
	}

	internal override BrushType Type { get { return BrushType.TextureDirect; } }

	public Image Image { get { return _image; } }

	public Matrix Transform { get { return _transform; } }


	internal override object ToNative(Native.Platform platform)
	{
		object native = GetNativeBrush(platform);
		if (native != null)
			return native;

		switch (platform)
		{
		case Native.Platform.GDIPlus:
			// The image's native bitmap, cached on the Image itself, is reused here. The brush's
			// transform then places the texture, for example with the matrix TextureBrush.Bound
			// builds.
			native = new S3D.TextureBrush((S3D.Image)(_image.ToNative(platform)))
			{
				Transform = (S3D2D.Matrix)(_transform.ToNative(platform))
			};
			break;
		// Other platforms get null and nothing is cached.
		case Native.Platform.Other:
			return null;
		}
		
		SetNativeBrush(platform, native);
		return native;
	}
} //TextureDirectBrush class

}//namespace
