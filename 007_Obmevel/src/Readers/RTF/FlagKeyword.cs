/*
 * Another member-less Keyword subtype, told apart only by its type.
 */
namespace Obmevel.Readers.RTF
{
    internal class FlagKeyword : Keyword
    {
        public FlagKeyword(byte symbol, Target target)
            : base(symbol, target)
        {
        }
    }
}
