/*
 * Declares hyperlink display settings, color and underline, plus a Base string and Resolve for
 * URIs.
 */
namespace Obmevel.Report.Preferences.HTML
{
 #region Using directives

 using System.Drawing;
 #endregion

 public interface IHyperlink
 {
  Color Color { get; set; }

  bool Underline { get; set; }

  string Base { get; set; }

  string Resolve(string uri);
 }
}
