namespace Obmevel.Readers.HTML
{
    /// <summary>
    /// The tags TextReader turns into text formatting, line breaks and images.
    /// </summary>
    internal enum SymbolType : short
    {
        B = 1,
        I,
        U,
        Font,
        A,
        Br,
        P,
        Img
    }
}
