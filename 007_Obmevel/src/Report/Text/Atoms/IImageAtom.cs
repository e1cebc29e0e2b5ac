/*
 * Image atom carrying a string Source, a System.Drawing Image, float Width and Height, and an
 * ImageAlignment.
 */
using System.Drawing;

namespace Obmevel.Report.Text.Atoms
{
   public interface IImageAtom : IAtom
   {
      string Source
      {
         get;
         set;
      }

      /// <summary>
      /// Source and InternalImage are settable separately, and the interface doesn't tie one to the
      /// other.
      /// </summary>
      Image InternalImage
      {
         get;
         set;
      }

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

      ImageAlignment Alignment
      {
         get;
         set;
      }
   }
}
