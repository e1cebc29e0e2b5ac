/*
 * Implements IGraphics on a System.Drawing surface. The constructor switches the device to points
 * and anti-aliasing. Text widths come from the TrueType font the font manager returns, and each
 * character is drawn at that width; native fonts are built once per Font and cached. Every shape
 * becomes a GraphicsPath and goes to Paint, which either adds it to the path opened by StartShape
 * or fills, strokes or clips with it at once. SaveState and RestoreState keep a stack that pairs
 * the GDI+ saved state with the font, brush, pen, matrix, character spacing and fill rule.
 * Transform updates both the tracked matrix and the device transform, so the two stay equal.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using SD = System.Drawing;
using SD2D = System.Drawing.Drawing2D;

using Font = Obmevel.Graphics.Font;
using Brush = Obmevel.Graphics.Brush;
using Pen = Obmevel.Graphics.Pen;
using Matrix = Obmevel.Graphics.Matrix;
using PointCollection = Obmevel.Graphics.PointCollection;

namespace Obmevel.Report.Printing
{
    /// <summary>
    /// Draws pages onto a System.Drawing surface (a printer page), in points with a top-left
    /// origin. Fonts, brushes, pens, images and matrices are turned into their GDI+ forms through
    /// ToNative; text is measured with the TrueType metrics the layout used. Hyperlinks have no
    /// meaning on paper and only keep their flag.
    /// </summary>
    internal class Graphics : IGraphics
    {
        private SD.Graphics _graphics;
        private TTF.FontManager _ttfm;
        /// <summary>
        /// Mirrors the device's world transform, so Transformation can return a copy of it without
        /// querying GDI+.
        /// </summary>
        private Matrix _matrix;
        private Stack<State> _states;
        private Font _font;
        private TTF.Font _ttFont;
        /// <summary>
        /// Font metrics in page units: the font size times the TrueType font's ascent, descent and
        /// height.
        /// </summary>
        private float _fontAscent;
        private float _fontDescent;
        private float _fontHeight;
        /// <summary>
        /// Built on first use from the three metrics above, and cleared whenever a new non-null
        /// font is set.
        /// </summary>
        private FontMetrics _fm;
        private Brush _brush;
        private Pen _pen;
        private float _charSpacing;
        private bool _alternateFill;
        private bool _hyperlinkStarted;
        /// <summary>
        /// Set only between StartShape and EndShape; while it is set, Paint collects paths instead
        /// of drawing them.
        /// </summary>
        private SD2D.GraphicsPath _shape;
        private PaintMode _shapeMode;
        /// <summary>
        /// The current point that LineTo and CurveTo start from.
        /// </summary>
        private SD.PointF _current;
        private Dictionary<Font, SD.Font> _nativeFonts = new Dictionary<Font, SD.Font>();

        /// <summary>
        /// One saved entry: the GDI+ state token plus the drawing settings that GDI+ does not hold.
        /// </summary>
        private class State
        {
            public SD2D.GraphicsState Native;
            public Font Font;
            public Brush Brush;
            public Pen Pen;
            public Matrix Matrix;
            public float CharSpacing;
            public bool AlternateFill;
        }

        public Graphics(SD.Graphics graphics, TTF.FontManager ttfm)
        {
            _graphics = graphics;
            _graphics.PageUnit = SD.GraphicsUnit.Point;
            _graphics.SmoothingMode = SD2D.SmoothingMode.AntiAlias;
            _ttfm = ttfm;
            _matrix = new Matrix();
            _states = new Stack<State>();
            // The fill rule starts as Alternate (even-odd).
            _alternateFill = true;
        }

        public Font Font
        {
            get { return _font; }
            set
            {
                // Setting the same font does nothing. A new font is looked up by its stream, the
                // TrueType font is stored back on the Font, and the metrics are recomputed; for
                // example, size 12 with an ascent of 0.9 gives _fontAscent 10.8. Setting null
                // clears _ttFont, so CharWidth then returns 0.
                if (_font == value) return;
                _font = value;
                _ttFont = null;
                if (_font != null)
                {
                    _ttFont = _ttfm.GetFont(_font.Stream);
                    _font.TTFont = _ttFont;
                    _fontAscent = _font.Size * _ttFont.Ascent;
                    _fontDescent = _font.Size * _ttFont.Descent;
                    _fontHeight = _font.Size * _ttFont.Height;
                    _fm = null;
                }
            }
        }

        public Brush Brush
        {
            get { return _brush; }
            set { _brush = value; }
        }

        public Pen Pen
        {
            get { return _pen; }
            set { _pen = value; }
        }

        public FontMetrics FontMetrics
        {
            get
            {
                if (_fm == null) _fm = new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
                return _fm;
            }
        }

        public Matrix Transformation
        {
            // Returns a clone so callers cannot change the tracked transform.
            get { return _matrix.Clone(); }
        }

        public bool HyperlinkStarted
        {
            get { return _hyperlinkStarted; }
        }

        public float CharSpacing
        {
            get { return _charSpacing; }
            set { _charSpacing = value; }
        }

        public bool AlternateFill
        {
            get { return _alternateFill; }
            set { _alternateFill = value; }
        }

        #region State and coordinates

        public void SaveClip(float x, float y, float width, float height)
        {
            // The state is saved first, and the clip is then intersected with the current clip.
            // RestoreClip is a plain RestoreState, so it brings back both the earlier clip and the
            // other settings, and each SaveClip must be paired with a RestoreClip.
            SaveState();
            _graphics.SetClip(new SD.RectangleF(x, y, width, height), SD2D.CombineMode.Intersect);
        }

        public void RestoreClip()
        {
            RestoreState();
        }

        public void SaveState()
        {
            _states.Push(new State { Native = _graphics.Save(), Font = _font, Brush = _brush, Pen = _pen, Matrix = _matrix.Clone(), CharSpacing = _charSpacing, AlternateFill = _alternateFill });
        }

        public void RestoreState()
        {
            // Popping an empty stack is ignored. The font goes through the Font setter, so the
            // TrueType font and metrics match the restored font.
            if (_states.Count == 0) return;
            State state = _states.Pop();
            _graphics.Restore(state.Native);
            Font = state.Font;
            _brush = state.Brush;
            _pen = state.Pen;
            _matrix = state.Matrix;
            _charSpacing = state.CharSpacing;
            _alternateFill = state.AlternateFill;
        }

        public void Transform(Matrix matrix)
        {
            // Prepending applies the new matrix in the current local coordinates, before the
            // existing transform. The tracked matrix and the device are multiplied in the same
            // order so they stay equal.
            _matrix.Multiply(matrix, MatrixOrder.Prepend);
            _graphics.MultiplyTransform((SD2D.Matrix)matrix.ToNative(Native.Platform.GDIPlus), SD2D.MatrixOrder.Prepend);
        }

        public void Translate(float offsetX, float offsetY)
        {
            // Translate, Rotate, Scale, Shear and Skew each build a one-step matrix and pass it to
            // Transform.
            Matrix matrix = new Matrix();
            matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);
            Transform(matrix);
        }

        public void Rotate(float centerX, float centerY, float angle)
        {
            Matrix matrix = new Matrix();
            matrix.RotateAt(angle, new Point(centerX, centerY), MatrixOrder.Prepend);
            Transform(matrix);
        }

        public void Scale(float scaleX, float scaleY)
        {
            Matrix matrix = new Matrix();
            matrix.Scale(scaleX, scaleY, MatrixOrder.Prepend);
            Transform(matrix);
        }

        public void Shear(float shearX, float shearY)
        {
            Matrix matrix = new Matrix();
            matrix.Shear(shearX, shearY, MatrixOrder.Prepend);
            Transform(matrix);
        }

        public void Skew(float skewX, float skewY)
        {
            Matrix matrix = new Matrix();
            matrix.Skew(skewX, skewY, MatrixOrder.Prepend);
            Transform(matrix);
        }

        #endregion

        #region Hyperlinks

        public void StartHyperlink(string reference)
        {
            // A null reference does not start a link.
            if (reference != null) _hyperlinkStarted = true;
        }

        public void StartHyperlink(int pageIndex, float x, float y)
        {
            _hyperlinkStarted = true;
        }

        public void EndHyperlink()
        {
            _hyperlinkStarted = false;
        }

        /// <summary>
        /// Paper has no clickable areas, so nothing is recorded.
        /// </summary>
        public void HyperlinkArea(float x, float y, float width, float height)
        {
        }

        #endregion

        #region Text

        public float CharWidth(char ch)
        {
            if (_ttFont == null) return 0;
            // The advance of one character is the glyph width in thousandths of the font size,
            // scaled by the size, plus the character spacing. For example, a glyph width of 500 at
            // size 10 with spacing 1 gives 10 * 500 / 1000 + 1 = 6.
            return _font.Size * _ttFont.GlyphWidth(ch) / 1000.0f + _charSpacing;
        }

        public float StringWidth(string text)
        {
            float width = 0;
            // Control characters are measured as spaces.
            foreach (char ch in text) width += CharWidth(ch < ' ' ? ' ' : ch);
            return width;
        }

        /// <summary>
        /// y is the top of the line, as for GDI+ text whose cell ascent is the font's (Windows)
        /// ascent. Each character goes at its own advance, so the page matches the layout.
        /// </summary>
        public void DrawString(float x, float y, string text)
        {
            // Nothing is drawn when there is no font, no brush or no text.
            if (_font == null || _brush == null || string.IsNullOrEmpty(text)) return;
            SD.Font font = GetNativeFont();
            // The brush is bound to the box of the whole string (string width by font height), so
            // a gradient spans the string instead of restarting on each character. When no brush
            // results, nothing is drawn.
            SD.Brush brush = GetBrush(x, y, StringWidth(text), _fontHeight);
            if (brush == null) return;
            foreach (char ch in text)
            {
                // GenericTypographic removes GDI+'s extra padding, so each character starts
                // exactly at x.
                _graphics.DrawString(ch.ToString(), font, brush, x, y, SD.StringFormat.GenericTypographic);
                x += CharWidth(ch);
            }
        }

        /// <summary>
        /// The font at its size in world units, which are points here. libgdiplus draws the fonts of a private
        /// collection as empty boxes, so under Mono the family is taken from the installed fonts
        /// (where the font data came from), in the style the font file declares (OS/2 bold and
        /// italic bits, as in the descriptor flags).
        /// </summary>
        private SD.Font GetNativeFont()
        {
            SD.Font font;
            // A native font is built once per Font and reused on later calls.
            if (!_nativeFonts.TryGetValue(_font, out font))
            {
                SD.Font native = (SD.Font)_font.ToNative(Native.Platform.GDIPlus);
                // The Mono.Runtime type exists only on Mono, so this checks which runtime is in
                // use.
                if (Type.GetType("Mono.Runtime") == null)
                {
                    // The family and style are taken from the converted font, and the size is in
                    // world units, which are points on this device.
                    font = new SD.Font(native.FontFamily, _font.Size, native.Style, SD.GraphicsUnit.World);
                }
                else
                {
                    ulong flags = _ttFont.Descriptor.FontFlags;
                    SD.FontStyle style = ((flags & 0x40000) != 0 ? SD.FontStyle.Bold : SD.FontStyle.Regular) | ((flags & 0x40) != 0 ? SD.FontStyle.Italic : SD.FontStyle.Regular);
                    font = new SD.Font(native.FontFamily.Name, _font.Size, style, SD.GraphicsUnit.World);
                }
                _nativeFonts.Add(_font, font);
            }
            return font;
        }

        #endregion

        #region Shapes

        public void DrawRectangle(float x, float y, float width, float height)
        {
            DrawRectangle(x, y, width, height, PaintMode.Stroke);
        }

        public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddRectangle(new SD.RectangleF(x, y, width, height));
            Paint(path, mode);
        }

        public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh)
        {
            DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Stroke);
        }

        public void FillRoundRect(float x, float y, float width, float height, float ew, float eh)
        {
            DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Fill);
        }

        public void ClipRoundRect(float x, float y, float width, float height, float ew, float eh)
        {
            DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Clip);
        }

        /// <summary>
        /// ew and eh are the width and height of the corner ellipses.
        /// </summary>
        public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
        {
            // The corner ellipses are limited to the rectangle's size. If either dimension is zero
            // or less, a plain rectangle is drawn instead.
            ew = Math.Min(ew, width);
            eh = Math.Min(eh, height);
            if (ew <= 0 || eh <= 0)
            {
                DrawRectangle(x, y, width, height, mode);
                return;
            }
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            // The arcs go clockwise from the top-right corner through bottom-right and bottom-left
            // to top-left. GDI+ joins consecutive arcs with straight edges, and CloseFigure joins
            // the last arc back to the first.
            path.AddArc(x + width - ew, y, ew, eh, 270, 90);
            path.AddArc(x + width - ew, y + height - eh, ew, eh, 0, 90);
            path.AddArc(x, y + height - eh, ew, eh, 90, 90);
            path.AddArc(x, y, ew, eh, 180, 90);
            path.CloseFigure();
            Paint(path, mode);
        }

        public void DrawLine(float x1, float y1, float x2, float y2)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddLine(x1, y1, x2, y2);
            Paint(path, PaintMode.Stroke);
        }

        public void DrawLines(PointCollection points)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddLines(ToNative(points));
            Paint(path, PaintMode.Stroke);
        }

        public void DrawPolygon(PointCollection points)
        {
            DrawPolygon(points, PaintMode.Stroke);
        }

        public void FillPolygon(PointCollection points)
        {
            DrawPolygon(points, PaintMode.Fill);
        }

        public void ClipPolygon(PointCollection points)
        {
            DrawPolygon(points, PaintMode.Clip);
        }

        public void DrawPolygon(PointCollection points, PaintMode mode)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddPolygon(ToNative(points));
            Paint(path, mode);
        }

        public void DrawEllipse(float x, float y, float width, float height)
        {
            DrawEllipse(x, y, width, height, PaintMode.Stroke);
        }

        public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddEllipse(x, y, width, height);
            Paint(path, mode);
        }

        public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
        }

        public void FillArc(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
        }

        public void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
        }

        /// <summary>
        /// Angles in degrees, clockwise on the page; an end below the start wraps forward. A
        /// filled or clipped arc closes through the centre, as the other outputs do.
        /// </summary>
        public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            // A filled or clipped arc is drawn as a pie.
            if (mode != PaintMode.Stroke)
            {
                DrawPie(x, y, width, height, startAngle, endAngle, mode);
                return;
            }
            float sweep = Sweep(startAngle, endAngle);
            // An empty box or a zero sweep draws nothing.
            if (width <= 0 || height <= 0 || sweep == 0) return;
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddArc(x, y, width, height, startAngle, sweep);
            Paint(path, mode);
        }

        public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
        }

        public void FillPie(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
        }

        public void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
        }

        public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            float sweep = Sweep(startAngle, endAngle);
            if (width <= 0 || height <= 0 || sweep == 0) return;
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddPie(x, y, width, height, startAngle, sweep);
            Paint(path, mode);
        }

        public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Stroke);
        }

        public void FillChord(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Fill);
        }

        public void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle)
        {
            DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Clip);
        }

        public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            float sweep = Sweep(startAngle, endAngle);
            if (width <= 0 || height <= 0 || sweep == 0) return;
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            // CloseFigure joins the two ends of the arc with a straight line, which forms the
            // chord.
            path.AddArc(x, y, width, height, startAngle, sweep);
            path.CloseFigure();
            Paint(path, mode);
        }

        public void DrawCurve(PointCollection points, float tension)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddCurve(ToNative(points), tension);
            Paint(path, PaintMode.Stroke);
        }

        public void DrawClosedCurve(PointCollection points, float tension)
        {
            DrawClosedCurve(points, tension, PaintMode.Stroke);
        }

        public void FillClosedCurve(PointCollection points, float tension)
        {
            DrawClosedCurve(points, tension, PaintMode.Fill);
        }

        public void ClipClosedCurve(PointCollection points, float tension)
        {
            DrawClosedCurve(points, tension, PaintMode.Clip);
        }

        public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddClosedCurve(ToNative(points), tension);
            Paint(path, mode);
        }

        public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
        {
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddBezier(x1, y1, x2, y2, x3, y3, x4, y4);
            Paint(path, PaintMode.Stroke);
        }

        public void DrawBeziers(PointCollection points)
        {
            DrawBeziers(points, PaintMode.Stroke);
        }

        public void FillBeziers(PointCollection points)
        {
            DrawBeziers(points, PaintMode.Fill);
        }

        public void ClipBeziers(PointCollection points)
        {
            DrawBeziers(points, PaintMode.Clip);
        }

        /// <summary>
        /// A start point followed by three points per curve; leftover points are ignored.
        /// </summary>
        public void DrawBeziers(PointCollection points, PaintMode mode)
        {
            // Keeps 1 + 3n points. For example, 9 points gives (9 - 1) / 3 * 3 + 1 = 7, which is
            // one start point plus two curves. Fewer than 4 points draws nothing.
            int count = (points.Count - 1) / 3 * 3 + 1;
            if (count < 4) return;
            SD.PointF[] native = new SD.PointF[count];
            System.Array.Copy(ToNative(points), native, count);
            SD2D.GraphicsPath path = new SD2D.GraphicsPath();
            path.AddBeziers(native);
            Paint(path, mode);
        }

        /// <summary>
        /// The shapes drawn until EndShape are gathered into one path and painted once with this
        /// mode.
        /// </summary>
        public void StartShape(PaintMode mode)
        {
            // Starting a shape discards any path still open from an earlier StartShape.
            _shape = new SD2D.GraphicsPath();
            _shapeMode = mode;
        }

        public void MoveTo(float x, float y)
        {
            // Path commands given outside StartShape and EndShape are ignored.
            if (_shape == null) return;
            // Each MoveTo starts a new figure, so it is not joined to the previous one.
            _shape.StartFigure();
            _current = new SD.PointF(x, y);
        }

        public void LineTo(float x, float y)
        {
            if (_shape == null) return;
            _shape.AddLine(_current.X, _current.Y, x, y);
            _current = new SD.PointF(x, y);
        }

        public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
        {
            if (_shape == null) return;
            _shape.AddBezier(_current.X, _current.Y, x1, y1, x2, y2, x3, y3);
            _current = new SD.PointF(x3, y3);
        }

        public void ClosePath()
        {
            if (_shape != null) _shape.CloseFigure();
        }

        public void EndShape()
        {
            // _shape is cleared before painting; otherwise Paint would see an open shape and add
            // the path to itself instead of drawing it.
            SD2D.GraphicsPath shape = _shape;
            _shape = null;
            if (shape != null) Paint(shape, _shapeMode);
        }

        #endregion

        public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height)
        {
            // The image is scaled to fill the given box.
            _graphics.DrawImage((SD.Image)image.ToNative(Native.Platform.GDIPlus), x, y, width, height);
        }

        public void Flush()
        {
            // Forgets the current font, brush and pen, so the next page has to set them again. The
            // native font cache and the saved-state stack are kept.
            _font = null;
            _ttFont = null;
            _brush = null;
            _pen = null;
        }

        #region Painting

        private static float Sweep(float startAngle, float endAngle)
        {
            while (endAngle < startAngle) endAngle += 360.0f;
            return endAngle - startAngle;
        }

        private static SD.PointF[] ToNative(PointCollection points)
        {
            SD.PointF[] result = new SD.PointF[points.Count];
            for (int i = 0; i < result.Length; i++) result[i] = new SD.PointF(points[i].X, points[i].Y);
            return result;
        }

        /// <summary>
        /// An indirect brush (a gradient or texture given relative to its shape) is bound to the
        /// box it paints; null when there is nothing to fill with.
        /// </summary>
        private SD.Brush GetBrush(float x, float y, float width, float height)
        {
            Brush brush = _brush;
            if (brush is IndirectBrush)
            {
                // An indirect brush with an empty box produces no brush, so nothing is filled.
                if (width <= 0 || height <= 0) return null;
                brush = ((IndirectBrush)brush).Bound(x, y, width, height);
            }
            return brush == null ? null : (SD.Brush)brush.ToNative(Native.Platform.GDIPlus);
        }

        /// <summary>
        /// Inside StartShape/EndShape the path is only gathered; otherwise it is filled with the
        /// brush, stroked with the pen, or intersected with the clip.
        /// </summary>
        private void Paint(SD2D.GraphicsPath path, PaintMode mode)
        {
            if (_shape != null)
            {
                // Inside a shape the path is appended without being connected to the previous
                // figure, and this call's mode is ignored; EndShape paints with the shape's mode.
                _shape.AddPath(path, false);
                return;
            }
            // The fill rule applies to clipping as well as filling.
            path.FillMode = _alternateFill ? SD2D.FillMode.Alternate : SD2D.FillMode.Winding;
            if (mode == PaintMode.Clip)
            {
                _graphics.SetClip(path, SD2D.CombineMode.Intersect);
                return;
            }
            if (mode == PaintMode.Fill || mode == PaintMode.FillStroke)
            {
                // The brush is bound to the path's bounding box.
                SD.RectangleF bounds = path.GetBounds();
                SD.Brush brush = GetBrush(bounds.X, bounds.Y, bounds.Width, bounds.Height);
                if (brush != null) _graphics.FillPath(brush, path);
            }
            // A stroke is drawn only when a pen is set.
            if ((mode == PaintMode.Stroke || mode == PaintMode.FillStroke) && _pen != null)
            {
                _graphics.DrawPath((SD.Pen)_pen.ToNative(Native.Platform.GDIPlus), path);
            }
        }

        #endregion
    }
}
