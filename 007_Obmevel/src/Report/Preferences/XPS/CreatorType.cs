/*
 * Creator, Author, Manager or Company; Creator is 0, so it is the default value.
 */
namespace Obmevel.Report.Preferences.XPS
{
    public enum CreatorType
    {
        Creator = 0,
        Author,
        Manager,
        Company
    }
}
