/*
 * Tree line drawing settings: a float width, a System.Drawing Color, a Drawing2D DashStyle
 * pattern, a Tight flag, and Reset.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Obmevel.Report.Tree
{
   public interface ILines
   {
      float Width
      {
         get;
         set;
      }

      Color Color
      {
         get;
         set;
      }

      DashStyle Pattern
      {
         get;
         set;
      }

      bool Tight
      {
         get;
         set;
      }

      void Reset();
   }
}
