/*
 * Internal, byte-backed kinds of text unit: word, space, spacer, tab, image, metafile, plot,
 * leader and compound. The values are given explicitly as 0x00 through 0x08, so each kind fits in
 * one byte, and default(UnitType) is Word.
 */
namespace Obmevel.Report.Projection.Text
{
    enum UnitType : byte
    {
        Word    =                                      0x00,
        Space   =                                      0x01,
        Spacer  =                                      0x02,
        Tab     =                                      0x03,
        Image   =                                      0x04,
        Metafile =                                     0x05,
        Plot    =                                      0x06,
        Leader  =                                      0x07,
        Compound =                                     0x08,
    }
}
