using System.Collections.Generic;

namespace Obmevel.Sparkle.Graphics
{
	/// <summary>
	/// Defines <b>PointCollection</b>.
	/// </summary>
	public class PointCollection : List<Point>
	{
    // methods

    #region Add

    /// <summary>
    /// Provides special add method for <b>Point</b> values.
    /// </summary>
    /// <param name="x">x coordinates</param>
    /// <param name="y">y coordinates</param>
    public void Add(float x, float y)
    {
      // Wraps the coordinates in a new Point. The inherited List.Add(Point) is still available.
      base.Add(new Point(x, y));
    }

    #endregion

    #region Insert

    /// <summary>
    /// Provides special insert method for <b>Point</b> values.
    /// </summary>
    /// <param name="index">insert index</param>
    /// <param name="x">x coordinates</param>
    /// <param name="y">y coordinates</param>
    public void Insert(int index, float x, float y)
    {
      // Same for insertion; the index follows List.Insert rules.
      base.Insert(index, new Point(x, y));
    }

    #endregion
	}
}
