/*
 * Paragraph base direction for bidi work: left-to-right, right-to-left, or unknown.
 */
namespace Obmevel.Utils.Unicode.Bidi
{
    internal enum BaseDirection
    {
        LTR,
        RTL,
        Unknown,
    }
}
