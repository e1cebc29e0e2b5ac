/*
 * Base contract for a text atom: a read-only AtomType plus a settable IHyperlink.
 */
using System;
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface IAtom
   {
      AtomType Type
      {
         get;
      }

      IHyperlink Hyperlink 
      {
         get; set;
      }
   }
}
