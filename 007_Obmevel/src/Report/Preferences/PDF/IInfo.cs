/*
 * PDF info settings: an AuthorType choice and a ShowCreator flag.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IInfo
    {
        AuthorType AuthorType { get; set; }

        bool ShowCreator { get; set; }
    }
}
