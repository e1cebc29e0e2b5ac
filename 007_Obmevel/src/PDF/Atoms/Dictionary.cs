using System.Collections.Generic;

namespace Obmevel.PDF.Atoms
{
  /// <summary>
  /// Dictionary written as "&lt;&lt; /Key value ... &gt;&gt;", entries in the order added.
  /// </summary>
  internal class Dictionary : List<Dictionary.Entry>, IAtom
  {
    /// <summary>
    /// One key and its value.
    /// </summary>
    public class Entry
    {
      private Name _key;
      private IAtom _value;

      public Entry(Name key, IAtom value)
      {
        _key = key;
        _value = value;
      }

      public Name Key
      {
        get { return _key; }
      }

      public IAtom Value
      {
        get { return _value; }
      }
    }

    /// <summary>
    /// Gets or sets number of entries written per line, as for Array.
    /// </summary>
    public int WrapBound
    {
      get { return _wrapBound; }
      set { _wrapBound = value; }
    }

    public void Add(Name key, IAtom value)
    {
      Add(new Entry(key, value));
    }

    /// <summary>
    /// WrapBound 1 puts each entry on its own line between the brackets.
    /// </summary>
    public void Write(Writer writer)
    {
      int count = this.Count;
      if (_wrapBound == 1)
      {
        writer.Write("<<");
        writer.Write((byte)10);
      }
      else
      {
        writer.Write("<< ");
      }

      for (int index = 0; index < count; index++)
      {
        this[index].Key.Write(writer);
        writer.Write(" ");
        this[index].Value.Write(writer);
        if (_wrapBound == 1)
        {
          writer.Write((byte)10);
        }
        else if (index < count - 1)
        {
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

      writer.Write(_wrapBound == 1 ? ">>" : " >>");
    }

    private int _wrapBound;
  }
}
