/*
 * Holds shared constants and lookup tables: control byte codes, the degree-to-radian factor, digit
 * characters for Converter's radix printers, lowercase Roman-numeral parts indexed by decimal
 * digit, and glyph names for characters. The namespace also defines a small hash set that chains
 * colliding items in linked lists over a fixed number of buckets and never rehashes.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Utils
{
  internal static class Defs
  {
    public const byte Null = (byte)'\0';
    public const byte Tabulation = (byte)'\x9';
    public const byte LineFeed = (byte)'\xA';
    public const byte FormFeed = (byte)'\xC';
    public const byte CarriageReturn = (byte)'\xD';
    /// <summary>
    /// Multiplying a value in degrees by this factor gives radians.
    /// </summary>
    public const double RadianFactor = Math.PI / 180;
    public static char[] Digits = new char[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' };
    public static char[] OctalDigits = new char[] { '0', '1', '2', '3', '4', '5', '6', '7' };
    /// <summary>
    /// Converter also uses the first two and first eight entries as binary and octal digits.
    /// </summary>
    public static char[] HexDigits = new char[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9', 'A', 'B', 'C', 'D', 'E', 'F' };
    /// <summary>
    /// Each Roman table is indexed by one decimal digit. Entry 0 is empty, so a zero digit adds
    /// nothing.
    /// </summary>
    public static string[] RomanUnits = new string[] { "", "i", "ii", "iii", "iv", "v", "vi", "vii", "viii", "ix" };
    public static string[] RomanTens = new string[] { "", "x", "xx", "xxx", "xl", "l", "lx", "lxx", "lxxx", "xc" };
    public static string[] RomanHundreds = new string[] { "", "c", "cc", "ccc", "cd", "d", "dc", "dcc", "dccc", "cm" };
    /// <summary>
    /// With only six entries, thousands can reach 5, which is why ToRomanNumber clamps at 5999.
    /// </summary>
    public static string[] RomanThousands = new string[] { "", "m", "mm", "mmm", "mmmm", "mmmmm" };

    /// <summary>
    /// Glyph names of the printable ASCII characters from space (32) to tilde (126).
    /// </summary>
    private static string[] AsciiGlyphNames = ("space exclam quotedbl numbersign dollar percent ampersand quotesingle parenleft parenright " +
      "asterisk plus comma hyphen period slash zero one two three four five six seven eight nine colon semicolon less equal greater " +
      "question at A B C D E F G H I J K L M N O P Q R S T U V W X Y Z bracketleft backslash bracketright asciicircum underscore grave " +
      "a b c d e f g h i j k l m n o p q r s t u v w x y z braceleft bar braceright asciitilde").Split(' ');

    /// <summary>
    /// Adobe glyph list name of a character: the standard name for printable ASCII, "uniXXXX"
    /// for the rest, and null for control characters.
    /// </summary>
    public static string GetAGLName(char ch)
    {
      // Printable characters index the table from 32, so 'A' (65) maps to entry 33, "A".
      if (ch >= 32 && ch <= 126) return AsciiGlyphNames[ch - 32];
      // C0 controls (0–31) and 127–159 have no glyph name.
      if (ch < 32 || (ch >= 127 && ch < 160)) return null;
      // Everything else uses four uppercase hex digits, so 'é' becomes "uni00E9".
      return "uni" + ((int)ch).ToString("X4");
    }
  }

  /// <summary>
  /// The bucket count set in the constructor never changes, so chains simply lengthen as items are
  /// added. Capacity must be positive because it serves as the modulus for every lookup.
  /// </summary>
  internal class HashSet<T>
  {
    private int _capacity;
    private Entry[] _buffer;
    private int _count;
    private IEqualityComparer<T> _comparer;

    /// <summary>
    /// Defaults to 10 buckets and EqualityComparer&lt;T&gt;.Default.
    /// </summary>
    public HashSet() : this(10, null) { }

    public HashSet(IEqualityComparer<T> comparer) : this(10, comparer) { }

    public HashSet(int capacity) : this(capacity, null) { }

    public HashSet(int capacity, IEqualityComparer<T> comparer)
    {
      _capacity = capacity;
      _buffer = new Entry[_capacity];
      if (comparer != null)
      {
        _comparer = comparer;
      }
      else
      {
        _comparer = EqualityComparer<T>.Default;
      }
    }

    public int Count { get { return _count; } }

    public IEqualityComparer<T> Comparer { get { return _comparer; } }

    /// <summary>
    /// Builds a new list on each call, ordered by bucket and then by chain position rather than by
    /// insertion order.
    /// </summary>
    public List<T> Items
    {
      get
      {
        List<T> l = new List<T>(_count);
        for (int i = 0; i < _capacity; i++)
        {
          Entry entry = _buffer[i];
          if (entry != null)
          {
            l.Add(entry.Item);
            entry = entry.Next;
            while (entry != null)
            {
              l.Add(entry.Item);
              entry = entry.Next;
            }
          }
        }
        return l;
      }
    }

    public void Add(T item)
    {
      // The uint cast keeps negative hash codes from giving a negative bucket index.
      int cell = (int)((uint)_comparer.GetHashCode(item) % _capacity);
      Entry entry = _buffer[cell];
      if (entry == null)
      {
        _buffer[cell] = new Entry(item);
        _count++;
        return;
      }
      Entry last = null;
      while (entry != null)
      {
        // An item that already exists leaves the set and the count unchanged.
        if (_comparer.Equals(item, entry.Item)) return;
        last = entry;
        entry = entry.Next;
      }
      last.Next = new Entry(item);
      _count++;
    }

    /// <summary>
    /// Unlinks the first equal entry, updating the bucket head when the match is the first node. A
    /// missing item is ignored.
    /// </summary>
    public void Remove(T item)
    {
      int cell = (int)((uint)_comparer.GetHashCode(item) % _capacity);
      Entry first = _buffer[cell];
      if (first == null) return;
      Entry last = null;
      Entry entry = first;
      while (entry != null)
      {
        if (_comparer.Equals(item, entry.Item))
        {
          if (entry != first)
          {
            last.Next = entry.Next;
          }
          else
          {
            _buffer[cell] = first.Next;
          }
          _count--;
          return;
        }
        last = entry;
        entry = entry.Next;
      }
    }

    /// <summary>
    /// Skips the sweep when the set is already empty and otherwise nulls every bucket head.
    /// </summary>
    public void Clear()
    {
      if (_count > 0)
      {
        for (int i = 0; i < _capacity; i++)
        {
          _buffer[i] = null;
        }
        _count = 0;
      }
    }

    public bool Contains(T item)
    {
      int cell = (int)((uint)_comparer.GetHashCode(item) % _capacity);
      Entry entry = _buffer[cell];
      while (entry != null)
      {
        if (_comparer.Equals(item, entry.Item)) return true;
        entry = entry.Next;
      }
      return false;
    }

    /// <summary>
    /// A singly linked node that holds one item of a bucket's chain.
    /// </summary>
    public class Entry
    {
      private T _item;
      private Entry _next;

      public Entry() : this(default(T)) { }

      public Entry(T item)
      {
        _item = item;
      }

      public T Item { get { return _item; } set { _item = value; } }

      public Entry Next { get { return _next; } set { _next = value; } }
    }
  }
}
