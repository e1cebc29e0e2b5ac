/*
 * Helpers for writing PDF text: one-byte-per-char conversion between strings and arrays, hex and
 * octal digits from Defs.HexDigits, and float formatting with a dot decimal separator.
 */
using System;
using System.Globalization;

namespace Obmevel.Sparkle.Utils
{
  internal static class Converter
  {
    static NumberFormatInfo _nfi;

    static Converter()
    {
      // A fixed culture with '.' keeps number output the same whatever the machine's locale.
      _nfi = new CultureInfo("en-US").NumberFormat;
      _nfi.NumberDecimalSeparator = ".";
    }

    public static NumberFormatInfo NumberFormatInfo
    {
      get { return _nfi; }
    }

    public static byte[] ToBytes(string s)
    {
      byte[] buffer = new byte[s.Length];

      int i = 0;
      foreach (char c in s)
      {
        // Each char keeps only its low 8 bits, so only code points up to 255 survive intact.
        buffer[i++] = (byte)c;
      }

      return buffer;
    }

    public static char[] ToChars(byte[] buffer)
    {
      char[] chs = new char[buffer.Length];

      int i = 0;
      foreach (byte b in buffer)
      {
        chs[i++] = (char)b;
      }

      return chs;
    }

    public static string ToHex(byte b)
    {
      char[] chs = new char[2];
      chs[0] = Defs.HexDigits[(b >> 4)]; // 0xF0
      chs[1] = Defs.HexDigits[(b & 0xF)];

      return new string(chs, 0, 2);
    }

    public static string ToOctal(int value)
    {
      if (value == 0)
      {
        return "0";
      }

      int size = 12;
      char[] chs = new char[size];
      int idx = size - 1;

      // As uint, negatives shift in zeros and the loop ends; -1 gives eleven digits, 37777777777.
      uint val = (uint)value;
      int mask = 0x7;

      while (val != 0)
      {
        int dig = (int)(val & mask);

        chs[idx] = Defs.HexDigits[dig];
        idx--;

        val >>= 3;
      }

      idx++;
      return new string(chs, idx, size - idx);
    }

    public static string ToString(float value, int precision)
    {
      int size = precision + 2; // "0." + precision
      char[] chs = new char[size];

      chs[0] = '0';
      chs[1] = '.';

      for (int i = 2; i < size; i++) // 0.###
      {
        chs[i] = '#';
      }

      // A "0.##"-style pattern prints at most precision decimals and drops trailing zeros, e.g.
      // 1.5 with precision 3 gives "1.5".
      return value.ToString(new string(chs), _nfi);
    }
  }
}
