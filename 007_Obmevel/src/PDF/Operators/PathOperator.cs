/*
 * Collects path construction commands in memory and writes them, with the color and pen settings,
 * as PDF content stream operators. Color and pen setters write straight to the base operator's
 * writer, while MoveTo, LineTo, CurveTo and ClosePath only record into the held path. OutPath then
 * writes the recorded commands, an optional clip operator and one painting operator chosen from
 * the Fill, Stroke, Clip and Alternate flags. It then resets the path and the flags. Setters and
 * OutPath act only while the base operator's _active flag is set, and each write clears its _empty
 * flag.
 */
using System;
using System.IO;
using Obmevel.Graphics;

namespace Obmevel.PDF.Operators
{
    /// <summary>
    /// Builds a path and writes it with its color and pen operators into the content stream;
    /// setters write only while the operator is active.
    /// </summary>
    internal class PathOperator : Operator
    {
        /// <summary>
        /// Holds the commands recorded since the last active OutPath. That call writes them and
        /// then clears them.
        /// </summary>
        private Obmevel.Graphics.Path _path;

        /// <summary>
        /// These four flags pick the operators that end the path. They are read only by OutPath,
        /// which sets them all back to false.
        /// </summary>
        private bool _fill;
        private bool _stroke;
        private bool _clip;
        private bool _alternate;

        public PathOperator(Document document) : base(document)
        {
            // Each operator starts with its own empty path.
            _path = new Obmevel.Graphics.Path();
        }

        /// <summary>
        /// Returns the live instance rather than a copy, so commands added through it are written
        /// by the next OutPath like any others.
        /// </summary>
        public Obmevel.Graphics.Path Path
        {
            get { return _path; }
        }

        #region Colors

        #region PDF Colors

        public bool Fill
        {
            get { return _fill; }
            set { _fill = value; }
        }

        public bool Stroke
        {
            get { return _stroke; }
            set { _stroke = value; }
        }

        /// <summary>
        /// Switches the fill color space to Pattern and selects the named pattern; the pattern must
        /// be in the page resources under that name.
        /// </summary>
        public void SetFillPattern(Pattern pattern)
        {
            // When inactive nothing is written and _empty keeps its value.
            if (_active)
            {
                // The lowercase cs and scn operators set the fill color space and color, not the
                // stroke ones.
                _writer.Write("/Pattern cs ");
                _writer.Write("/");
                _writer.Write(pattern.ResourceName());
                _writer.Write(" scn ");
                _writer.Write((Byte)10);

                // Marks that this operator has written content.
                _empty = false;
            }
        }

        public void SetFillColor(float r, float g, float b)
        {
            if (_active)
            {
                // Only the three listed color spaces write anything. Any other value writes
                // nothing, but _empty is still cleared below.
                switch (_document.ColorSpace)
                {
                    case ColorSpace.Gray:
                        // Gray conversion by luminance weights summing to 1: pure red gives 0.3.
                        float gray = 0.3F * r + 0.59F * g + 0.11F * b;

                        // The weights add up to 1, so white (1, 1, 1) gives gray 1 and black gives
                        // 0.
                        _writer.Write(gray);
                        _writer.Write(" g ");
                        break;
                    case ColorSpace.RGB:
                        // Components are written as given, with no clamping to the 0 to 1 range.
                        _writer.Write(r);
                        _writer.Write(" ");
                        _writer.Write(g);
                        _writer.Write(" ");
                        _writer.Write(b);

                        _writer.Write(" rg ");
                        break;
                    case ColorSpace.CMYK:
                        // Naive method; matching values between RGB & CMYK is more difficult than the method described below.
                        // ftp://ftp.adobe.com/pub/adobe/photoshop/main/4.0.extend/samplecode/psrgbcmy.hqx
                        // http://www.adobe.com/jp/support/techguides/photoshopcolormanagement/intro2colormgmt-04.html#2050253
                        // http://totalcmyk.com/files/pdf/MCE400psdpsopdf.pdf
                        float c = 1.0F - r;
                        float m = 1.0F - g;
                        float y = 1.0F - b;
                        // k becomes the smallest of c, m and y. For r=0.2, g=0.4, b=0.6 this gives
                        // c=0.8, m=0.6, y=0.4 and k=0.4.
                        float k = c;
                        if (k > m) k = m;
                        if (k > y) k = y;
                        // Taking k away makes at least one of c, m, y zero. The example above ends
                        // as 0.4 0.2 0 0.4, and black (0, 0, 0) becomes 0 0 0 1.
                        c -= k;
                        m -= k;
                        y -= k;

                        _writer.Write(c);
                        _writer.Write(" ");
                        _writer.Write(m);
                        _writer.Write(" ");
                        _writer.Write(y);
                        _writer.Write(" ");
                        _writer.Write(k);

                        _writer.Write(" k ");
                        break;
                }

                _empty = false;
            }
        }

        public void SetStrokeColor(float r, float g, float b)
        {
            if (_active)
            {
                // Same conversions as SetFillColor, but written with the uppercase stroke
                // operators G, RG and K.
                switch (_document.ColorSpace)
                {
                    case ColorSpace.Gray:
                        // Same luminance weighting as the fill, written with the stroke operator.
                        float gray = 0.3F * r + 0.59F * g + 0.11F * b;

                        _writer.Write(gray);
                        _writer.Write(" G ");
                        break;
                    case ColorSpace.RGB:
                        _writer.Write(r);
                        _writer.Write(" ");
                        _writer.Write(g);
                        _writer.Write(" ");
                        _writer.Write(b);

                        _writer.Write(" RG ");
                        break;
                    case ColorSpace.CMYK:
                        // Naive method; matching values between RGB & CMYK is more difficult than the method described below.
                        // ftp://ftp.adobe.com/pub/adobe/photoshop/main/4.0.extend/samplecode/psrgbcmy.hqx
                        // http://www.adobe.com/jp/support/techguides/photoshopcolormanagement/intro2colormgmt-04.html#2050253
                        // http://totalcmyk.com/files/pdf/MCE400psdpsopdf.pdf
                        float c = 1.0F - r;
                        float m = 1.0F - g;
                        float y = 1.0F - b;
                        float k = c;
                        if (k > m) k = m;
                        if (k > y) k = y;
                        c -= k;
                        m -= k;
                        y -= k;

                        _writer.Write(c);
                        _writer.Write(" ");
                        _writer.Write(m);
                        _writer.Write(" ");
                        _writer.Write(y);
                        _writer.Write(" ");
                        _writer.Write(k);

                        _writer.Write(" K ");
                        break;
                }

                _empty = false;
            }
        }

        #endregion

        #endregion

        #region Pen Settings

        public void SetLineWidth(float value)
        {
            if (_active)
            {
                // The width is written unchecked. It is not stored, so SetLinePattern needs its
                // own width argument.
                _writer.Write(value);
                _writer.Write(" w ");
                _empty = false;
            }
        }

        public void SetLineCap(Int32 value)
        {
            if (_active)
            {
                // The cap style integer is written as given, with no range check.
                _writer.Write(value);
                _writer.Write(" J ");
                _empty = false;
            }
        }

        public void SetLineMiterLimit(float value)
        {
            if (_active)
            {
                // The miter limit is written as given.
                _writer.Write(value);
                _writer.Write(" M ");
                _empty = false;
            }
        }

        public void SetLineJoin(Int32 value)
        {
            if (_active)
            {
                // The join style integer is written as given, with no range check.
                _writer.Write(value);
                _writer.Write(" j ");
                _empty = false;
            }
        }

        /// <summary>
        /// Dash lengths are scaled by the line width, so a width of 2 turns {7, 4} into [14 8].
        /// </summary>
        public void SetLinePattern(float[] pattern, float width)
        {
            if (_active)
            {
                _writer.Write("[");
                // An empty array writes "[] 0 d", which in PDF selects a solid line.
                Int32 count = pattern.Length;
                for (int i = 0; i < count; i++)
                {
                    // Each entry is multiplied by the width passed here, not by the width last
                    // given to SetLineWidth.
                    _writer.Write(pattern[i] * width);
                    // Spaces go only between entries, so there is none before the closing bracket.
                    if (i < count - 1)
                    {
                        _writer.Write(" ");
                    }
                }
                _writer.Write("] ");

                // Dash phase is always 0, so every dash starts at the path's beginning.
                _writer.Write("0 d "); // Dash Phase
                _empty = false;
            }
        }

        #endregion

        #region Path

        // Path Construction Operators
        public void MoveTo(float x, float y)
        {
            // Construction calls ignore _active and only record into _path. Their output appears
            // in the stream only when an active OutPath runs.
            _path.MoveTo(x, y);
        }

        public void LineTo(float x, float y)
        {
            _path.LineTo(x, y);
        }

        public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
        {
            _path.CurveTo(x1, y1, x2, y2, x3, y3);
        }

        public void ClosePath()
        {
            _path.ClosePath();
        }

        /// <summary>
        /// End the path object without filling or stroking it.
        /// 
        /// You can use this function for clipping (if Clip is true).
        /// </summary>
        public void OutPath()
        {
            // Writes the collected path, then clears it; nothing is written and the path is kept
            // when inactive.
            if (_active)
            {
                // Commands are written in the order they were recorded, each followed by a space.
                foreach (Obmevel.Graphics.Path.ICommand command in _path.Commands)
                {
                    switch (command.Type)
                    {
                        case Obmevel.Graphics.Path.CommandType.MoveTo:
                            Obmevel.Graphics.Path.MoveToCommand move = (Obmevel.Graphics.Path.MoveToCommand)command;
                            // MoveTo becomes "x y m", which starts a new subpath.
                            _writer.Write(move.X);
                            _writer.Write(" ");
                            _writer.Write(move.Y);
                            _writer.Write(" m ");
                            break;
                        case Obmevel.Graphics.Path.CommandType.LineTo:
                            Obmevel.Graphics.Path.LineToCommand line = (Obmevel.Graphics.Path.LineToCommand)command;
                            _writer.Write(line.X);
                            _writer.Write(" ");
                            _writer.Write(line.Y);
                            _writer.Write(" l ");
                            break;
                        case Obmevel.Graphics.Path.CommandType.CurveTo:
                            Obmevel.Graphics.Path.CurveToCommand curve = (Obmevel.Graphics.Path.CurveToCommand)command;
                            // The three point pairs are the two control points and then the end
                            // point, written before the c operator.
                            _writer.Write(curve.X1);
                            _writer.Write(" ");
                            _writer.Write(curve.Y1);
                            _writer.Write(" ");
                            _writer.Write(curve.X2);
                            _writer.Write(" ");
                            _writer.Write(curve.Y2);
                            _writer.Write(" ");
                            _writer.Write(curve.X3);
                            _writer.Write(" ");
                            _writer.Write(curve.Y3);
                            _writer.Write(" c ");
                            break;
                        case Obmevel.Graphics.Path.CommandType.ClosePath:
                            // ClosePath takes no operands and becomes the bare h operator.
                            _writer.Write("h ");
                            break;
                    }
                }

                // After this clear the next path starts empty. Commands recorded while inactive
                // are held until an active call writes them together with newer ones.
                _path.Commands.Clear();

                if (_alternate)
                {
                    // The clip operator must come before the painting operator that ends the path.
                    if (_clip)
                    {
                        // Alternate selects the even-odd rule for clipping and filling.
                        _writer.Write("W* ");
                    }

                    // Exactly one of the four fill and stroke cases matches, so exactly one
                    // painting operator is written. B* fills with the even-odd rule and then
                    // strokes.
                    if (_fill && _stroke)
                    {
                        _writer.Write("B* ");
                    }
                    if (!_fill && !_stroke)
                    {
                        // With neither fill nor stroke, n ends the path without painting. Combined
                        // with Clip, this is how a path becomes a clip without being drawn.
                        _writer.Write("n ");
                    }
                    if (_fill && !_stroke)
                    {
                        _writer.Write("f* ");
                    }
                    if (!_fill && _stroke)
                    {
                        // A stroke-only path uses S in both branches since stroking has no fill
                        // rule.
                        _writer.Write("S ");
                    }
                }
                else
                {
                    // The non-even-odd branch writes W, the plain clip operator, which is also
                    // placed before the painting operator.
                    if (_clip)
                    {
                        _writer.Write("W ");
                    }

                    // B, f and S here are the same cases without the even-odd rule.
                    if (_fill && _stroke)
                    {
                        _writer.Write("B ");
                    }
                    if (!_fill && !_stroke)
                    {
                        _writer.Write("n ");
                    }
                    if (_fill && !_stroke)
                    {
                        _writer.Write("f ");
                    }
                    if (!_fill && _stroke)
                    {
                        _writer.Write("S ");
                    }
                }

                // A line feed byte ends the path's operator line.
                _writer.Write((Byte)10);

                // All flags reset after each path, so each new path starts with no fill, stroke or
                // clip.
                _fill = false;
                _stroke = false;
                _clip = false;
                _alternate = false;
                // _empty is cleared even when the path had no commands and only the painting
                // operator was written.
                _empty = false;
            }
        }

        /// <summary>
        /// Clip has an effect only in OutPath. Setting it while inactive still leaves it set,
        /// because only an active OutPath resets the flags.
        /// </summary>
        public bool Clip
        {
            get { return _clip; }
            set { _clip = value; }
        }

        /// <summary>
        /// Alternate has an effect only in OutPath, where it switches both the clip and the fill to
        /// their even-odd forms.
        /// </summary>
        public bool Alternate
        {
            get { return _alternate; }
            set { _alternate = value; }
        }

        #endregion
    }
}
