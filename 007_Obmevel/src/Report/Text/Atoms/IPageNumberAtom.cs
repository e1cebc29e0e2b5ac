/*
 * Page-number atom whose Format is a PageNumberFormat value, not a string as in IDateTimeAtom.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface IPageNumberAtom : IAtom
   {
      PageNumberFormat Format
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
