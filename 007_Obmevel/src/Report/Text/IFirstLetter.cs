/*
 * Indents and an IStyle for a first letter.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text
{
   public interface IFirstLetter
   {
      /// <summary>
      /// Fully qualified as Obmevel.Report.IIndents, so this is not the
      /// Obmevel.Report.Text.IIndents declared in this namespace.
      /// </summary>
      Obmevel.Report.IIndents Indents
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
