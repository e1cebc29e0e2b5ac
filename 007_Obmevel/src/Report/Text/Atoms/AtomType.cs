/*
 * Byte-sized kinds of text layout atom, from characters, spaces and tabs to embedded images, plots
 * and marks.
 */
namespace Obmevel.Report.Text.Atoms
{
    internal enum AtomType : byte
    {
        Character,
        Space,
        Spacer,
        Tab,
        Image,
        Metafile,
        Plot,
        FlowControl,
        Leader,
        NonspacingMark,
        Joiner,
        Dummy,
    }
}
