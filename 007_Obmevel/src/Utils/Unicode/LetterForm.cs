/*
 * Positional form a joining letter takes in a word: initial, medial, final or isolated.
 */
namespace Obmevel.Utils.Unicode
{
    internal enum LetterForm : byte
    {
        Initial,
        Medial,
        Final,
        Isolated
    }
}
