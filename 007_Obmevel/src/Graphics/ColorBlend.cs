using System;
using System.Collections.Generic;

namespace Obmevel.Graphics
{
  /// <summary>
  /// Defines <b>ColorBlend</b> class.
  /// </summary>
  public class ColorBlend : List<ColorBlend.Entry>
  {
    public class Entry
    {
      public Entry(Color color, float offset)
      {
        // Color can never be null here or through the setter. Offset is not range-checked.
        if (color == null)
        {
          throw new ArgumentNullException("color");
        }

        _color = color;
        _offset = offset;
      }

      // properties

      #region Color

      /// <summary>
      /// Gets or sets blend color.
      /// </summary>
      public Color Color
      {
        get
        {
          return _color;
        }
        set
        {
          if (value == null)
          {
            throw new ArgumentNullException();
          }

          _color = value;
        }
      }

      #endregion

      #region Offset

      /// <summary>
      /// Gets or sets blend offset.
      /// </summary>
      public float Offset
      {
        get
        {
          return _offset;
        }
        set
        {
          _offset = value;
        }
      }

      #endregion

      // fields

      private Color _color;
      private float _offset;
    }

    /// <summary>
    /// Defines <b>ColorBlend</b> constructor.
    /// </summary>
    public ColorBlend()
    {
    }

    /// <summary>
    /// Defines <b>ColorBlend</b> constructor.
    /// </summary>
    /// <param name="startColor">gradient start color</parama>
    /// <param name="endColor">gradient end color</param>
    public ColorBlend(Color startColor, Color endColor)
    {
      // A null start or end color throws here.
      Add(startColor, 0f);
      Add(endColor, 1f);
    }
    
    #region Add

    /// <summary>
    /// Addes color bleding entry.
    /// </summary>
    /// <param name="color">blend color</param>
    /// <param name="offset">blend offset</param>
    public void Add(Color color, float offset)
    {
      // Resolves to the List overload taking an Entry; the null check happens in Entry.
      this.Add(new Entry(color, offset));
    }

    #endregion

    #region Insert

    /// <summary>
    /// Insert color bleding entry.
    /// </summary>
    /// <param name="index">insert index</param>
    /// <param name="color">blend color</param>
    /// <param name="offset">blend offset</param>
    public void Insert(int index, Color color, float offset)
    {
      this.Insert(index, new Entry(color, offset));
    }

    #endregion

    #region Complete

    /// <summary>
    /// Completes color blend creation. After calling this method color blend is
    /// considered as final and any change leads to undefined behaviour.
    /// </summary>
    /// <returns>complete color blend</returns>
    public ColorBlend Complete()
    {
      // Needs at least one entry; an empty blend throws from this[0]. Returns a new blend and
      // leaves this one unchanged. If missing, the first color is repeated at 0 and the last at 1:
      // 0.2 red and 0.7 blue become 0 red, 0.2 red, 0.7 blue, 1 blue.
      ColorBlend result = new ColorBlend();
      if (this[0].Offset != 0)
      {
        result.Add(this[0].Color, 0f);
      }

      // Entries are copied in list order without sorting. Each color object is shared with the
      // result.
      foreach (Entry entry in this)
      {
        result.Add(entry.Color, entry.Offset);
      }

      if (this[this.Count - 1].Offset != 1)
      {
        result.Add(this[this.Count - 1].Color, 1f);
      }

      return result;
    }

    #endregion

    #region ToNative

    /// <summary>
    /// Gets the blend as a System.Drawing.Drawing2D.ColorBlend for GDI+; null for other
    /// platforms.
    /// </summary>
    internal virtual object ToNative(Native.Platform platform)
    {
      if (platform == Native.Platform.GDIPlus)
      {
        System.Drawing.Drawing2D.ColorBlend blend = new System.Drawing.Drawing2D.ColorBlend(Count);
        for (int i = 0; i < Count; i++)
        {
          blend.Colors[i] = (System.Drawing.Color)this[i].Color.ToNative(platform);
          blend.Positions[i] = this[i].Offset;
        }
        return blend;
      }

      return null;
    }

    #endregion
  }
}
