/*
 * Line numbering settings: an integer First and Last range, float X and Y offsets, and an IStyle
 * for the numbers.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text
{
   public interface ILineNumbering
   {
      int First
      {
         get;
         set;
      }

      int Last
      {
         get;
         set;
      }

      float OffsetX
      {
         get;
         set;
      }

      float OffsetY
      {
         get;
         set;
      }

      IStyle Style
      {
         get;
         set;
      }
   }
}
