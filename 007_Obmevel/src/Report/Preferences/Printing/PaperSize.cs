/*
 * Named paper sizes from Letter to A3, preceded by Default = 0 and Auto = 1.
 */
namespace Obmevel.Report.Preferences.Printing
{
    public enum PaperSize
    {
        Default = 0,
        Auto,
        Letter,
        Legal,
        Tabloid,
        Ledger,
        Statement,
        Executive,
        Folio,
        Quarto,
        A5,
        A4,
        A3
    }
}
