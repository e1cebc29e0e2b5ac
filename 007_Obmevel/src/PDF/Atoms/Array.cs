using System.Collections.Generic;

namespace Obmevel.PDF.Atoms
{
  /// <summary>
  /// Defines <b>Array</b> class.
  /// </summary>
  internal class Array : List<IAtom>, IAtom
  {
    // properties

    #region WrapBound

    /// <summary>
    /// Gets or sets number of items written per line.
    /// </summary>
    public int WrapBound
    {
      get
      {
        return _wrapBound;
      }
      set
      {
        _wrapBound = value;
      }
    }

    #endregion

    #region Shrink

    /// <summary>
    /// Gets or sets a value that indicates whether a single item array
    /// is written as the item itself.
    /// </summary>
    public bool Shrink
    {
      get
      {
        return _shrink;
      }
      set
      {
        _shrink = value;
      }
    }

    #endregion

    // methods

    #region Write

    /// <summary>
    /// Writes PDF content to writer stream.
    /// </summary>
    /// <param name="writer">writer stream</param>
    public void Write(Writer writer)
    {
      int count = this.Count;
      // With Shrink set, a one-item array is written as the bare item, without brackets.
      if (count == 1 && _shrink)
      {
        this[0].Write(writer);
        return;
      }

      // WrapBound 1 puts the opening bracket and each item on their own lines. The closing bracket
      // then follows the last item with no space.
      if (_wrapBound == 1)
      {
        writer.Write("[");
        writer.Write((byte)10);
      }
      else
      {
        writer.Write("[ ");
      }

      for (int index = 0; index < count; index++)
      {
        this[index].Write(writer);
        if (index < count - 1)
        {
          // The > 0 test keeps a zero or negative WrapBound out of the modulo and puts every item
          // on one line. WrapBound 3 with five items writes "[ a b c", a newline, then "d e ]".
          if (_wrapBound > 0 && (index + 1) % _wrapBound == 0)
          {
            writer.Write((byte)10);
          }
          else
          {
            writer.Write(" ");
          }
        }
      }

      if (_wrapBound == 1)
      {
        writer.Write("]");
        return;
      }

      writer.Write(" ]");
    }

    #endregion

    // fields

    private int _wrapBound;
    private bool _shrink;
  }
}
