/*
 * Declares a named color resource wrapping a System.Drawing.Color value.
 */
namespace Obmevel.Report.Resources
{
 #region Using directives

 using System.Drawing;
 #endregion

 public interface IColor
 {
  string Name { get; set; }

  System.Drawing.Color Value { get; set; }
 }
}
