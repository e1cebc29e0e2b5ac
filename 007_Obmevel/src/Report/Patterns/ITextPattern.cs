/*
 * Extends IPattern with text settings: style, heading, alignment, an interval and indents.
 */
namespace Obmevel.Report.Patterns
{
 #region Using directives

 using Obmevel.Report.Style;
 using Obmevel.Report.Text;
 #endregion

 public interface ITextPattern : IPattern
 {
  IStyle Style { get; set; }
  TextHeading Heading { get; set; }
  TextAlignment Alignment { get; set; }
  float Interval { get; set; }
  IIndents Indents { get; set; }
 }
}
