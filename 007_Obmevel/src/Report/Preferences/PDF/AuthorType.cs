/*
 * Author, Manager or Company; Author is 0, so it is the default value.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public enum AuthorType
    {
        Author = 0,
        Manager,
        Company
    }
}
