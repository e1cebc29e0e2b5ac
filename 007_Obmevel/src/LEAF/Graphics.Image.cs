/*
 * Writes one image's bytes into the output once per image object, then ignores later calls. A
 * stream that begins with the bytes 0xFF 0xD8 is copied unchanged. Any other stream is decoded to
 * a bitmap and re-encoded as PNG: RawImage decodes it when its tag check passes, and the Bitmap
 * constructor decodes it otherwise.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Obmevel.LEAF
{
    internal class Image
    {
        private int _index;
        private Obmevel.Graphics.Image _image;

        /// <summary>
        /// Set after the first successful Write, so a page that calls Write on an image it shares
        /// with an earlier page emits nothing more.
        /// </summary>
        private bool _published;

        public Image(int index, Obmevel.Graphics.Image image)
        {
            _index = index;
            _image = image;
        }

        public int Index { get { return _index; } }

        public void Write(Writer writer)
        {
            if (!_published)
            {
                writer.Write((byte)53);
                writer.Write(_index);

                Stream stream = _image.Stream;
                // The source stream is shared, and its Position is moved here, so the lock keeps
                // two writers from interleaving their seeks and reads.
                lock (stream)
                {
                    stream.Position = 0;
                    if (stream.ReadByte() == 0xff && stream.ReadByte() == 0xd8)//JpegFormat
                    {
                        // Rewinds after the two-byte probe so the copy includes the header bytes.
                        stream.Position = 0;
                        writer.Write(stream);
                    }
                    else
                    {
                        stream.Position = 0;
                        Bitmap bmp = Obmevel.Graphics.RawImage.CheckTag(stream) ? Obmevel.Graphics.RawImage.ToBitmap(stream)  : new Bitmap(stream);

                        MemoryStream memStream = new MemoryStream();
                        bmp.Save(memStream, ImageFormat.Png);
                        memStream.Position = 0;
                        writer.Write(memStream);
                    }
                }
                _published = true;
            }
        }
    }
}
