/*
 * Holds a color blend, the rectangle the gradient spans and a transform, and turns them into a
 * GDI+ brush on demand, caching it through DirectBrush. The blend count chooses the brush: zero
 * entries give solid black, one gives a solid brush of that color, and two or more give a linear
 * gradient.
 */
using System;
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a linear gradient brush.</summary>
 */
public class LinearGradientDirectBrush: DirectBrush
{

	public LinearGradientDirectBrush(ColorBlend blend, Rectangle rectangle, Matrix transform)
	{
		if (blend == null)
			throw new ArgumentNullException("blend");
		if (rectangle == null)
			throw new ArgumentNullException("rectangle");
		if (transform == null)
			throw new ArgumentNullException("transform");

		Blend = blend;
		Rectangle = rectangle;
		Transform = transform;
	}

	internal override BrushType Type { get { return BrushType.LinearGradientDirect; } }

	public ColorBlend Blend { get; private set; }

	public Rectangle Rectangle { get; private set; }

	public Matrix Transform { get; private set; }


	internal override object ToNative(Native.Platform platform)
	{
		// GetNativeBrush also allocates the cache array on first use, which SetNativeBrush below
		// relies on.
		object native = GetNativeBrush(platform);
		if (native != null)
			return native;

		switch (platform)
		{
		case Native.Platform.GDIPlus:
		{
			int n = Blend.Count;
			if (n == 0)
				native = new S3D.SolidBrush(S3D.Color.Black);
			else
				if (n == 1)
					native = new S3D.SolidBrush((S3D.Color)(Blend[0].Color.ToNative(platform)));
				else
					native = new S3D2D.LinearGradientBrush(
							(S3D.RectangleF)(Rectangle.ToNative(platform)),
							(S3D.Color)(Blend[0].Color.ToNative(platform)),
							(S3D.Color)(Blend[1].Color.ToNative(platform)), 0f)
					{
						// The full list from Blend.Complete() replaces the two end colors passed
						// in. Angle 0 runs the gradient left to right across the rectangle before
						// Transform applies.
						InterpolationColors = (S3D2D.ColorBlend)(Blend.Complete().ToNative(platform)),
						Transform = (S3D2D.Matrix)(Transform.ToNative(platform))
					};

		}
			break;
		// Other platforms get null and nothing is cached.
		case Native.Platform.Other:
			return null;
		}
		
		SetNativeBrush(platform, native);
		return native;
	}
} //LinearGradientDirectBrush class

}//namespace
