/*
 * Atom holding a string Format and an IStyle for a date-time value.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface IDateTimeAtom : IAtom
   {
      string Format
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
