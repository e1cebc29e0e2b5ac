using System;
using System.Drawing;
using System.Windows.Forms;
using Obmevel.Utils;

namespace Obmevel.RTF
{
    /// <summary>
    /// A rich text box that renders its RTF into bitmaps, one page-sized run of lines at a time.
    /// The text box lays the text out at screen resolution.
    /// </summary>
    internal class micrtf : RichTextBox
    {
        public micrtf()
        {
            BorderStyle = BorderStyle.None;
            ScrollBars = RichTextBoxScrollBars.None;
            // The text is laid out only once the control has a handle.
            CreateHandle();
        }

        /// <summary>
        /// Draws the lines from the one holding charFrom that fit in the bitmap, up to charTo, at
        /// its top. Returns the index of the first character left out. With measureOnly nothing
        /// is drawn.
        /// </summary>
        public int FormatRangeABmp(bool measureOnly, Bitmap bitmap, int charFrom, int charTo)
        {
            int top, bottom;
            int next = Layout(bitmap.Width, bitmap.Height, charFrom, charTo, out top, out bottom);
            if (!measureOnly)
                Render(bitmap, top, bottom);
            return next;
        }

        /// <summary>
        /// Renders the lines from the one holding charFrom that fit in an area of the given size
        /// in twips. The bitmap is as high as those lines; lastChar is the first character left
        /// for the next area and continues tells whether there is one. The reductions scale the
        /// bitmap's pixels to the area; the text box draws at screen resolution, so they are 1
        /// whether or not maximum resolution is asked for.
        /// </summary>
        public System.Drawing.Image GetbmpRendered(bool maxResolution, int width, int height, int charFrom,
            out int lastChar, out bool continues, out float reductionH, out float reductionW)
        {
            int widthPixels = Math.Max(1, (int)Converter.PointsToPixels(Converter.TwipsToPoints(width)));
            int heightPixels = (int)Converter.PointsToPixels(Converter.TwipsToPoints(height));

            int top, bottom;
            lastChar = Layout(widthPixels, heightPixels, charFrom, TextLength, out top, out bottom);
            continues = lastChar < TextLength;

            Bitmap bitmap = new Bitmap(widthPixels, Math.Max(1, bottom - top));
            Render(bitmap, top, bottom);

            reductionH = 1f;
            reductionW = 1f;
            return bitmap;
        }

        /// <summary>
        /// Wraps the text to the width and takes whole lines while they fit in the height. At
        /// least one line is taken, so a line taller than the area still moves the text on.
        /// </summary>
        private int Layout(int width, int height, int charFrom, int charTo, out int top, out int bottom)
        {
            Width = width;
            Height = short.MaxValue;

            int line = GetLineFromCharIndex(charFrom);
            top = LineTop(line);
            bottom = top;
            while (true)
            {
                int start = GetFirstCharIndexFromLine(line);
                if (start < 0 || start >= charTo)
                    return charTo;

                int lineBottom = LineBottom(line);
                if (lineBottom - top > height && bottom > top)
                    return start;

                bottom = lineBottom;
                line++;
            }
        }

        private int LineTop(int line)
        {
            return GetPositionFromCharIndex(GetFirstCharIndexFromLine(line)).Y;
        }

        /// <summary>
        /// A line ends where the next begins; the last one is as high as its tallest font.
        /// </summary>
        private int LineBottom(int line)
        {
            int start = GetFirstCharIndexFromLine(line);
            int next = GetFirstCharIndexFromLine(line + 1);
            if (next > start)
                return LineTop(line + 1);

            int height = Font.Height;
            for (int i = start; i < TextLength; i++)
            {
                Select(i, 1);
                if (SelectionFont != null)
                    height = Math.Max(height, SelectionFont.Height);
            }
            return LineTop(line) + height;
        }

        private void Render(Bitmap bitmap, int top, int bottom)
        {
            using (Bitmap page = new Bitmap(Width, Math.Max(1, bottom)))
            using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap))
            {
                DrawToBitmap(page, new System.Drawing.Rectangle(0, 0, page.Width, page.Height));
                graphics.Clear(BackColor);
                graphics.DrawImage(page, new System.Drawing.Rectangle(0, 0, page.Width, bottom - top),
                    new System.Drawing.Rectangle(0, top, page.Width, bottom - top), GraphicsUnit.Pixel);
            }
        }
    }
}
