/*
 * A keyword with no extra data that only passes its symbol and target to Keyword.
 */
namespace Obmevel.Readers.RTF
{
    internal class SymbolKeyword : Keyword
    {
        #region Constructors

        public SymbolKeyword(byte symbol, Target target)
            : base(symbol, target)
        {
        }

        #endregion
    }
}
