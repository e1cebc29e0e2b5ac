using System;

namespace Obmevel.Sparkle.Graphics
{
  /// <summary>
  /// Defines <b>TextureBrush</b> class.
  /// </summary>
  public class TextureBrush : IndirectBrush
  {
    /// <summary>
    /// Defines <b>TextureBrush</b> constructor.
    /// </summary>
    /// <param name="image">texture image</param>
    public TextureBrush(Image image) : this(image, 0f, 1f, new Point(0f, 0f))
    {
    }

    /// <summary>
    /// Defines <b>TextureBrush</b> constructor.
    /// </summary>
    /// <param name="image">texture image</param>
    /// <param name="angle">texture angle</param>
    public TextureBrush(Image image, float angle) : this(image, angle, 1f, new Point(0f, 0f))
    {
    }

    /// <summary>
    /// Defines <b>TextureBrush</b> constructor.
    /// </summary>
    /// <param name="image">texture image</param>
    /// <param name="angle">texture angle</param>
    /// <param name="scale">texture scale</param>
    public TextureBrush(Image image, float angle, float scale) : this(image, angle, scale, new Point(0f, 0f))
    {
    }

    /// <summary>
    /// Defines <b>TextureBrush</b> constructor.
    /// </summary>
    /// <param name="image">texture image</param>
    /// <param name="angle">texture angle</param>
    /// <param name="scale">texture scale</param>
    /// <param name="offset">texture offset</param>
    public TextureBrush(Image image, float angle, float scale, Point offset)
    {
      // Only image and offset are checked; angle and scale are taken as given.
      if (image == null)
      {
        throw new ArgumentNullException("image");
      }

      if (offset == null)
      {
        throw new ArgumentNullException("offset");
      }

      _image = image;
      _angle = angle;
      _scale = scale;
      _offset = offset;
    }

    // properties

    #region Type

    /// <summary>
    /// Gets brush type.
    /// </summary>
    internal override BrushType Type
    {
      get
      {
        return BrushType.Texture;
      }
    }

    #endregion

    #region Image

    /// <summary>
    /// Gets brush image.
    /// </summary>
    public Image Image
    {
      get
      {
        return _image;
      }
    }

    #endregion

    #region Angle

    /// <summary>
    /// Gets brush angle.
    /// </summary>
    public float Angle
    {
      get
      {
        return _angle;
      }
    }

    #endregion

    #region Scale

    /// <summary>
    /// Gets brush scale.
    /// </summary>
    public float Scale
    {
      get
      {
        return _scale;
      }
    }

    #endregion

    #region Offset

    /// <summary>
    /// Gets brush offset.
    /// </summary>
    public Point Offset
    {
      get
      {
        return _offset;
      }
    }

    #endregion

    // methods

    #region Bound

    /// <summary>
    /// Makes a bounded brush.
    /// </summary>
    /// <param name="x">bounds x</param>
    /// <param name="y">bounds y</param>
    /// <param name="width">bounds width</param>
    /// <param name="height">bounds height</param>
    /// <returns>bounded brush</returns>
    public override DirectBrush Bound(float x, float y, float width, float height)
    {
      Matrix matrix = new Matrix();

      // Angle is in degrees. 90 gives sin 1 and a cos near zero, not exactly 0, because of float
      // rounding.
      double radians = _angle * Math.PI / 180.0;
      float cos = (float)Math.Cos(radians);
      float sin = (float)Math.Sin(radians);
      // The steps are appended in this order: scale, rotation, translation.
      matrix.Multiply(new Matrix(_scale, 0, 0, _scale, 0, 0), MatrixOrder.Append);
      matrix.Multiply(new Matrix(cos, sin, -sin, cos, 0, 0), MatrixOrder.Append);
      // The translation is the bound origin plus Offset.
      matrix.Multiply(new Matrix(1, 0, 0, 1, x + _offset.X, y + _offset.Y), MatrixOrder.Append);

      return new TextureDirectBrush(_image, matrix);
    }

    #endregion

    // fields

    private Image _image;
    private float _angle;
    private float _scale;
    private Point _offset;
  }
}
