/*
 * Reads an image stream's pixel width and height once, at construction, by decoding it into a
 * BitmapImage. The stream itself is kept and exposed for later use.
 */
using System;
using System.IO;
using System.Windows.Media.Imaging;

namespace Obmevel.Sparkle.Graphics
{
   public class Image
   {
      Stream _stream;

      int _width;
      int _height;

      public Image(Stream stream)
      {
         if (stream == null) throw new ArgumentNullException("stream");

         lock (stream)
         {
            _stream = stream;
            // Rewinding first lets a stream that was already read be decoded from its start.
            _stream.Position = 0;

            BitmapImage bmp = new BitmapImage();
            bmp.SetSource(_stream);

            _width = bmp.PixelWidth;
            _height = bmp.PixelHeight;
         }
      }

      public Stream Stream
      {
         get { return _stream; }
      }

      public int Width
      {
         get { return _width; }
      }

      public int Height
      {
         get { return _height; }
      }
   }
}
