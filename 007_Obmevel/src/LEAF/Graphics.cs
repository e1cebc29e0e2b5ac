/*
 * Implements IGraphics by recording each call as a byte code from Functions plus its operands in
 * the owning page's stream, rather than by drawing. Fonts, brushes, pens and images are registered
 * through the page, which maps them to indexed resources, and only the index goes into the stream.
 * DrawString buffers text so that strings placed one space apart on the same baseline merge into a
 * single command, and most state changes and drawing calls first call FlushText so buffered text
 * lands ahead of them. One stack of State snapshots serves both clip and state save/restore, and a
 * local matrix tracks the transforms written.
 */
using System;
using System.Text;
using System.Drawing;
using System.Collections.Generic;

namespace Obmevel.LEAF
{
    using Utils;
    using Obmevel.Graphics;

    internal class Graphics : IGraphics
    {
        /// <summary>
        /// Owning page: its stream receives the commands and its Get methods register every
        /// resource referenced here.
        /// </summary>
        private Page _page;

        /// <summary>
        /// Writer over the page's stream; everything this class emits goes through it.
        /// </summary>
        private Writer _writer;

        /// <summary>
        /// Running transform, combined with each matrix written by Transform, saved by PushState
        /// and replaced by PopState.
        /// </summary>
        private Matrix _matrix;
        /// <summary>
        /// Pending text run that DrawString fills and FlushText writes out.
        /// </summary>
        private TextState _textState;

        /// <summary>
        /// Snapshots pushed by SaveClip and SaveState and popped by either restore method, so the
        /// two kinds of call share one nesting order.
        /// </summary>
        private Stack<State> _states;

        private Obmevel.Graphics.Font _font;
        private Obmevel.Graphics.Brush _brush;
        private Obmevel.Graphics.Pen _pen;

        /// <summary>
        /// Null when no font is set, in which case CharWidth returns 0 and DrawString draws
        /// nothing.
        /// </summary>
        private LEAF.Font _leafFont;

        /// <summary>
        /// Size and metrics of the current font; ascent, descent and height are the font's ratios
        /// multiplied by this size.
        /// </summary>
        private float _fontSize;
        private float _fontAscent;
        private float _fontDescent;
        private float _fontHeight;
        /// <summary>
        /// Cached result of FontMetrics, cleared whenever the font changes and rebuilt on the next
        /// read.
        /// </summary>
        private FontMetrics _fm;

        private bool _hyperlinkStarted;

        private float _posX;
        private float _charSpacing;
        /// <summary>
        /// Starts true. The setter writes only on change, so this default is never written by
        /// itself.
        /// </summary>
        private bool _alternateFill;

        public Graphics(Page page)
        {
            _page = page;
            // Page's constructor must create its stream before it builds this object, because the
            // writer is bound to that stream here.
            _writer = new Writer(page.Stream);
            _matrix = new Matrix();

            _textState = new TextState();

            _states = new Stack<State>();

            _alternateFill = true;
        }

        public Page Page { get { return _page; } }

        public Obmevel.Graphics.Font Font
        {
            get { return _font; }
            set
            {
                // Assigning the same font object again writes nothing and keeps the text buffer
                // intact.
                if(_font != value)
                {
                    // Buffered text was measured with the old font and must be written before the
                    // SetFont command that follows.
                    FlushText();

                    _font = value;
                    if (_font != null)
                    {
                        _leafFont = _page.GetFont(_font);
                        _fontSize = _font.Size;
                        // For example, a size of 10 and an Ascent of 0.8 give an ascent of 8.
                        _fontAscent = _fontSize * _leafFont.Ascent;
                        _fontDescent = _fontSize * _leafFont.Descent;
                        _fontHeight = _fontSize * _leafFont.Height;
                        _fm = null;

                        // Writes the SetFont command with the page-level font index and the size.
                        _writer.Write(Functions.SetFont);
                        _writer.Write(_leafFont.Index);
                        _writer.Write(_fontSize);
                    }
                    else
                    {
                        // After ResetFont the size and metric fields keep their old values, but
                        // the null _leafFont stops text drawing and measuring.
                        _writer.Write(Functions.ResetFont);
                        _leafFont = null;
                    }
                }
            }
        }

        public Obmevel.Graphics.Brush Brush
        {
            get { return _brush; }
            set
            {
                if (_brush != value)
                {
                    FlushText();

                    _brush = value;
                    if (_brush != null)
                    {
                        // A texture brush's image is registered with the page first, so
                        // Page.Write, which writes images before brushes, includes it.
                        if (_brush.Type == BrushType.Texture)
                        {
                            _page.GetImage(((TextureBrush)_brush).Image);
                        }

                        if (_brush.Type == BrushType.TextureDirect)
                        {
                            _page.GetImage(((TextureDirectBrush)_brush).Image);
                        }

                        // The brush is registered with the page and written by its index only.
                        LEAF.Brush leafBrush = _page.GetBrush(_brush);
                        _writer.Write(Functions.SetBrush);
                        _writer.Write(leafBrush.Index);
                    }
                    else
                    {
                        _writer.Write(Functions.ResetBrush);
                    }
                }
            }
        }

        public Obmevel.Graphics.Pen Pen
        {
            get { return _pen; }
            set
            {
                if (_pen != value)
                {
                    FlushText();

                    _pen = value;
                    if (_pen != null)
                    {
                        // Pens follow the same pattern as brushes: registered with the page, then
                        // referenced by index.
                        LEAF.Pen leafPen = _page.GetPen(_pen);
                        _writer.Write(Functions.SetPen);
                        _writer.Write(leafPen.Index);
                    }
                    else
                    {
                        _writer.Write(Functions.ResetPen);
                    }
                }
            }
        }

        public FontMetrics FontMetrics
        {
            get
            {
                if (_fm == null)
                {
                    // Built from the scaled metrics of the current font. If no font has ever been
                    // set, all three values are 0.
                    _fm = new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
                }
                return _fm;
            }
        }

        public Matrix Transformation
        {
            // Returns a copy, so callers cannot change the tracked transform without going through
            // Transform.
            get { return _matrix.Clone(); }
        }

        public bool HyperlinkStarted
        {
            get { return _hyperlinkStarted; }
        }

        public float CharSpacing
        {
            get
            {
                return _charSpacing;
            }
            set
            {
                if (_charSpacing != value)
                {
                    // Flushing first keeps the spacing change from applying to text that has
                    // already been measured.
                    FlushText();

                    _charSpacing = value;
                    // Writes the CharSpacing code followed by the new spacing value.
                    _writer.Write(Functions.CharSpacing);
                    _writer.Write(_charSpacing);
                }
            }
        }

        public bool AlternateFill
        {
            get
            {
                return _alternateFill;
            }
            set
            {
                if (_alternateFill != value)
                {
                    _alternateFill = value;
                    // Writes the new mode as a bool after the code.
                    _writer.Write(Functions.AlternateFill);
                    _writer.Write(_alternateFill);
                }
            }
        }

        public void SaveClip(float x, float y, float width, float height)
        {
            FlushText();

            // The clip rectangle is written before the snapshot is pushed, and RestoreClip pops
            // the same stack that SaveState uses.
            _writer.Write(Functions.SaveClip);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);

            PushState();
        }

        public void RestoreClip()
        {
            // With nothing saved, the call is ignored and no RestoreClip command is written.
            if (_states.Count > 0)
            {
                FlushText();

                _writer.Write(Functions.RestoreClip);

                PopState();
            }
        }

        public void SaveState()
        {
            FlushText();

            _writer.Write(Functions.SaveState);

            PushState();
        }

        public void RestoreState()
        {
            // As with RestoreClip, an empty stack means nothing is written.
            if (_states.Count > 0)
            {
                FlushText();

                _writer.Write(Functions.RestoreState);

                PopState();
            }
        }

        /// <summary>
        /// Captures the current resources and settings. The matrix is cloned so that later
        /// transforms do not alter the saved copy.
        /// </summary>
        private void PushState()
        {
            State state = new State();
            state.Font = _font;
            state.Brush = _brush;
            state.Pen = _pen;
            state.Matrix = _matrix.Clone();

            state.CharSpacing = _charSpacing;
            state.AlternateFill = _alternateFill;

            _states.Push(state);
        }

        /// <summary>
        /// Font, brush and pen go through their setters, which write Set or Reset commands only
        /// where the snapshot differs from the current value. Matrix, spacing and fill mode are
        /// assigned directly and write nothing.
        /// </summary>
        private void PopState()
        {
            State state = _states.Pop();

            this.Font = state.Font;
            this.Brush = state.Brush;
            this.Pen = state.Pen;
            _matrix = state.Matrix;

            _charSpacing = state.CharSpacing;
            _alternateFill = state.AlternateFill;
        }

        public void Transform(Matrix matrix)
        {
            // A null matrix is rejected before anything is flushed or written.
            if (matrix == null)
            {
                throw new ArgumentNullException("matrix");
            }

            FlushText();

            _writer.Write(Functions.Transform);
            // Writes the matrix as given. The local copy is then combined in Prepend order to
            // match it.
            _writer.Write(matrix);

            _matrix.Multiply(matrix, MatrixOrder.Prepend);
        }

        public void Translate(float offsetX, float offsetY)
        {
            // Translate, Rotate, Scale, Shear and Skew each build a fresh matrix holding one
            // operation and pass it to Transform, so they share its flushing and recording.
            Matrix matrix = new Matrix();
            matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);

            Transform(matrix);
        }

        public void Rotate(float centerX, float centerY, float angle)
        {
            Matrix matrix = new Matrix();
            // Rotation is about the given centre point, not the origin.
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

        public void StartHyperlink(string reference)
        {
            // A null reference writes nothing and leaves HyperlinkStarted unchanged.
            if (reference != null)
            {
                FlushText();

                _writer.Write(Functions.StartHyperlink);
                // The true flag marks a string target; the page-position overload writes false
                // followed by the page index and coordinates.
                _writer.Write(true);
                _writer.Write(reference);

                _hyperlinkStarted = true;
            }
        }

        public void StartHyperlink(int pageIndex, float x, float y)
        {
            FlushText();

            // For a partial document no command is written, yet HyperlinkStarted is still set, and
            // EndHyperlink still writes its code.
            if (!_page.Document.Partial)
            {
                _writer.Write(Functions.StartHyperlink);
                _writer.Write(false);
                _writer.Write(pageIndex);
                _writer.Write(x);
                _writer.Write(y);
            }

            _hyperlinkStarted = true;
        }

        public void EndHyperlink()
        {
            FlushText();

            _writer.Write(Functions.EndHyperlink);

            _hyperlinkStarted = false;
        }

        public void HyperlinkArea(float x, float y, float width, float height)
        {
            FlushText();

            _writer.Write(Functions.HyperlinkArea);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
        }

        public float CharWidth(char ch)
        {
            if (_leafFont != null)
            {
                // Glyph widths are per 1000 units of font size. For example, size 12 and a glyph
                // width of 500 give 6, plus the character spacing.
                return _fontSize * _leafFont.GlyphWidth(ch) / 1000 + _charSpacing;
            }

            return 0;
        }

        public float StringWidth(string text)
        {
            float width = 0;

            for (int i = 0, len = text.Length; i < len; i++)
            {
                char ch = text[i];
                // Control characters below 32 are measured as spaces.
                if (ch < 32)
                {
                    ch = ' ';
                }
                width += CharWidth(ch);
            }

            return width;
        }

        public void DrawString(float x, float y, string text)
        {
            // Null text throws, but with no font set the call returns silently and buffers
            // nothing.
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            if (_leafFont == null)
            {
                return;
            }

            // A pending run is extended only when the new string begins one space width after the
            // run's end and sits on the run's baseline.
            if (_textState.Buffer.Count > 0)
            {
                float spaceWidth = CharWidth(' ');

                // Positions are compared in hundredths, truncated to int. For example, a run at X
                // 10 with width 20 and a space width of 2.5 ends at 3250, so a string at x 32.5
                // (3250) is joined, while one at x 32.6 (3260) is not.
                int textEndX = (int)((_textState.X + _textState.Width + spaceWidth) * 100);
                int aimX = (int)(x * 100);
                int textEndY = (int)(_textState.Y * 100);
                int aimY = (int)(y * 100);

                if (Math.Abs(aimX - textEndX) <= 1 && Math.Abs(aimY - textEndY) <= 1)
                {
                    // The joining space goes into the buffer, so the merged command reproduces the
                    // gap as a real space character.
                    _textState.Buffer.Add(' ');

                    _posX += spaceWidth;
                }
                else
                {
                    // The string does not continue the run, so the run is written out and a new
                    // run starts at the string's own position.
                    FlushText();

                    _textState.X = x;
                    _textState.Y = y;
                }
            }
            else
            {
                _textState.X = x;
                _textState.Y = y;
            }

            // The run keeps its original X, so its Width covers every joined string and the spaces
            // between them.
            _posX = x + StringWidth(text);
            _textState.Buffer.Add(text);
            _textState.Width = _posX - _textState.X;
        }

        #region Private Methods
        /// <summary>
        /// Writes the pending run as one DrawString command with its start point and text, then
        /// empties the buffer.
        /// </summary>
        private void FlushText()
        {
            // Guards against re-entry while a flush is in progress. Reset clears the flag again.
            if (_textState.Flushing)
            {
                return;
            }

            if (_textState.Buffer.Count > 0)
            {
                _textState.Flushing = true;

                float x = _textState.X;
                float y = _textState.Y;

                _writer.Write(Functions.DrawString);
                _writer.Write(x);
                _writer.Write(y);
                // The text is written as UTF-8.
                _writer.Write(_textState.Buffer.ToString(), Encoding.UTF8);

                // Reset clears the position, width, flag and buffer, so the next DrawString starts
                // a new run.
                _textState.Reset();
            }
        }
        #endregion

        public void DrawRectangle(float x, float y, float width, float height)
        {
            DrawRectangle(x, y, width, height, PaintMode.Stroke);
        }

        public void FillRectangle(float x, float y, float width, float height)
        {
            DrawRectangle(x, y, width, height, PaintMode.Fill);
        }

        public void ClipRectangle(float x, float y, float width, float height)
        {
            DrawRectangle(x, y, width, height, PaintMode.Clip);
        }

        /// <summary>
        /// Stroke, fill and clip share one command; the PaintMode, cast to a byte, follows the
        /// geometry.
        /// </summary>
        public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
        {
            FlushText();

            _writer.Write(Functions.DrawRectangle);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write((byte)mode);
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

        public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
        {
            FlushText();

            _writer.Write(Functions.DrawRoundRect);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write(ew);
            _writer.Write(eh);
            _writer.Write((byte)mode);
        }

        public void DrawLine(float x1, float y1, float x2, float y2)
        {
            FlushText();

            _writer.Write(Functions.DrawLine);
            _writer.Write(x1);
            _writer.Write(y1);
            _writer.Write(x2);
            _writer.Write(y2);
        }

        public void DrawLines(PointCollection points)
        {
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }
            // A line strip needs at least 2 points.
            if (points.Count < 2)
            {
                throw new ArgumentOutOfRangeException("points", "[2, ...]");
            }

            FlushText();

            _writer.Write(Functions.DrawLines);
            _writer.Write(points);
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
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }
            // A polygon needs at least 3 points.
            if (points.Count < 3)
            {
                throw new ArgumentOutOfRangeException("points", "[3, ...]");
            }

            FlushText();

            _writer.Write(Functions.DrawPolygon);
            _writer.Write(points);
            _writer.Write((byte)mode);
        }

        public void DrawEllipse(float x, float y, float width, float height)
        {
            DrawEllipse(x, y, width, height, PaintMode.Stroke);
        }

        public void FillEllipse(float x, float y, float width, float height)
        {
            DrawEllipse(x, y, width, height, PaintMode.Fill);
        }

        public void ClipEllipse(float x, float y, float width, float height)
        {
            DrawEllipse(x, y, width, height, PaintMode.Clip);
        }

        public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
        {
            FlushText();

            _writer.Write(Functions.DrawEllipse);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write((byte)mode);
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

        public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            FlushText();

            _writer.Write(Functions.DrawArc);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write(startAngle);
            _writer.Write(endAngle);
            _writer.Write((byte)mode);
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
            FlushText();

            _writer.Write(Functions.DrawPie);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write(startAngle);
            _writer.Write(endAngle);
            _writer.Write((byte)mode);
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
            FlushText();

            _writer.Write(Functions.DrawChord);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
            _writer.Write(startAngle);
            _writer.Write(endAngle);
            _writer.Write((byte)mode);
        }

        public void DrawCurve(PointCollection points, float tension)
        {
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }
            // An open curve needs at least 4 points; closed curves below apply the same limit.
            if (points.Count < 4)
            {
                throw new ArgumentOutOfRangeException("points", "[4, ...]");
            }

            FlushText();

            _writer.Write(Functions.DrawCurve);
            _writer.Write(points);
            _writer.Write(tension);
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
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }
            if (points.Count < 4)
            {
                throw new ArgumentOutOfRangeException("points", "[4, ...]");
            }

            FlushText();

            _writer.Write(Functions.DrawClosedCurve);
            _writer.Write(points);
            _writer.Write(tension);
            _writer.Write((byte)mode);
        }

        public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
        {
            FlushText();

            _writer.Write(Functions.DrawBezier);
            _writer.Write(x1);
            _writer.Write(y1);
            _writer.Write(x2);
            _writer.Write(y2);
            _writer.Write(x3);
            _writer.Write(y3);
            _writer.Write(x4);
            _writer.Write(y4);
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

        public void DrawBeziers(PointCollection points, PaintMode mode)
        {
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }
            int len = points.Count;
            // The count must be 1 + 3n with n ≥ 1. For example, 7 points give two segments that
            // share point 4, while 5 or 6 points are rejected.
            if (len < 4 || (len - 1) % 3 != 0)
            {
                throw new ArgumentOutOfRangeException("points", "[4, ...] AND MOD 3");
            }

            FlushText();

            _writer.Write(Functions.DrawBeziers);
            _writer.Write(points);
            _writer.Write((byte)mode);
        }

        /// <summary>
        /// StartShape flushes text, but MoveTo, LineTo, CurveTo, ClosePath and EndShape do not, so
        /// any pending text is written ahead of a shape only when the shape begins with StartShape.
        /// </summary>
        public void StartShape(PaintMode mode)
        {
            FlushText();

            _writer.Write(Functions.StartShape);
            _writer.Write((byte)mode);
        }

        public void MoveTo(float x, float y)
        {
            _writer.Write(Functions.MoveTo);
            _writer.Write(x);
            _writer.Write(y);
        }

        public void LineTo(float x, float y)
        {
            _writer.Write(Functions.LineTo);
            _writer.Write(x);
            _writer.Write(y);
        }

        public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
        {
            _writer.Write(Functions.CurveTo);
            _writer.Write(x1);
            _writer.Write(y1);
            _writer.Write(x2);
            _writer.Write(y2);
            _writer.Write(x3);
            _writer.Write(y3);
        }

        public void ClosePath()
        {
            _writer.Write(Functions.ClosePath);
        }

        public void EndShape()
        {
            _writer.Write(Functions.EndShape);
        }

        public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height)
        {
            FlushText();

            // Registering the image with the page makes Page.Write emit its data. Only the index
            // goes into the command stream.
            LEAF.Image leafImage = _page.GetImage(image);

            _writer.Write(Functions.DrawImage);
            _writer.Write(leafImage.Index);
            _writer.Write(x);
            _writer.Write(y);
            _writer.Write(width);
            _writer.Write(height);
        }

        public void Flush()
        {
            // Buffered text is written before the Flush code.
            FlushText();

            FlushText();

            _writer.Write(Functions.Flush);
        }

        #region State Structure
        /// <summary>
        /// Snapshot of the settings that PushState saves and PopState restores.
        /// </summary>
        private class State
        {
            private Obmevel.Graphics.Font _font;
            private Obmevel.Graphics.Brush _brush;
            private Obmevel.Graphics.Pen _pen;
            private Matrix _matrix;
            private float _charSpacing;
            private bool _alternateFill;

            public Obmevel.Graphics.Font Font
            {
                get { return _font; }
                set { _font = value; }
            }

            public Obmevel.Graphics.Brush Brush
            {
                get { return _brush; }
                set { _brush = value; }
            }

            public Obmevel.Graphics.Pen Pen
            {
                get { return _pen; }
                set { _pen = value; }
            }

            public Matrix Matrix
            {
                get { return _matrix; }
                set { _matrix = value; }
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
        }
        #endregion

        #region TextState Structure
        /// <summary>
        /// Pending text run: the start point, the measured width, the buffered characters and a
        /// re-entry flag used by FlushText.
        /// </summary>
        private class TextState
        {
            private float _x;
            private float _y;
            private float _width;

            private bool _flushing;

            private CharBuffer _cb;

            public TextState()
            {
                _cb = new CharBuffer(250);
            }

            public float X
            {
                get { return _x; }
                set { _x = value; }
            }

            public float Y
            {
                get { return _y; }
                set { _y = value; }
            }

            public float Width
            {
                get { return _width; }
                set { _width = value; }
            }

            public bool Flushing
            {
                get { return _flushing; }
                set { _flushing = value; }
            }

            public CharBuffer Buffer { get { return _cb; } }

            /// <summary>
            /// Returns every field to its initial state; the buffer object is cleared, not
            /// replaced.
            /// </summary>
            public void Reset()
            {
                _x = 0f;
                _y = 0f;
                _width = 0f;
                _flushing = false;
                _cb.Clear();
            }
        }
        #endregion

        /// <summary>
        /// Every command this class writes begins with one of these codes, followed by its operands
        /// in the order of the Write calls.
        /// </summary>
        public static class Functions
        {
            public const byte SetFont = 1;
            public const byte ResetFont = 2;
            public const byte SetBrush = 3;
            public const byte ResetBrush = 4;
            public const byte SetPen = 5;
            public const byte ResetPen = 6;
            public const byte CharSpacing = 7;
            public const byte AlternateFill = 8;
            public const byte SaveClip = 9;
            public const byte RestoreClip = 10;
            public const byte SaveState = 11;
            public const byte RestoreState = 12;
            public const byte Transform = 13;
            public const byte StartHyperlink = 14;
            public const byte EndHyperlink = 15;
            public const byte HyperlinkArea = 16;
            public const byte DrawString = 17;
            public const byte DrawRectangle = 18;
            public const byte DrawRoundRect = 19;
            public const byte DrawLine = 20;
            public const byte DrawLines = 21;
            public const byte DrawPolygon = 22;
            public const byte DrawEllipse = 23;
            public const byte DrawArc = 24;
            public const byte DrawPie = 25;
            public const byte DrawChord = 26;
            public const byte DrawCurve = 27;
            public const byte DrawClosedCurve = 28;
            public const byte DrawBezier = 29;
            public const byte DrawBeziers = 30;
            public const byte StartShape = 31;
            public const byte MoveTo = 32;
            public const byte LineTo = 33;
            public const byte CurveTo = 34;
            public const byte ClosePath = 35;
            public const byte EndShape = 36;
            public const byte DrawImage = 37;
            public const byte Flush = 38;
        }
    }
}
