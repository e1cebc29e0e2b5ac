/*
 * Holds a color blend, a gradient ellipse given by center and radii, a focus point and a
 * transform. It builds a GDI+ brush from them on demand and caches it through DirectBrush. Zero
 * blend entries give solid black and one gives a solid color. Two or more give a path gradient
 * that fills the ellipse.
 */
using System;
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a radial gradient direct brush.</summary>
 */
public class RadialGradientDirectBrush: DirectBrush
{

	ColorBlend _blend;
	Point _center;
	/// <summary>
	/// X and Y are the horizontal and vertical radii, not a position.
	/// </summary>
	Point _radius;
	Point _focus;
	Matrix _transform;
	

	public RadialGradientDirectBrush(ColorBlend blend, Point center, Point radius, Point focus, Matrix transform)
	{
		if (blend == null)
			throw new ArgumentNullException("blend");
		if (center == null)
			throw new ArgumentNullException("center");
		if (radius == null)
			throw new ArgumentNullException("radius");
		if (focus == null)
			throw new ArgumentNullException("focus");
		if (transform == null)
			throw new ArgumentNullException("transform");

		_blend = blend;
		_center = center;
		_radius = radius;
		_focus = focus;
		_transform = transform;
	}

	internal override BrushType Type { get { return BrushType.RadialGradientDirect; } }

	public ColorBlend Blend { get { return _blend; } }

	public Point Center { get { return _center; } }

	public Point Radius { get { return _radius; } }

	public Point Focus { get { return _focus; } }

	public Matrix Transform { get { return _transform; } }


	internal override object ToNative(Native.Platform platform)
	{
		// GetNativeBrush also allocates the cache array that SetNativeBrush writes to below.
		object native = GetNativeBrush(platform);
		if (native != null)
			return native;

		switch (platform)
		{
		case Native.Platform.GDIPlus:
		{
			int n = _blend.Count;
			if (n == 0)
				native = new S3D.SolidBrush(S3D.Color.Black);
			else
				if (n == 1)
					native = new S3D.SolidBrush((S3D.Color)(_blend[0].Color.ToNative(platform)));
				else
				{
					S3D2D.GraphicsPath gp = new S3D2D.GraphicsPath();
					// The bounding box is centered on _center; for example, center (10,10) and
					// radius (5,3) give RectangleF(5,7,10,6).
					gp.AddEllipse(new S3D.RectangleF(
							_center.X - _radius.X, _center.Y - _radius.Y,
							_radius.X * 2, _radius.Y * 2));
					// CenterPoint places the gradient's center color at the focus instead of the
					// ellipse center, and the transform then applies to the whole brush.
					native = new S3D2D.PathGradientBrush(gp)
					{
						InterpolationColors = (S3D2D.ColorBlend)(_blend.Complete().ToNative(platform)),
						CenterPoint = new S3D.PointF(_focus.X, _focus.Y),
						Transform = (S3D2D.Matrix)(_transform.ToNative(platform))
					};
				}
		}
			break;
		case Native.Platform.Other:
			// Other platforms get null and nothing is cached.
			return null;
		}
		
		SetNativeBrush(platform, native);
		return native;
	}
} //RadialGradientDirectBrush class

}//namespace
