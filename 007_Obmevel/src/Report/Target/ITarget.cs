/*
 * Named target carrying a caption, an IText reference, an integer Position and an AddToIndex flag,
 * all settable.
 */
using Obmevel.Report.Text;

namespace Obmevel.Report.Target
{
   public interface ITarget
   {
      string Name
      {
         get;
         set;
      }

      string Caption
      {
         get;
         set;
      }

      bool AddToIndex 
      { 
         get; 
         set;
      }

      IText Text
      {
         get;
         set;
      }

      int Position
      {
         get;
         set;
      }   
   }
}
