/*
 * Declares the style store with a default style, a factory, lookup by name and an update method.
 */
namespace Obmevel.Report.Style
{
 public interface IStyleManager
 {
  IStyleCollection Styles { get; }
  IStyle DefaultStyle { get; }

  IStyle AddStyle();

  IStyle GetStyle(string name);
        
  void UpdateStyles();
 }
}
