/*
 * Turns a graphics image into a PDF image XObject. The constructor checks the first two bytes of
 * the source stream, and a stream that does not begin with the JPEG marker 0xFF 0xD8 gets a
 * SoftMask object, which AddNotify adds to the owning document. Write either copies JPEG bytes
 * unchanged under DCTDecode, or decodes the pixels and converts them to the document colour space.
 * In that second path it decides whether transparency needs no mask, a colour-key Mask or the soft
 * mask, then deflates and optionally encrypts the samples. Every use of the shared source stream
 * takes a lock on it and rewinds it before reading.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class Image : Object
    {
        private int _index;
        private Obmevel.Sparkle.Graphics.Image _image;
        /// <summary>
        /// Created only for non-JPEG sources. It stays null for JPEG input, which is what selects
        /// the pass-through path in Write.
        /// </summary>
        private SoftMask _smask;

        public Image(int index, Obmevel.Sparkle.Graphics.Image image)
        {
            _index = index;
            _image = image;
            Stream stream = _image.Stream;
            lock (stream)
            {
                // Rewinds because the stream is shared and may already have been read. The lock
                // stops other users from moving the position between the seek and the reads.
                stream.Position = 0;

                // If the first byte is not 0xFF, the second is never read. Any stream that does
                // not start with the JPEG start-of-image marker, including one shorter than two
                // bytes where ReadByte returns -1, gets a soft mask object.
                if (stream.ReadByte() != 0xFF || stream.ReadByte() != 0xD8)
                {
                    _smask = new SoftMask();
                }
            }
        }

        /// <summary>
        /// Adds the soft mask to the document as an object of its own, so the SMask reference
        /// written by Write can point at it. Nothing is added for JPEG sources.
        /// </summary>
        override public void AddNotify()
        {
            if (_smask != null)
            {
                _document.Add(_smask);
            }
        }

        /// <summary>
        /// Resource name built from the index, e.g. index 4 gives "I4"; the soft mask's name
        /// appends "Mask" to it.
        /// </summary>
        public String ResourceName()
        {
            return "I" + _index.ToString();
        }

        override public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            Obmevel.Sparkle.PDF.Atoms.Dictionary dictionary = new Obmevel.Sparkle.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Name"), new Obmevel.Sparkle.PDF.Atoms.Name(this.ResourceName()));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Type"), new Obmevel.Sparkle.PDF.Atoms.Name("XObject"));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Subtype"), new Obmevel.Sparkle.PDF.Atoms.Name("Image"));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Width"), new Obmevel.Sparkle.PDF.Atoms.Integer(_image.Width));
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Height"), new Obmevel.Sparkle.PDF.Atoms.Integer(_image.Height));
            Stream stream = _image.Stream;
            byte[] buffer = null;
            // JPG
            if (_smask == null && _document.ColorSpace == ColorSpace.RGB)
            {
                // Only JPEG data in an RGB document takes this path. The file bytes are embedded
                // as they are and the reader decodes them with DCTDecode, so no pixels are decoded
                // here.
                lock (stream)
                {
                    // The buffer covers the whole stream, so the JPEG file is embedded byte for
                    // byte.
                    buffer = new byte[stream.Length];
                    stream.Position = 0;
                    stream.Read(buffer, 0, buffer.Length);
                }

                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ColorSpace"), new Obmevel.Sparkle.PDF.Atoms.Name("DeviceRGB"));
                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BitsPerComponent"), new Obmevel.Sparkle.PDF.Atoms.Integer(8));
                // 加密.
                Encryptor encryptor = writer.Encryptor;
                // Encryption comes last, so Length below counts the bytes actually written rather
                // than the plain ones.
                if (encryptor != null)
                {
                    buffer = encryptor.Cipher.Encrypt(buffer, encryptor.Key).ToArray();
                }
                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Length"), new Obmevel.Sparkle.PDF.Atoms.Long(buffer.Length));
                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Filter"), new Obmevel.Sparkle.PDF.Atoms.Name("DCTDecode"));
            }
            else
            {
                // 需加载数据计算压缩后数据
                System.Windows.Media.Imaging.BitmapImage bitmapImage = new System.Windows.Media.Imaging.BitmapImage();
                // Other sources, including JPEG in a Gray or CMYK document, are decoded to 32-bit
                // pixels so they can be converted and checked for transparency.
                lock (stream)
                {
                    stream.Position = 0;
                    bitmapImage.SetSource(stream);
                    System.Windows.Media.Imaging.WriteableBitmap writeableBitmap = new System.Windows.Media.Imaging.WriteableBitmap(bitmapImage);
                    // Sample and mask buffers are sized from the decoded pixel dimensions.
                    int w = writeableBitmap.PixelWidth;
                    int h = writeableBitmap.PixelHeight;

                    // One byte per component per pixel: a 10×10 image needs 100 bytes in Gray, 300
                    // in RGB and 400 in CMYK.
                    switch (_document.ColorSpace)
                    {
                        case ColorSpace.Gray:

                            buffer = new byte[w * h];

                            break;
                        case ColorSpace.RGB:

                            buffer = new byte[w * h * 3];

                            break;
                        case ColorSpace.CMYK:

                            buffer = new byte[w * h * 4];
                            break;
                    }

                    // Alpha plane with one byte per pixel in the same row-major order. It becomes
                    // the soft mask content when one is needed.
                    byte[] maskBuffer = new byte[w * h];
                    // hasMask means some pixel is not fully opaque. hasMaskColor means a single
                    // colour key cannot express the transparency, so the soft mask is used.
                    // maskIndex marks the first non-opaque pixel, whose colour is the key.
                    bool hasMask = false;
                    bool hasMaskColor = false;
                    int maskIndex = 0;
                    System.Windows.Media.Color maskColor = System.Windows.Media.Colors.Transparent;

                    int bufferPosition = 0;
                    int maskPosition = 0;
                    int index = 0;
                    for (int y = 0; y < h; y++)
                    {
                        for (int x = 0; x < w; x++)
                        {
                            // Pixels holds one packed ARGB int per pixel. For 0x80FF0000 the
                            // shifts give A=128, R=255, G=0, B=0.
                            int argb = writeableBitmap.Pixels[index];
                            System.Windows.Media.Color pixel = System.Windows.Media.Color.FromArgb((byte)((argb >> 24) & 0xFF), (byte)((argb >> 16) & 0xFF), (byte)((argb >> 8) & 0xFF), (byte)((argb) & 0xFF));
                            switch (_document.ColorSpace)
                            {
                                case ColorSpace.Gray:

                                    // Weighted luminance, truncated: R=200, G=100, B=50 gives 60 +
                                    // 59 + 5.5 = 124.5, stored as 124.
                                    float grayValue = 0.30F * pixel.R + 0.59F * pixel.G + 0.11F * pixel.B;
                                    buffer[bufferPosition++] = (byte)grayValue;

                                    break;
                                case ColorSpace.RGB:

                                    buffer[bufferPosition++] = pixel.R;
                                    buffer[bufferPosition++] = pixel.G;
                                    buffer[bufferPosition++] = pixel.B;

                                    break;
                                case ColorSpace.CMYK:

                                    // Inverts RGB, takes the smallest of C, M and Y as K, and
                                    // subtracts K from each. R=200, G=100, B=50 gives C=55, M=155,
                                    // Y=205 and K=55, leaving C=0, M=100, Y=150.
                                    byte cmykC = (byte)(255 - pixel.R);
                                    byte cmykM = (byte)(255 - pixel.G);
                                    byte cmykY = (byte)(255 - pixel.B);
                                    byte cmykK = (byte)(cmykC);

                                    if (cmykK > cmykM)
                                    {
                                        cmykK = cmykM;
                                    }

                                    if (cmykK > cmykY)
                                    {
                                        cmykK = cmykY;
                                    }

                                    cmykC = (byte)(cmykC - cmykK);
                                    cmykM = (byte)(cmykM - cmykK);
                                    cmykY = (byte)(cmykY - cmykK);

                                    buffer[bufferPosition++] = cmykC;
                                    buffer[bufferPosition++] = cmykM;
                                    buffer[bufferPosition++] = cmykY;
                                    buffer[bufferPosition++] = cmykK;

                                    break;
                            }

                            // The first non-opaque pixel becomes the key colour. The key is usable
                            // only when every non-opaque pixel is fully transparent (A=0) and has
                            // the same ARGB value as that first one; any other case sets
                            // hasMaskColor.
                            if (pixel.A < 255)
                            {
                                if (!hasMask)
                                {
                                    hasMask = true;
                                    maskColor = pixel;
                                    maskIndex = index;
                                    if (pixel.A != 0)
                                    {
                                        hasMaskColor = true;
                                    }
                                }
                                else
                                {
                                    if (maskColor != pixel)
                                    {
                                        hasMaskColor = true;
                                    }
                                }
                            }

                            // Alpha is recorded for every pixel, opaque or not, so the plane lines
                            // up with the samples.
                            maskBuffer[maskPosition++] = pixel.A;
                            index++;
                        }
                    }

                    // An opaque pixel with the same converted colour as the key would be hidden by
                    // the key, so a soft mask is used instead.
                    if (hasMask && !hasMaskColor)
                    {
                        // Bytes per pixel after conversion, e.g. 300 / 100 = 3 for RGB. Each fully
                        // opaque pixel's converted bytes are compared with those of the key pixel
                        // at maskIndex. Comparing converted bytes also catches colours that
                        // collide only after conversion, such as two RGB colours with the same
                        // gray value.
                        int size = buffer.Length / (w * h);
                        for (int i = 0; i < w * h && !hasMaskColor; i++)
                        {
                            if (maskBuffer[i] == 255)
                            {
                                int same = 0;
                                while (same < size && buffer[i * size + same] == buffer[maskIndex * size + same])
                                {
                                    same++;
                                }
                                // This is reached only for opaque pixels, and the loop stops on
                                // the first true, so a later mismatch cannot clear the flag.
                                hasMaskColor = same == size;
                            }
                        }
                    }

                    // 压缩.
                    buffer = _document.Compressor.Deflate(new MemoryStream(buffer)).ToArray();

                    // 建立Dictionary
                    switch (_document.ColorSpace)
                    {
                        // The ColorSpace entry matches the colour space the samples were converted
                        // to above.
                        case ColorSpace.Gray:

                            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ColorSpace"), new Obmevel.Sparkle.PDF.Atoms.Name("DeviceGray"));

                            break;
                        case ColorSpace.RGB:

                            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ColorSpace"), new Obmevel.Sparkle.PDF.Atoms.Name("DeviceRGB"));

                            break;
                        case ColorSpace.CMYK:

                            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ColorSpace"), new Obmevel.Sparkle.PDF.Atoms.Name("DeviceCMYK"));

                            break;
                    }

                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BitsPerComponent"), new Obmevel.Sparkle.PDF.Atoms.Integer(8));

                    // A soft mask is written when a single colour key cannot describe the transparency; the mask content
                    // holds the raw alpha plane.
                    if (hasMaskColor)
                    {
                        // The soft mask is an 8-bit DeviceGray image with the same width and
                        // height, named after this image, e.g. "I4Mask". Its content is the alpha
                        // plane, where 0 is fully transparent and 255 opaque, and this image links
                        // to it through SMask.
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Name"), new Obmevel.Sparkle.PDF.Atoms.Name(this.ResourceName() + "Mask"));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Type"), new Obmevel.Sparkle.PDF.Atoms.Name("XObject"));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Subtype"), new Obmevel.Sparkle.PDF.Atoms.Name("Image"));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Width"), new Obmevel.Sparkle.PDF.Atoms.Integer(_image.Width));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Height"), new Obmevel.Sparkle.PDF.Atoms.Integer(_image.Height));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ColorSpace"), new Obmevel.Sparkle.PDF.Atoms.Name("DeviceGray"));
                        _smask.Dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BitsPerComponent"), new Obmevel.Sparkle.PDF.Atoms.Integer(8));
                        _smask.Content.Write(maskBuffer, 0, maskBuffer.Length);
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("SMask"), new Obmevel.Sparkle.PDF.Atoms.Reference(_smask));
                    }
                    else if (hasMask)
                    {
                        // Colour-key mask: one [min max] pair per component, with min equal to
                        // max, so only samples exactly equal to the key are hidden. Gray gives 2
                        // numbers, RGB 6 and CMYK 8.
                        byte valueR = maskColor.R;
                        byte valueG = maskColor.G;
                        byte valueB = maskColor.B;
                        Obmevel.Sparkle.PDF.Atoms.Array a = new Obmevel.Sparkle.PDF.Atoms.Array();

                        switch (_document.ColorSpace)
                        {
                            case ColorSpace.Gray:

                                // Uses the same conversions as the pixel loop, so the key equals
                                // the stored sample bytes of the transparent pixels.
                                float grayValue = 0.30F * valueR + 0.59F * valueG + 0.11F * valueB;
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer((byte)grayValue));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer((byte)grayValue));

                                break;
                            case ColorSpace.RGB:

                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueR));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueR));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueG));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueG));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueB));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(valueB));

                                break;
                            case ColorSpace.CMYK:

                                byte cmykC = (byte)(255 - valueR);
                                byte cmykM = (byte)(255 - valueG);
                                byte cmykY = (byte)(255 - valueB);
                                byte cmykK = (byte)(cmykC);

                                if (cmykK > cmykM)
                                {
                                    cmykK = cmykM;
                                }

                                if (cmykK > cmykY)
                                {
                                    cmykK = cmykY;
                                }

                                cmykC = (byte)(cmykC - cmykK);
                                cmykM = (byte)(cmykM - cmykK);
                                cmykY = (byte)(cmykY - cmykK);

                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykC));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykC));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykM));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykM));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykY));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykY));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykK));
                                a.Add(new Obmevel.Sparkle.PDF.Atoms.Integer(cmykK));

                                break;
                        }

                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Mask"), a);

                    }
                    // 加密.
                    Encryptor encryptor = writer.Encryptor;
                    // Encrypts the already deflated samples, matching the order a reader undoes
                    // them: decrypt first, then FlateDecode. Length takes the final size.
                    if (encryptor != null)
                    {
                        buffer = encryptor.Cipher.Encrypt(buffer, encryptor.Key).ToArray();
                    }
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Length"), new Obmevel.Sparkle.PDF.Atoms.Long(buffer.Length));
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Filter"), new Obmevel.Sparkle.PDF.Atoms.Name("FlateDecode"));
                }

            }
            // The dictionary is followed by "stream" and CR LF, then the buffer, then CR LF and
            // "endstream". Length counts only the bytes between the two line ends.
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("stream");
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.WriteUnchecked(buffer);
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.Write("endstream");
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
