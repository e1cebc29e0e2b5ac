/*
 * A settable X/Y float position paired with an IPage from the Projection namespace.
 */
using Obmevel.Report.Projection;
namespace Obmevel.Report.Target
{
   public interface IDestination
   {
      float X
      {
         get;
         set;
      }

      float Y
      {
         get;
         set;
      }

      IPage Page
      {
         get;
         set;
      }
   }
}
