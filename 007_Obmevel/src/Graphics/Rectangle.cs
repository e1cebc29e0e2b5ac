using System;

namespace Obmevel.Graphics
{
  /// <summary>
  /// Defines <b>Rectangle</b> class.
  /// </summary>
  public class Rectangle
  {
    // constructors

    #region Rectangle

    /// <summary>
    /// Defines <b>Rectangle</b> constructor.
    /// </summary>
    /// <param name="x">rectangle x</param>
    /// <param name="y">rectangle y</param>
    /// <param name="width">rectangle width</param>
    /// <param name="height">rectangle height</param>
    public Rectangle(float x, float y, float width, float height)
    {
      _x = x;
      _y = y;
      _width = width;
      _height = height;
    }

    #endregion

    // properties

    #region X

    /// <summary>
    /// Gets rectangle x.
    /// </summary>
    public float X
    {
      get
      {
        return _x;
      }
    }

    #endregion

    #region Y

    /// <summary>
    /// Gets rectangle y.
    /// </summary>
    public float Y
    {
      get
      {
        return _y;
      }
    }

    #endregion

    #region Width

    /// <summary>
    /// Gets rectangle width.
    /// </summary>
    public float Width
    {
      get
      {
        return _width;
      }
    }

    #endregion

    #region Height
    
    /// <summary>
    /// Gets rectangle height.
    /// </summary>
    public float Height
    {
      get
      {
        return _height;
      }
    }

    #endregion

    #region IsEmpty

    /// <summary>
    /// Gets a value that indicates whether rectangle is empty.
    /// </summary>
    public bool IsEmpty
    {
      get
      {
        // Only the all-zero rectangle counts as empty. A zero width or height at any other
        // position does not.
        if (_x == 0 && _y == 0 && _width == 0 && _height == 0)
        {
          return true;
        }

        return false;
      }
    }

    #endregion

    // methods

    #region Intersects

    /// <summary>
    /// Indicates whether current rectangle intersects with specified
    /// rectangle region.
    /// </summary>
    /// <param name="x">region x</param>
    /// <param name="y">region y</param>
    /// <param name="width">region width</param>
    /// <param name="height">region height</param>
    /// <returns>rectangle regions intersect</returns>
    public bool Intersects(float x, float y, float width, float height)
    {
      // Edges that only touch do not intersect, so (0,0,10,10) and (10,0,5,5) give false.
      if (x + width <= _x || y + height <= _y || x >= _x + _width || y >= _y + _height)
      {
        return false;
      }

      return true;
    }

    #endregion

    #region Intersection

    /// <summary>
    /// Calculates intersection of current rectangle and specified
    /// rectangle region.
    /// </summary>
    /// <param name="x">region x</param>
    /// <param name="y">region y</param>
    /// <param name="width">region width</param>
    /// <param name="height">region height</param>
    /// <returns>rectangle</returns>
    public Rectangle Intersection(float x, float y, float width, float height)
    {
      // Each edge is clamped to the inner of the two. Non-overlapping regions return null, so
      // callers test the result.
      if (Intersects(x, y, width, height))
      {
        float ax = _x;
        float ay = _y;
        float aex = ax + _width;
        float aey = ay + _height;

        float bx = x;
        float by = y;
        float bex = bx + width;
        float bey = by + height;

        if (ax < bx)
        {
          ax = bx;
        }

        if (ay < by)
        {
          ay = by;
        }

        if (aex > bex)
        {
          aex = bex;
        }

        if (aey > bey)
        {
          aey = bey;
        }

        // Example: (0,0,10,10) with (5,5,10,10) gives (5,5,5,5).
        return new Rectangle(ax, ay, aex - ax, aey - ay);
      }

      return null;
    }

    #endregion

    #region Union

    /// <summary>
    /// Calculates union of current rectangle and specified
    /// rectangle region.
    /// </summary>
    /// <param name="x">region x</param>
    /// <param name="y">region y</param>
    /// <param name="width">region width</param>
    /// <param name="height">region height</param>
    /// <returns>rectangle</returns>
    public Rectangle Union(float x, float y, float width, float height)
    {
      // Smallest box covering both: (0,0,2,2) with (5,5,1,1) gives (0,0,6,6).
      float ax = Math.Min(_x, x);
      float ay = Math.Min(_y, y);
      float aex = Math.Max(_x + _width, x + width);
      float aey = Math.Max(_y + _height, y + height);
      return new Rectangle(ax, ay, aex - ax, aey - ay);
    }

    #endregion

    #region Union

    /// <summary>
    /// Calculates union of current rectangle and specified
    /// rectangle point.
    /// </summary>
    /// <param name="x">point x</param>
    /// <param name="y">point y</param>
    /// <returns>rectangle</returns>
    public Rectangle Union(float x, float y)
    {
      // A point beyond the box stretches its far edge to that point, yet PointInside treats the
      // far edge as outside.
      float ax = Math.Min(_x, x);
      float ay = Math.Min(_y, y);
      float aex = Math.Max(_x + _width, x);
      float aey = Math.Max(_y + _height, y);
      return new Rectangle(ax, ay, aex - ax, aey - ay);
    }

    /// <summary>
    /// Calculates union of current rectangle and specified point.
    /// </summary>
    /// <param name="point">point</param>
    /// <returns>rectangle</returns>
    public Rectangle Union(Point point)
    {
      return Union(point.X, point.Y);
    }

    #endregion

    #region PointInside

    /// <summary>
    /// Indicates whether specified point lays inside current rectangle.
    /// </summary>
    /// <param name="x">point x</param>
    /// <param name="y">point y</param>
    /// <returns>point is inside</returns>
    public bool PointInside(float x, float y)
    {
      // Half-open test: points on the left and top edges are inside, points on the right and
      // bottom edges are not.
      if (x >= _x && x - _x < _width && y >= _y && y - _y < _height)
      {
        return true;
      }
       
      return false;
    }

    #endregion

    #region Clone

    /// <summary>
    /// Provides deep copy of current rectangle instance.
    /// </summary>
    /// <returns>rectangle</returns>
    public Rectangle Clone()
    {
      // All four fields are floats, so the new instance is a full copy.
      return new Rectangle(_x, _y, _width, _height);
    }

    #endregion

    #region ToNative

    /// <summary>
    /// Gets the rectangle as a System.Drawing.RectangleF for GDI+; null for other platforms.
    /// </summary>
    internal object ToNative(Native.Platform platform)
    {
      if (platform == Native.Platform.GDIPlus)
      {
        return new System.Drawing.RectangleF(_x, _y, _width, _height);
      }

      return null;
    }

    #endregion

    // fields

    private float _x;
    private float _y;
    private float _width;
    private float _height;
  }
}
