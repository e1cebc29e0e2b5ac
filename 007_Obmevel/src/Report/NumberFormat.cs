/*
 * Numbering styles: decimal, small or big letters, and small or big roman numerals; Decimal is 0.
 */
namespace Obmevel.Report
{
    public enum NumberFormat
    {
        Decimal = 0,
        SmallLetters,
        BigLetters,
        SmallRoman,
        BigRoman
    }
}
