/*
 * Atom naming a merge code by string Name, with its own IStyle.
 */
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface IMergeCodeAtom : IAtom
   {
      string Name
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
