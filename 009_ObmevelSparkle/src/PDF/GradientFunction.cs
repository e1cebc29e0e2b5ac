/*
 * Builds a PDF sampled function (FunctionType 0) from a color blend, so a shading can look up
 * colors by position. CreateGradient interpolates the blend's stops into a fixed run of 35 colors.
 * Write turns each color into one byte per component for the document's color space (gray, RGB or
 * CMYK). The sample bytes are deflated, encrypted when the writer carries an encryptor, and only
 * then measured for Length. Write uses _document and _id, which are inherited from the Object base
 * class.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class GradientFunction : Object
    {
        private ColorBlend _blend;

        public GradientFunction(ColorBlend blend)
        {
            _blend = blend;
        }

        /// <summary>
        /// Fills length slots by walking consecutive pairs of stops. Each segment runs from the
        /// current slot up to the next stop's offset times length, truncated, and steps R, G and B
        /// linearly from the first color of the pair. With stops at offsets 0 and 1 and length 35,
        /// the segment covers slots 0 to 34 with step (end - start)/35, so slot 34 holds start plus
        /// 34/35 of the difference, not the end color itself. Once the last stop is reached, every
        /// remaining slot takes that stop's color.
        /// </summary>
        private Color[] CreateGradient(int length)
        {
            Color[] gradient = new Color[length];

            int gradientIndex = 0;
            int colorIndexCurr = 0;
            int colorCount = _blend.Count;
            while (gradientIndex < length)
            {
                if (colorIndexCurr < colorCount - 1)
                {
                    Color colorStart = _blend[colorIndexCurr].Color;
                    Color colorEnd = _blend[colorIndexCurr + 1].Color;

                    // A segment begins wherever the previous one stopped, so only the next stop's
                    // offset matters; a stop at offset 0.5 with length 35 ends the segment before
                    // slot 17.
                    int gradientIndexEnd = (int)(_blend[colorIndexCurr + 1].Offset * length);

                    float dif = gradientIndexEnd - gradientIndex;
                    // Guards the division when two stops land on the same slot; the inner loop
                    // then writes nothing for this pair.
                    if (dif == 0) dif = 1;
                    float cr = (colorEnd.R - colorStart.R) / dif;
                    float cg = (colorEnd.G - colorStart.G) / dif;
                    float cb = (colorEnd.B - colorStart.B) / dif;

                    float r = colorStart.R;
                    float g = colorStart.G;
                    float b = colorStart.B;

                    while (gradientIndex < gradientIndexEnd)
                    {
                        gradient[gradientIndex] = new Color((byte)r, (byte)g, (byte)b);
                        r += cr;
                        g += cg;
                        b += cb;
                        gradientIndex++;
                    }

                    colorIndexCurr++;               
                }
                else
                {
                    Color color = _blend[colorIndexCurr].Color;
                    while (gradientIndex < length)
                    {
                        gradient[gradientIndex] = color;
                        gradientIndex++;
                    }
                }
            }             

            return (gradient);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0a);

            PDF.Atoms.Dictionary dictFunction = new PDF.Atoms.Dictionary();
            dictFunction.WrapBound = 1;
            dictFunction.Add(
                new Name("FunctionType"),
                new Integer(0)
                );
            dictFunction.Add(
                new Name("BitsPerSample"),
                new Integer(8)
                );

            PDF.Atoms.Array domain = new PDF.Atoms.Array();
            domain.Add(new Integer(0));
            domain.Add(new Integer(1));
            dictFunction.Add(
                new Name("Domain"),
                domain
                );

            // Encode [0 34] maps the domain [0 1] onto sample indices 0 through 34, so the sample
            // count here, Size and Encode must stay in step.
            int length = 35;
            Color[] gradient = CreateGradient(length);
            PDF.Atoms.Array size = new PDF.Atoms.Array();
            size.Add(new Integer(length));
            dictFunction.Add(
                new Name("Size"),
                size
                );

            PDF.Atoms.Array encode = new PDF.Atoms.Array();
            encode.Add(new Integer(0));
            encode.Add(new Integer(length - 1));
            dictFunction.Add(
                new Name("Encode"),
                encode
                );

            PDF.Atoms.Array range = new PDF.Atoms.Array();
            // Range needs one 0..1 pair per output component, matching the 1, 3 or 4 bytes per
            // sample written below for the same color space.
            switch (_document.ColorSpace)
            {
                case ColorSpace.Gray:
                    {
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                    }
                    break;
                case ColorSpace.RGB:
                    {
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                    }
                    break;
                case ColorSpace.CMYK:
                    {
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                        range.Add(new Integer(0));
                        range.Add(new Integer(1));
                    }
                    break;
            }
            dictFunction.Add(
                new Name("Range"),
                range
                );

            MemoryStream streamSamples = new MemoryStream();
            for (int i = 0; i < length; i++)
            {
                Color color = gradient[i];

                switch (_document.ColorSpace)
                {
                    case ColorSpace.Gray:
                        {
                            // Weighted luminance; the weights sum to 1, which keeps the result
                            // within the 0..255 byte range.
                            float gray = (0.30f * color.R + 0.59f * color.G + 0.11f * color.B);
                            streamSamples.WriteByte((byte)gray);
                        }
                        break;
                    case ColorSpace.RGB:
                        {
                            streamSamples.WriteByte((byte)color.R);
                            streamSamples.WriteByte((byte)color.G);
                            streamSamples.WriteByte((byte)color.B);
                        }
                        break;
                    case ColorSpace.CMYK:
                        {
                            // http://www.codeproject.com/cs/media/cmykcolorspaceconverter.asp
                            float c = (float)(255 - color.R);
                            float m = (float)(255 - color.G);
                            float y = (float)(255 - color.B);
                            // Black is the smallest of the inverted channels and is then removed
                            // from each; for RGB (100, 150, 200) the inverses 155, 105 and 55 give
                            // C 100, M 50, Y 0, K 55.
                            float k = c;
                            if (k > m) k = m;
                            if (k > y) k = y;
                            c -= k;
                            m -= k;
                            y -= k;

                            streamSamples.WriteByte((byte)c);
                            streamSamples.WriteByte((byte)m);
                            streamSamples.WriteByte((byte)y);
                            streamSamples.WriteByte((byte)k);
                        }
                        break;
                }
            }
            // Writing the samples left the position at the end, so the stream is rewound before it
            // goes to the compressor.
            streamSamples.Position = 0;
            streamSamples = _document.Compressor.Deflate(streamSamples);

            Encryptor cipher = writer.Encryptor;
            // Encryption is applied to the already deflated bytes, which matches the PDF order in
            // which readers decrypt before applying the FlateDecode filter.
            if (cipher != null)
            {
                streamSamples.Position = 0;
                streamSamples = cipher.Cipher.Encrypt(streamSamples, cipher.Key);
            }

            // Length is taken only after compression and optional encryption, so it counts the
            // bytes actually placed in the stream.
            dictFunction.Add(
                new Name("Length"),
                new Long(streamSamples.Length)
                );

            dictFunction.Add(
                new Name("Filter"),
                new Name("FlateDecode")
                );

            dictFunction.Write(writer);

            // The binary data sits between a CR LF after the stream keyword and a CR LF before
            // endstream.
            writer.Write((byte)0x0a);
            writer.Write("stream");
            writer.Write((byte)0x0d);
            writer.Write((byte)0x0a);
            writer.WriteUnchecked(streamSamples.ToArray());
            writer.Write((byte)0x0d);
            writer.Write((byte)0x0a);
            writer.Write("endstream");
            writer.Write((byte)0x0a);

            writer.Write("endobj");
            writer.Write((byte)0x0a);
        }
    }
}
