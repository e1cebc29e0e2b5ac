/*
 * Extends ISite with a settable float width and height and a FrameAlignment.
 */
namespace Obmevel.Report.Text
{
   public interface IFrame : ISite
   {
      float Width
      {
         get;
         set;
      }

      float Height
      {
         get;
         set;
      }

      FrameAlignment Alignment
      {
         get;
         set;
      }
   }
}
