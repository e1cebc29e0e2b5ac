/*
 * Adds null-or-empty checks for the array types that Converter and other code test, plus a helper
 * that positions a non-generic enumerator by index.
 */
using System.Collections;

namespace Obmevel.Utils
{
  internal static class Extensions
  {
    public static bool IsNullOrEmpty(this string[] array)
    {
      if (array == null || array.Length == 0) return true;
      return false;
    }

    public static bool IsNullOrEmpty(this float[] array)
    {
      if (array == null || array.Length == 0) return true;
      return false;
    }

    public static bool IsNullOrEmpty(this int[] array)
    {
      if (array == null || array.Length == 0) return true;
      return false;
    }

    public static bool IsNullOrEmpty(this char[] array)
    {
      if (array == null || array.Length == 0) return true;
      return false;
    }

    /// <summary>
    /// Resets the enumerator and then advances it index times, ignoring the return values.
    /// Afterwards Current is the element at index - 1, and index 0 leaves it before the first
    /// element.
    /// </summary>
    public static void MoveTo(this IEnumerator enumerator, int index)
    {
      enumerator.Reset();
      for (int i = 0; i < index; i++)
      {
        enumerator.MoveNext();
      }
    }
  }
}
