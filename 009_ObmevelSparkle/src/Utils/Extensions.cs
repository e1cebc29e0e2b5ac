/*
 * Helper that reports whether a float array is null or has no elements.
 */
namespace Obmevel.Sparkle.Utils
{
    internal static class Extensions
    {
        public static bool IsNullOrEmpty(float[] array)
        {
            return (array == null || array.Length == 0);
        }
    }
}
