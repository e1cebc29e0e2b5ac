/*
 * Builds a PDF font encoding that assigns single-byte codes to characters on demand, running 'A'
 * to 'Z' and then 'a' to 'z'. Write emits it as a dictionary based on WinAnsiEncoding, with a
 * Differences array that lists the glyph name for each assigned code in order.
 */
using System.Collections.Generic;
using Obmevel.Sparkle.PDF.Atoms;

// reserved: 52 ([A-Za-z])

namespace Obmevel.Sparkle.PDF
{
  internal class Encoding : Object
  {
    List<string> _content;
    Dictionary<char, int> _hash;

    int _firstIndex;
    int _lastIndex;

    public Encoding()
    {
      _content = new List<string>(26 * 2);
      _hash = new Dictionary<char, int>(100);

      _firstIndex = (int)'A'; // 65
      // Starts one below FirstIndex, so the first Add yields 65.
      _lastIndex = _firstIndex - 1; // 64
    }

    public int FirstIndex
    {
      get { return _firstIndex; }
    }

    public int LastIndex
    {
      get { return _lastIndex; }
    }

    public int CharCode(char ch)
    {
      if (_hash.ContainsKey(ch))
      {
        return _hash[ch];
      }

      return -1;
    }

    public int Add(char ch, string name)
    {
      if (!_hash.ContainsKey(ch))
      {
        _lastIndex++;
        // After 'Z' (90) the next code would be '[' (91); adding 'a' - '[' (6) jumps to 97, so the
        // 27th character gets 'a'.
        if (_lastIndex == (int)'[') // 91
        {
          _lastIndex += ('a' - '[');
        }

        _content.Add(name);
        _hash.Add(ch, _lastIndex);
      }

      return _lastIndex;
    }

    public bool Full
    {
      get
      {
        // 52 is 26 upper-case plus 26 lower-case codes.
        if (_content.Count >= 52)
        {
          return true;
        }

        return false;
      }
    }

    public override void Write(Writer writer)
    {
      writer.Write(_id);
      writer.Write(" 0 obj");
      writer.Write((byte)'\n');

      Dictionary dct =
        new Dictionary();
      dct.WrapBound = 1;

      dct.Add(new Name("Type"), new Name("Encoding"));
      dct.Add(new Name("BaseEncoding"), new Name("WinAnsiEncoding"));

      int count = _content.Count;
      if (count > 0)
      {
        Array arr =
          new Array();
        arr.WrapBound = 16;

        arr.Add(new Integer(_firstIndex));
        for (int i = 0; i < count; i++)
        {
          // The 27th name belongs to code 97, matching the jump in Add, so Differences restates
          // the new starting code before it.
          if (i == 26)
          {
            arr.Add(new Integer(97));
          }

          arr.Add(new Name(_content[i]));
        }

        dct.Add(new Name("Differences"), arr);
      }

      dct.Write(writer);

      writer.Write((byte)'\n');
      writer.Write("endobj");
      writer.Write((byte)'\n');
    }
  }
}
