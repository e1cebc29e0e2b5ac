/*
 * Declares the owner of the heading collection, with factories for a blank heading or one built
 * from a level and text.
 */
namespace Obmevel.Report.Heading
{
 #region Using directives

 using Obmevel.Report.Text;

 #endregion

 public interface IHeadingManager
 {
  IHeadingCollection Headings { get; }
  IHeading AddHeading();
  IHeading AddHeading(int level, IText text);
 }
}
