/*
 * Exposes a target collection and lets callers create a target, look one up by name, fetch those
 * tied to an IText, and refresh them.
 */
using Obmevel.Report.Presentation;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;

namespace Obmevel.Report.Target
{
   public interface ITargetManager
   {
      ITargetCollection Targets
      {
         get;
      }

      ITarget AddTarget();

      ITarget GetTarget(string name);

      ITargetCollection GetTargets(IText text);

      void UpdateTargets();   
   }
}
