/*
 * Converts between numeric, textual and unit forms used elsewhere in the library: hex-digit
 * parsing, big-endian byte packing, hex, octal, binary and decimal text, letter and Roman
 * numbering, lengths in points, and comma-list splitting and joining. Number parsing and float
 * formatting use the en-US formats built in the static constructor, so results do not depend on
 * the current culture. The radix printers take their characters from the Defs tables, and
 * CharBuffer accumulates text while splitting and joining.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

using Obmevel.Graphics;

namespace Obmevel.Utils
{
  internal static class Converter
  {
    private static NumberFormatInfo _nfi;
    private static DateTimeFormatInfo _dtfi;

    /// <summary>
    /// Pins the decimal separator to "." and the date and time separators to "/" and ":" so that
    /// output is stable across machines.
    /// </summary>
    static Converter()
    {
      _nfi = new CultureInfo("en-US", false).NumberFormat;
      _nfi.NumberDecimalSeparator = ".";
      _dtfi = new CultureInfo("en-US", false).DateTimeFormat;
      _dtfi.DateSeparator = "/";
      _dtfi.TimeSeparator = ":";
    }

    public static NumberFormatInfo NumberFormatInfo { get { return _nfi; } }

    public static DateTimeFormatInfo DateTimeFormatInfo { get { return _dtfi; } }

    /// <summary>
    /// Accepts upper- or lowercase hex letters. Any other non-digit character yields 0 instead of
    /// failing.
    /// </summary>
    public static int ToDigit(char ch)
    {
      if (ch >= '0' && ch <= '9') return (ch - '0');
      if (ch >= 'a' && ch <= 'f') return (ch - 'a' + 10);
      if (ch >= 'A' && ch <= 'F') return (ch - 'A' + 10);
      return 0;
    }

    /// <summary>
    /// Packs most significant byte first, so 0x01020304 becomes {1, 2, 3, 4}. ToInt(byte[])
    /// reverses this and reads exactly the first four bytes.
    /// </summary>
    public static byte[] ToByteArray(this int value)
    {
      return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
    }

    public static int ToInt(this byte[] buffer)
    {
      int v1 = buffer[0] << 24;
      int v2 = buffer[1] << 16;
      int v3 = buffer[2] << 8;
      int v4 = buffer[3];
      return (v1 | v2 | v3 | v4);
    }

    /// <summary>
    /// Infers the base from a C-style prefix: "0x1F" gives 31, "017" is octal and gives 15, and
    /// "-12" gives -12. A single character is read as one hex digit, so "a" gives 10. Digits are
    /// not checked against the base, and characters that are not hex digits count as 0.
    /// </summary>
    public static int ToInt(string s)
    {
      int length = s.Length;
      if (length == 0) return 0;
      if (length == 1) return ToDigit(s[0]);
      int value = 0;
      int i = 0;
      bool negative = false;
      if (s[i] == '-')
      {
        if (length == 2) return -ToDigit(s[1]);
        negative = true;
        i++;
      }
      int bits = 10;
      if (s[i] == '0')
      {
        bits = 8;
        i++;
        // Indexing s[i] here assumes at least one character follows the "0". For "0x" the loop
        // then runs zero times and the result is 0.
        if (s[i] == 'x')
        {
          bits = 16;
          i++;
        }
      }
      for (; i < length; i++)
      {
        char ch = s[i];
        value *= bits;
        value += ToDigit(ch);
      }
      if (negative) value = -value;
      return value;
    }

    public static string ToHex(byte b)
    {
      // Indexes the table with the high and low nibbles, so 0x3C gives "3C".
      return new string(new char[] { Defs.HexDigits[b >> 4], Defs.HexDigits[b & 0xf] }, 0, 2);
    }

    /// <summary>
    /// Fills the buffer right to left one nibble at a time. The uint cast makes negative values
    /// print as their 32-bit pattern, so -1 gives "FFFFFFFF" and 255 gives "FF".
    /// </summary>
    public static string ToHex(int value)
    {
      if (value == 0) return "0";
      int length = 8;
      char[] buffer = new char[length];
      int i = length - 1;
      uint number = (uint)value;
      int mask = 0xf;
      for (; number != 0; number >>= 4)
      {
        int bits = (int)(number & mask);
        buffer[i] = Defs.HexDigits[bits];
        i--;
      }
      // i has moved one past the leftmost digit, so stepping forward gives the start of the
      // written text.
      i++;
      return new string(buffer, i, length - i);
    }

    /// <summary>
    /// Uses 3-bit groups. Twelve slots cover the 11 octal digits of a 32-bit value, so -1 gives
    /// "37777777777". The first eight hex digits serve as octal digits.
    /// </summary>
    public static string ToOctal(int value)
    {
      if (value == 0) return "0";
      int length = 12;
      char[] buffer = new char[length];
      int i = length - 1;
      uint number = (uint)value;
      int mask = 0x7;
      for (; number != 0; number >>= 3)
      {
        int bits = (int)(number & mask);
        buffer[i] = Defs.HexDigits[bits];
        i--;
      }
      i++;
      return new string(buffer, i, length - i);
    }

    /// <summary>
    /// Uses 1-bit groups, with one slot per bit of a 32-bit value.
    /// </summary>
    public static string ToBin(int value)
    {
      if (value == 0) return "0";
      int length = 32;
      char[] buffer = new char[length];
      int i = length - 1;
      uint number = (uint)value;
      int mask = 0x1;
      for (; number != 0; number >>= 1)
      {
        int bits = (int)(number & mask);
        buffer[i] = Defs.HexDigits[bits];
        i--;
      }
      i++;
      return new string(buffer, i, length - i);
    }

    public static string ToString(int value)
    {
      // int.MinValue needs its own case because negating it overflows and stays negative.
      if (value == int.MinValue) return "-2147483648";
      if (value == int.MaxValue) return "2147483647";
      if (value == 0) return "0";
      // Twelve slots hold the 10 digits of an int plus a sign. For -305, the digits 5, 0 and 3 are
      // written right to left, and then the '-' goes into the slot just before them.
      int length = 12;
      char[] buffer = new char[length];
      bool negative = false;
      if (value < 0)
      {
        negative = true;
        value = -value;
      }
      int i = length - 1;
      for (; value != 0; value /= 10)
      {
        int r = value % 10;
        buffer[i--] = Defs.Digits[r];
      }
      if (negative)
      {
        buffer[i] = '-';
      }
      else
      {
        i++;
      }
      return new string(buffer, i, length - i);
    }

    /// <summary>
    /// Builds a pattern such as "0.###" for precision 3. Trailing zeros are dropped, so 2.5 gives
    /// "2.5" and 1.23456 gives "1.235".
    /// </summary>
    public static string ToString(float value, int precision)
    {
      int length = precision + 2;
      char[] c = new char[length];
      c[0] = '0';
      c[1] = '.';
      for (int i = 2; i < length; i++) c[i] = '#';
      return value.ToString(new string(c), _nfi);
    }

    /// <summary>
    /// Repeats a single letter, once for each full cycle of 26. For example, 1 gives "a", 28 gives
    /// "bb" and 53 gives "aaa".
    /// </summary>
    public static string ToLetterNumber(int number)
    {
      string result = "";
      char ed = (char)('a' + (number - 1) % 26);
      result += ed.ToString();
      while (number > 26)
      {
        number -= 26;
        result += ed.ToString();
      }
      return result;
    }

    /// <summary>
    /// Clamps the input to 1..5999 because the thousands table only goes up to five m's. It splits
    /// the number into decimal digits, each of which picks its lowercase part, so 1994 becomes "m"
    /// + "cm" + "xc" + "iv".
    /// </summary>
    public static string ToRomanNumber(int number)
    {
      string result = "";
      if (number < 1) number = 1;
      if (number > 5999) number = 5999;
      int n0 = (number - number % 1000) / 1000;
      number %= 1000;
      int n1 = (number - number % 100) / 100;
      number %= 100;
      int n2 = (number - number % 10) / 10;
      int n3 = (number % 10);
      return (result + Defs.RomanThousands[n0] + Defs.RomanHundreds[n1] + Defs.RomanTens[n2] + Defs.RomanUnits[n3]);
    }

    /// <summary>
    /// Returns null for a null or empty array and otherwise converts each element with the string
    /// overload.
    /// </summary>
    public static float[] ToPoints(string[] values)
    {
      if (values.IsNullOrEmpty()) return null;
      int length = values.Length;
      float[] result = new float[length];
      for (int i = 0; i < length; i++)
      {
        result[i] = ToPoints(values[i]);
      }
      return result;
    }

    /// <summary>
    /// A two-letter suffix picks the unit, and text without a recognised suffix is taken as points.
    /// For example, "10px" gives 7.5, "1440tw" gives 72 and "25.4mm" gives 72. Numbers parse with
    /// "." as the decimal mark, and text that Convert.ToSingle rejects raises its exception.
    /// </summary>
    public static float ToPoints(string s)
    {
      if (s.EndsWith("pt"))
      {
        s = s.Substring(0, s.Length - 2);
        s = s.Trim();
        return Convert.ToSingle(s, _nfi);
      }
      else if (s.EndsWith("px"))
      {
        s = s.Substring(0, s.Length - 2);
        s = s.Trim();
        return PixelsToPoints(Convert.ToSingle(s, _nfi));
      }
      else if (s.EndsWith("tw"))
      {
        s = s.Substring(0, s.Length - 2);
        s = s.Trim();
        return TwipsToPoints(Convert.ToSingle(s, _nfi));
      }
      else if (s.EndsWith("mm"))
      {
        s = s.Substring(0, s.Length - 2);
        s = s.Trim();
        return MillimetersToPoints(Convert.ToSingle(s, _nfi));
      }
      return Convert.ToSingle(s, _nfi);
    }

    /// <summary>
    /// There are 20 twips per point.
    /// </summary>
    public static float TwipsToPoints(float twips)
    {
      return twips / 20;
    }

    public static float PointsToTwips(float points)
    {
      return points * 20;
    }

    /// <summary>
    /// These conversions use 96 pixels and 72 points per inch.
    /// </summary>
    public static float PixelsToPoints(float pixels)
    {
      return pixels / 96 * 72;
    }

    public static float PointsToPixels(float points)
    {
      return points / 72 * 96;
    }

    /// <summary>
    /// These conversions use 25.4 mm and 72 points per inch.
    /// </summary>
    public static float MillimetersToPoints(float mm)
    {
      return mm / 25.4f * 72;
    }

    public static float PointsToMillimeters(float points)
    {
      return points / 72 * 25.4f;
    }

    public static string[] Split(string data)
    {
      return Split(data, ',', SplitOptions.None);
    }

    public static string[] Split(string data, char separator)
    {
      return Split(data, separator, SplitOptions.None);
    }

    public static string[] Split(string data, SplitOptions options)
    {
      return Split(data, ',', options);
    }

    /// <summary>
    /// Returns null for null input. Every entry is trimmed. Text left after the last separator is
    /// added at the end, so "a," gives just ["a"].
    /// </summary>
    public static string[] Split(string data, char separator, SplitOptions options)
    {
      if (data == null) return null;
      List<string> list = new List<string>();
      CharBuffer cb = new CharBuffer();
      switch (options)
      {
        // Every separator closes an entry, even an empty one, so "a,,b" gives ["a", "", "b"].
        case SplitOptions.None:
          {
            foreach (char ch in data)
            {
              if (ch == separator)
              {
                list.Add(cb.ToString().Trim());
                cb.Clear();
              }
              else
              {
                cb.Add(ch);
              }
            }
            break;
          }
        // Brackets form groups whose separators are kept, so "a[b,c]d" gives ["a", "b,c", "d"].
        // Each bracket flushes the pending text, or adds null when there is none, so "[1,2]" gives
        // [null, "1,2"]. Outside groups, consecutive separators add no empty entries.
        case SplitOptions.Groups:
          {
            bool group = false;
            foreach (char ch in data)
            {
              switch (ch)
              {
                case '[':
                  {
                    if (cb.Count > 0)
                    {
                      list.Add(cb.ToString().Trim());
                      cb.Clear();
                    }
                    else
                    {
                      list.Add(null);
                    }
                    group = true;
                    break;
                  }
                case ']':
                  {
                    if (cb.Count > 0)
                    {
                      list.Add(cb.ToString().Trim());
                      cb.Clear();
                    }
                    else
                    {
                      list.Add(null);
                    }
                    group = false;
                    break;
                  }
                default:
                  {
                    if (!group && ch == separator)
                    {
                      if (cb.Count > 0)
                      {
                        list.Add(cb.ToString().Trim());
                        cb.Clear();
                      }
                    }
                    else
                    {
                      cb.Add(ch);
                    }
                    break;
                  }
              }
            }
            break;
          }
      }
      if (cb.Count > 0) list.Add(cb.ToString().Trim());
      return list.ToArray();
    }

    public static string Join(string[] values)
    {
      return Join(values, ',');
    }

    /// <summary>
    /// Returns null for a null or empty array. Items are joined with a comma and a space, so "a"
    /// and "b" give "a, b".
    /// </summary>
    public static string Join(string[] values, char separator)
    {
      if (values.IsNullOrEmpty()) return null;
      CharBuffer cb = new CharBuffer();
      int count = values.Length;
      foreach (string s in values)
      {
        cb.Add(s);
        if (count-- > 1)
        {
          cb.Add(", ");
        }
      }
      return cb.ToString();
    }

    public static string Join(float[] values)
    {
      return Join(values, ',');
    }

    /// <summary>
    /// Formats each value with at most three decimals through ToString(float, int) before joining.
    /// </summary>
    public static string Join(float[] values, char separator)
    {
      if (values.IsNullOrEmpty()) return null;
      CharBuffer cb = new CharBuffer();
      int count = values.Length;
      foreach (float f in values)
      {
        cb.Add(ToString(f, 3));
        if (count-- > 1)
        {
          cb.Add(", ");
        }
      }
      return cb.ToString();
    }

    /// <summary>
    /// Repeats s while the running total is below width, then sets width to the width of the
    /// returned text. With a string 3 wide and width 10, three copies are added and width becomes
    /// 9. A non-positive string width returns an empty string and zero, which also avoids an
    /// endless loop.
    /// </summary>
    public static string RepeatString(string s, IGraphics graphics, ref float width)
    {
      CharBuffer cb = new CharBuffer();
      float w = graphics.StringWidth(s);
      if (w <= 0)
      {
        width = 0;
        return string.Empty;
      }
      float total = w;
      while (total < width)
      {
        cb.Add(s);
        total += w;
      }
      width = total - w;
      return cb.ToString();
    }

    public enum SplitOptions
    {
      None,
      Groups,
    }
  }
}
