/*
 * First, left and right float indent values, all settable, plus a Reset operation.
 */
namespace Obmevel.Report.Text
{
   public interface IIndents
   {
      float First 
      {
         get;
         set;
      }

      float Left
      {
         get;
         set;
      }

      float Right
      {
         get;
         set;
      }

      void Reset();
   }
}
