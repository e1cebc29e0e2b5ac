/*
 * Atom for a single settable character together with the IStyle attached to it.
 */
using System;
using Obmevel.Report.Style;

namespace Obmevel.Report.Text.Atoms
{
   public interface ICharAtom : IAtom
   {
      char Char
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
