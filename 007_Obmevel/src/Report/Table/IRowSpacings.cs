/*
 * Settable top and bottom float spacings with a Reset operation.
 */
namespace Obmevel.Report.Table
{
   public interface IRowSpacings
   {
      float Top
      {
         get;
         set;
      }

      float Bottom
      {
         get;
         set;
      }

      void Reset();
   }
}
