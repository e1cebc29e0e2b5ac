/*
 * Directional override state for bidi: none, forced left-to-right, or forced right-to-left.
 */
namespace Obmevel.Utils.Unicode.Bidi
{
    internal enum OverrideStatus
    {
        Neutral,
        LTR,    // Left-to-right
        RTL,    // Right-to-left
    }
}
