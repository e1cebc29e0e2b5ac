/*
 * Atom whose only own member is a settable IStyle.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface ILeaderAtom : IAtom
   {
      IStyle Style
      {
         get;
         set;
      }
   }
}
