/*
 * Describes an image tiling with a rotation in degrees, a uniform scale and an offset, apart from
 * any shape. Bound turns it into a TextureDirectBrush for a shape at x, y by composing scale,
 * rotation and translation into one matrix.
 */
using System;
using S3D = System.Drawing;
using S3D2D = System.Drawing.Drawing2D;

namespace Obmevel.Graphics
{
/**
 * <summary>Represents a texture brush.</summary>
 */
public class TextureBrush: IndirectBrush
{

	Image _image;
	float _angle;
	float _scale;
	Point _offset;


	/// <summary>
	/// Defaults are no rotation, scale 1 and zero offset.
	/// </summary>
	public TextureBrush(Image image): this(image, 0, 1, new Point(0, 0)) {}

	public TextureBrush(Image image, float angle): this(image, angle, 1, new Point(0, 0)) {}

	public TextureBrush(Image image, float angle, float scale): this(image, angle, scale, new Point(0, 0)) {}

	public TextureBrush(Image image, float angle, float scale, Point offset)
	{
		if (image == null)
			throw new ArgumentNullException("image");
		if (offset == null)
			throw new ArgumentNullException("offset");

		_image = image;
		_angle = angle;
		_scale = scale;
		_offset = offset;
	}


	internal override BrushType Type { get { return BrushType.Texture; } }

	public Image Image { get { return _image; } }

	public float Angle { get { return _angle; } }

	public float Scale { get { return _scale; } }

	public Point Offset { get { return _offset; } }

	public override DirectBrush Bound(float x, float y, float width, float height)
	{
		Matrix transform = new Matrix();

		// Converts degrees to radians; for example, 90 gives cos 0 and sin 1, so the rotation
		// matrix is (0, 1, -1, 0).
		double angle = (_angle * Math.PI) / 180;
		float cos = (float)Math.Cos(angle);
		float sin = (float)Math.Sin(angle);

		// Each step is appended, so scaling comes first, then rotation, then the move to x +
		// offset.X, y + offset.Y. Each call returns a new direct brush with its own native cache.
		transform.Multiply(new Matrix(_scale, 0, 0, _scale, 0, 0), MatrixOrder.Append);
		transform.Multiply(new Matrix(cos, sin, -sin, cos, 0, 0), MatrixOrder.Append);
		transform.Multiply(new Matrix(1, 0, 0, 1, x + _offset.X, y + _offset.Y), MatrixOrder.Append);

		return new TextureDirectBrush(_image, transform);
	}
} //TextureBrush class

}//namespace
