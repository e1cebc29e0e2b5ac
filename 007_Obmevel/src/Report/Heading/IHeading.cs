/*
 * Declares a heading as an integer level paired with its text.
 */
namespace Obmevel.Report.Heading
{
 #region Using directives

 using Obmevel.Report.Text;
 #endregion

 public interface IHeading
 {
  int Level { get; set; }

  IText Text { get; set; }
 }
}
