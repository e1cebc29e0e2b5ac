namespace Obmevel.PDF
{
    /// <summary>
    /// Line-end characters of PDF output.
    /// </summary>
    internal static class Chars
    {
        public const char LF = '\n';
        public const char CR = '\r';
    }
}
