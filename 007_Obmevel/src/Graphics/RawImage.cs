/*
 * Converts images to and from a raw container. The container is a 14-byte header (four-byte tag,
 * pixel-format byte, compressed flag, width, height) followed by pixel bytes that may be passed
 * through Compressor. GetData locks a System.Drawing bitmap and repacks its pixels row by row as
 * ARGB, RGB, one-byte gray or one-bit black and white, then puts the header in front. ToBitmap
 * reads the header and pixels back through LoadHeader and LoadData and writes them into a bitmap
 * of the matching GDI+ format. Every reader seeks to absolute positions, so streams must be
 * seekable.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

using Obmevel.Utils;

using Bmp = System.Drawing.Bitmap;

namespace Obmevel.Graphics
{
    internal static class RawImage
    {
        /// <summary>
        /// GetData writes these four bytes at the start of every stream, and CheckTag compares
        /// against them.
        /// </summary>
        public static Byte[] Tag = new Byte[] { 0x52, 0x44, 0x49, 0x46 };

        #region Checking

        public static Boolean CheckTag(Stream stream)
        {
            // Seeks to the start first, so the result does not depend on where the stream was
            // left.
            stream.Position = 0;
            // The && chain stops reading at the first mismatch, leaving the position somewhere
            // inside the first four bytes.
            if (stream.ReadByte() == Tag[0] && stream.ReadByte() == Tag[1] && stream.ReadByte() == Tag[2] && stream.ReadByte() == Tag[3])
            {
                return true;
            }
            return false;
        }

        #endregion Checking

        #region Header

        public static Header LoadHeader(Stream stream)
        {
            // Skips the tag. Byte 4 holds the format; byte 5 is 1 when the pixels are compressed,
            // and any other value means uncompressed.
            stream.Position = 4;
            Byte format = (Byte)stream.ReadByte();
            Boolean compressed = false;
            if (stream.ReadByte() == 1)
            {
                compressed = true;
            }
            Byte[] buffer = new Byte[4];
            // Bytes 6 to 9 carry the width and bytes 10 to 13 the height, each turned into an
            // Int32 by ToInt. The buffer is reused because width is taken before the second read.
            stream.Read(buffer, 0, 4);
            Int32 width = buffer.ToInt();
            stream.Read(buffer, 0, 4);

            Int32 height = buffer.ToInt();
            // The format byte is cast straight to PixelFormat, so a value outside the handled
            // formats reaches ToBitmap's switch unchanged.
            return new Header((PixelFormat)format, compressed, width, height);
        }

        /// <summary>
        /// Read-only holder for the four header fields that LoadHeader produces.
        /// </summary>
        public class Header
        {
            private PixelFormat _format;
            private Boolean _compressed;
            private Int32 _width;
            private Int32 _height;

            public Header(PixelFormat format, Boolean compressed, Int32 width, Int32 height)
            {
                this._format = format;
                this._compressed = compressed;
                this._width = width;
                this._height = height;
            }

            public PixelFormat Format
            {
                get { return this._format; }
            }

            public Boolean Compressed
            {
                get { return this._compressed; }
            }

            public Int32 Width
            {
                get { return this._width; }
            }

            public Int32 Height
            {
                get { return this._height; }
            }
        }
        #endregion Header

        #region Read/Write

        public static byte[] LoadData(Stream stream)
        {
            // Everything after the 14-byte header is treated as pixel data, up to the stream's
            // end.
            Int32 length = (Int32)stream.Length - 14;
            Byte[] data = new Byte[length];
            stream.Position = 14;
            stream.Read(data, 0, length);
            // Rereads the compression flag at byte 5 directly, so this works without a Header.
            // When the flag is set, the bytes go through Compressor.Inflate to give the unpacked
            // pixels.
            stream.Position = 5;
            if (stream.ReadByte() == 1)
            {
                data = Compressor.Inflate(new MemoryStream(data)).ToArray();
            }
            return data;
        }

        #endregion Read/Write

        #region Save RAW

        public static unsafe MemoryStream GetData(System.Drawing.Image image, PixelFormat format, Boolean compressed)
        {
            // Copies the input into a new Bitmap so its bits can be locked without touching the
            // caller's image; the copy is disposed at the end.
            Bmp srcImage = new Bmp(image);
            Int32 width = srcImage.Width;
            Int32 height = srcImage.Height;
            Byte[] rawHeader = new Byte[14];
            Array.Copy(Tag, rawHeader, 4); // file tag
            rawHeader[4] = (Byte)format; // pixel format
            if (compressed) rawHeader[5] = 1; // compressed?
            Array.Copy(image.Width.ToByteArray(), 0, rawHeader, 6, 4); // w
            Array.Copy(image.Height.ToByteArray(), 0, rawHeader, 10, 4); // h
            Int32 length = 0;
            // Bytes needed for the packed pixels: 4 per pixel for ARGB, 3 for RGB, 1 for Gray, and
            // for BW one bit per pixel rounded up to whole bytes per row. For example, width 10
            // and height 2 give ((10+7)/8)*2 = 4 bytes for BW and 80 for ARGB.
            switch (format)
            {
                case PixelFormat.ARGB:
                    length = width * height * 4;
                    break;
                case PixelFormat.RGB:
                    length = width * height * 3;
                    break;
                case PixelFormat.Gray:
                    length = width * height;
                    break;
                case PixelFormat.BW:
                    length = ((width + 7) / 8) * height;
                    break;
            }
            Byte[] rawData = new Byte[length]; // midpoint storage

            BitmapData srcData; // source bitmap data
            // Only the format whose byte value is 0 is locked as 32bpp ARGB. Every other format is
            // read from a 24bpp buffer, so the RGB, Gray and BW loops step three bytes per pixel.
            if ((Byte)format == 0)
            {
                srcData = srcImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb); // argb buffer
            }
            else
            {
                srcData = srcImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb); // rgb buffer
            }
            // Rows are addressed through Stride rather than width times bytes per pixel, because
            // GDI+ pads each scan line to a multiple of four bytes. j restarts at 0 on each row,
            // while bitCounter runs across the whole unpadded output.
            Byte* inBuffer = (Byte*)(Int32*)srcData.Scan0;
            Int32 stride = srcData.Stride;
            Int32 bitCounter = 0;

            switch (format)
            {
                case PixelFormat.ARGB:
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &inBuffer[i * stride];
                        for (Int32 k = 0; k < width; k++)
                        {
                            // GDI+ stores 32bpp ARGB pixels in memory as B, G, R, A; they are
                            // written out in A, R, G, B order.
                            Byte b = row[j++];
                            Byte g = row[j++];
                            Byte r = row[j++];
                            Byte a = row[j++];

                            rawData[bitCounter++] = a;
                            rawData[bitCounter++] = r;
                            rawData[bitCounter++] = g;
                            rawData[bitCounter++] = b;
                        }
                    }
                    break;
                case PixelFormat.RGB:
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &inBuffer[i * stride];
                        for (Int32 k = 0; k < width; k++)
                        {
                            // Reorders the 24bpp memory layout B, G, R into R, G, B.
                            Byte b = row[j++];
                            Byte g = row[j++];
                            Byte r = row[j++];

                            rawData[bitCounter++] = r;
                            rawData[bitCounter++] = g;
                            rawData[bitCounter++] = b;
                        }
                    }
                    break;
                case PixelFormat.Gray:
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &inBuffer[i * stride];
                        for (Int32 k = 0; k < width; k++)
                        {
                            Byte b = row[j++];
                            Byte g = row[j++];
                            Byte r = row[j++];

                            // The weights add up to 1.0, so the sum stays within the byte range,
                            // and the cast truncates any fraction.
                            Single gray = 0.300f * r + 0.590f * g + 0.110f * b;
                            rawData[bitCounter++] = (Byte)gray;
                        }
                    }
                    break;
                case PixelFormat.BW:
                    // bunch collects the bits of the current output byte and vlunsh counts the
                    // pixels in it. Both are reset after each emitted byte and at each row end, so
                    // every row starts on a byte boundary.
                    Byte bunch = 0x00;
                    Byte vlunsh = 0x00;
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &inBuffer[i * stride];
                        for (Int32 k = 0; k < width; k++)
                        {
                            Byte b = row[j++];
                            Byte g = row[j++];
                            Byte r = row[j++];

                            // A pixel brighter than 120 sets the low bit, which ToBitmap's palette
                            // maps to white. Each later pixel shifts the byte left, so the first
                            // pixel of a group ends up in the most significant bit.
                            if ((0.300f * r + 0.590f * g + 0.110f * b) > 120) bunch = (Byte)(bunch | 1);
                            vlunsh++;
                            // After eight pixels the byte is complete and is emitted without the
                            // trailing shift.
                            if (vlunsh == 8)
                            {
                                rawData[bitCounter++] = bunch;
                                bunch = 0x00;
                                vlunsh = 0x00;
                            }
                            else
                            {
                                bunch <<= 1;
                            }
                        }
                        // Pads a partial byte at the row end by shifting in 1 bits. For width 10,
                        // the second byte of each row holds the ninth and tenth pixels in bits 7
                        // and 6, a 0 in bit 5 and 1s in bits 4 to 0.
                        if (vlunsh > 0)
                        {
                            for (Int32 k = 7; k > vlunsh; k--)
                            {
                                bunch <<= 1;
                                bunch |= 1;
                            }
                            rawData[bitCounter++] = bunch;
                            bunch = 0x00;
                            vlunsh = 0x00;
                        }
                    }
                    break;
            }

            // Unlocks the bits before disposing the copy. Compression, when requested, is applied
            // to the pixel bytes only and never to the header, which lets LoadData read the flag
            // at byte 5 directly.
            srcImage.UnlockBits(srcData);
            srcImage.Dispose();
            if (compressed)
            {
                rawData = Compressor.Deflate(new MemoryStream(rawData)).ToArray();
            }
            // The header and the data are written back to back, and the returned stream's position
            // is left at its end.
            MemoryStream outStream = new MemoryStream();
            outStream.Write(rawHeader, 0, rawHeader.Length);
            outStream.Write(rawData, 0, rawData.Length);
            return outStream;
        }
        #endregion Save RAW

        #region Convert to Bitmap

        public static unsafe Bmp ToBitmap(Stream stream)
        {
            // LoadHeader and LoadData each seek on their own, so the stream's current position
            // does not matter here.
            Header header = LoadHeader(stream);
            Int32 width = header.Width;
            Int32 height = header.Height;

            // Stays null for any format value other than the four handled below.
            Bmp dstImage = null;

            Byte[] rawData = LoadData(stream);

            PixelFormat format = header.Format;
            switch (format)
            {
                // Reverses GetData's A, R, G, B order into the B, G, R, A memory layout that GDI+
                // uses. Each row is written at its stride offset while offset1 walks the unpadded
                // raw data.
                case PixelFormat.ARGB: // transparent, BGRA
                    dstImage = new Bmp(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    BitmapData outArgb = dstImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    Byte* bufarr = (Byte*)(Int32*)outArgb.Scan0;
                    Int32 stride1 = outArgb.Stride;
                    Int32 offset1 = 0;
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &bufarr[i * stride1];
                        for (Int32 k = 0; k < width; k++)
                        {
                            Byte a = rawData[offset1++];
                            Byte r = rawData[offset1++];
                            Byte g = rawData[offset1++];
                            Byte b = rawData[offset1++];

                            row[j++] = b;
                            row[j++] = g;
                            row[j++] = r;
                            row[j++] = a;
                        }
                    }
                    dstImage.UnlockBits(outArgb);
                    break;
                case PixelFormat.RGB: // opaque, BGR
                    dstImage = new Bmp(width, height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    BitmapData outRgb = dstImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    Byte* bufrgb = (Byte*)(Int32*)outRgb.Scan0;
                    Int32 stride2 = outRgb.Stride;
                    Int32 offset2 = 0;
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &bufrgb[i * stride2];
                        for (Int32 k = 0; k < width; k++)
                        {
                            // Raw R, G, B bytes are stored as B, G, R to match the 24bpp memory
                            // layout.
                            Byte r = rawData[offset2++];
                            Byte g = rawData[offset2++];
                            Byte b = rawData[offset2++];

                            row[j++] = b;
                            row[j++] = g;
                            row[j++] = r;
                        }
                    }
                    dstImage.UnlockBits(outRgb);
                    break;
                case PixelFormat.Gray: // opaque, grayscale
                    dstImage = new Bmp(width, height, System.Drawing.Imaging.PixelFormat.Format8bppIndexed);
                    // make palette
                    ColorPalette palette = dstImage.Palette;
                    Int32 len = palette.Entries.Length;
                    for (Int32 i = 0; i < len; i++)
                    {
                        palette.Entries[i] = System.Drawing.Color.FromArgb(i, i, i);
                    }
                    dstImage.Palette = palette;
                    BitmapData outGray = dstImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format8bppIndexed);
                    Byte* bufgray = (Byte*)(Int32*)outGray.Scan0;
                    Int32 stride3 = outGray.Stride;
                    Int32 offset3 = 0;
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &bufgray[i * stride3];
                        for (Int32 k = 0; k < width; k++)
                        {
                            row[j++] = rawData[offset3++];
                        }
                    }
                    dstImage.UnlockBits(outGray);
                    break;
                case PixelFormat.BW:
                    dstImage = new Bmp(width, height, System.Drawing.Imaging.PixelFormat.Format1bppIndexed);
                    ColorPalette bw = dstImage.Palette;
                    // Index 0 is black and index 1 is white, which matches the set bits GetData
                    // writes for bright pixels.
                    bw.Entries[0] = System.Drawing.Color.Black;
                    bw.Entries[1] = System.Drawing.Color.White;
                    dstImage.Palette = bw;
                    BitmapData outBW = dstImage.LockBits(new System.Drawing.Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format1bppIndexed);
                    Byte* bufferBW = (Byte*)(Int32*)outBW.Scan0;
                    Int32 stride = outBW.Stride;
                    // width now counts bytes per row (10 pixels gives 2), so whole packed bytes
                    // are copied. GDI+ reads the most significant bit of each byte as the leftmost
                    // pixel, the same order GetData packs them in.
                    width = (width + 7) / 8;
                    Int32 offset4 = 0;
                    for (Int32 i = 0; i < height; i++)
                    {
                        Int32 j = 0;
                        Byte* row = &bufferBW[i * stride];
                        for (Int32 k = 0; k < width; k++)
                        {
                            row[j++] = rawData[offset4++];
                        }
                    }
                    dstImage.UnlockBits(outBW);
                    break;
            }
            return dstImage;
        }
        #endregion Convert to Bitmap
    }
}
