/*
 * Implements IGraphics by turning drawing calls on one page into PDF content through four
 * operators (state, path, text and image), with _semaphore.Select called with an operator around
 * its writes. Requested brush, pen, font and opacity values are kept apart from the values last
 * written to the stream. Each paint compares the two and writes only what changed, and _apply
 * flags force a rewrite after saves, restores and switches between colour and pattern. Text is not
 * written at once: DrawString queues runs in a TextState that joins neighbouring runs on one line,
 * and most state changes and drawing methods first call FlushText so queued text uses the settings
 * it was queued with. Shapes are built as path segments and painted by a PaintMode, or gathered
 * between StartShape and EndShape and painted together. SaveState and SaveClip push a State
 * snapshot next to a PDF save, and the matching restore pops it back through the property setters.
 */
using System;
using System.Collections.Generic;
using Obmevel.Sparkle.Graphics;
using Obmevel.Sparkle.PDF.Atoms;
using Obmevel.Sparkle.PDF.Operators;
using Obmevel.Sparkle.Utils;
using Rectangle = Obmevel.Sparkle.Graphics.Rectangle;

namespace Obmevel.Sparkle.PDF
{
    internal class Graphics : IGraphics
    {
        /// <summary>
        /// Supplies the stream, the document and the resource lookups (fonts, patterns, images,
        /// ExtGState, annotations) used throughout.
        /// </summary>
        Page _page;
        /// <summary>
        /// Transform prepends each matrix it writes to this copy, and PopState replaces it with the
        /// saved one, so HyperlinkArea can map user coordinates without reading the stream.
        /// </summary>
        Matrix _matrix; // 当前的变换矩阵

        /// <summary>
        /// Holds one entry per SaveState or SaveClip not yet undone; when it is empty, RestoreState
        /// and RestoreClip do nothing.
        /// </summary>
        Stack<Graphics.State> _states; // 状态栈

        /// <summary>
        /// Receives the operator about to write, or null when a block of writes ends, e.g. the
        /// state operator around Save and Restore.
        /// </summary>
        Semaphore _semaphore; // 操作指针
        TextOperator _textOperator;
        PathOperator _pathOperator;
        ImageOperator _imageOperator;
        StateOperator _stateOperator;

        /// <summary>
        /// Holds the run waiting to be written; DrawSolidString fills it and FlushText empties it.
        /// </summary>
        TextState _textState; // 文本状态

        Obmevel.Sparkle.Graphics.Font _font; // 当期字体
        Brush _brush; // 当期画刷
        /// <summary>
        /// Set only when the brush is an IndirectBrush; BoundIndirectBrush turns it into a concrete
        /// colour or pattern for each painted area.
        /// </summary>
        IndirectBrush _indirectBrush; // 间接画刷
        Pen _pen; // 当期画笔

        /// <summary>
        /// Holds the document font looked up for _font; it is null whenever _font is null, which
        /// makes CharWidth return 0 and DrawSolidString do nothing.
        /// </summary>
        Font _pdfFont = null; // PDF字体
        /// <summary>
        /// Set by StartHyperlink, read by HyperlinkArea and cleared by EndHyperlink.
        /// </summary>
        Action _pdfAction = null; // PDF超链接
        
        /// <summary>
        /// _fontSize and the three metrics below are in user units: the PDF font's Ascent, Descent
        /// and Height fractions times the size.
        /// </summary>
        float _fontSize; // 字态
        float _fontAscent;
        float _fontDescent;
        float _fontHeight;
        /// <summary>
        /// Built on first read of FontMetrics and dropped whenever the font changes.
        /// </summary>
        FontMetrics _fm;

        // 画刷（填充/ Text）
        Color _brushColor;
        /// <summary>
        /// The _brush fields hold what the current brush asks for; the _fill fields below hold what
        /// was last written, and UpdateFill compares the two.
        /// </summary>
        Pattern _brushPattern;
        float _brushOpacity;
        // 画刷（绘制）
        Color _fillColor;
        /// <summary>
        /// _applyFillColor and _applyFillPattern make the next UpdateFill write even when the value
        /// equals the cached _fill one, because the stream's fill may no longer match the cache.
        /// </summary>
        Pattern _fillPattern;
        float _fillOpacity;
        bool _applyFillColor;
        bool _applyFillPattern;
        // 画笔（画笔）
        Color _penColor;
        /// <summary>
        /// Requested pen values, with cap and join already turned into the PDF codes 0 to 2.
        /// </summary>
        float _penOpacity;
        float _penWidth;
        int _penCap;
        float _penMiterLimit;
        int _penJoin;
        float[] _penPattern;
        // 画笔（绘制）
        Color _strokeColor;
        /// <summary>
        /// Last stroke values written to the stream; each has an _applyStroke flag that forces a
        /// rewrite, and UpdateStroke compares them against the _pen values.
        /// </summary>
        float _strokeOpacity;
        float _strokeWidth;
        int _strokeCap;
        float _strokeMiterLimit;
        int _strokeJoin;
        float[] _strokePattern;
        bool _applyStrokeColor;
        bool _applyStrokeWidth;
        bool _applyStrokeCap;
        bool _applyStrokeMiterLimit;
        bool _applyStrokeJoin;
        bool _applyStrokePattern;

        // 当期对象
        bool _hyperlinkStarted;
        /// <summary>
        /// Holds the x just past the last queued run, e.g. a run starting at 10 with width 40
        /// leaves 50.
        /// </summary>
        float _posX;
        float _charSpacing;
        /// <summary>
        /// Set when CharSpacing changes and cleared once FlushText writes the spacing with the next
        /// run.
        /// </summary>
        bool _applyCharSpacing;
        /// <summary>
        /// Copied to the path operator's Alternate flag when a fill or rectangular clip is written;
        /// starts true.
        /// </summary>
        bool _alternateFill;
        /// <summary>
        /// While true, the shape drawing methods only append segments, and EndShape paints them
        /// with _shapePaintMode.
        /// </summary>
        bool _shapeStarted;
        PaintMode _shapePaintMode;

        // 回收对象
        bool _flushed;

        /// <summary>
        /// Creates the four operators, tells the text operator to write font and matrix before its
        /// first text, and sets the PDF default stroke values (miter limit 10, solid dash, full
        /// opacity) with the fill and stroke apply flags raised so the first paint writes them. It
        /// then applies a matrix that flips y and shifts by the page height, so callers draw with y
        /// growing downward from the top edge; on a page 842 high, y 0 lands at PDF y 842.
        /// </summary>
        public Graphics(Page page)
        {
            _page = page;
            _matrix = new Matrix();

            _states = new Stack<Graphics.State>();

            _semaphore = new Semaphore(_page.Stream);
            _textOperator = new TextOperator(_page.Document);
            _pathOperator = new PathOperator(_page.Document);
            _imageOperator = new ImageOperator(_page.Document);
            _stateOperator = new StateOperator(_page.Document);

            // ForceApplyFont and ForseApplyMatrix are called here and after most stream writes, so
            // the text operator writes font and matrix again before its next text.
            _textOperator.ForceApplyFont();
            _textOperator.ForseApplyMatrix();

            _textState = new Graphics.TextState();

            _brushOpacity = 1f;
            _fillOpacity = 1f;
            _applyFillColor = true;
            _applyFillPattern = true;
            _penOpacity = 1f;
            _penMiterLimit = 10f;
            _penPattern = DashStylePattern.Solid;
            _strokeOpacity = 1f;
            _strokeMiterLimit = 10f;
            _strokePattern = DashStylePattern.Solid;
            _applyStrokeColor = true;
            _applyStrokeWidth = true;
            _applyStrokeCap = true;
            _applyStrokeMiterLimit = true;
            _applyStrokeJoin = true;
            _applyStrokePattern = true;
            _alternateFill = true;
            _shapePaintMode = PaintMode.Stroke;

            // flip vertical
            Transform(new Matrix(1, 0, 0, -1, 0, _page.Height));
        }

        #region State
        /// <summary>
        /// Setting a different font first writes queued text with the old font. It then looks up
        /// the PDF font, scales its metrics by the size (size 12 with Ascent 0.8 gives 9.6) and has
        /// the text operator set it. Setting null only clears _pdfFont; the size and metrics keep
        /// their old values, but no text is queued or measured without _pdfFont. Setting the same
        /// reference again does nothing.
        /// </summary>
        public Obmevel.Sparkle.Graphics.Font Font
        {
            get { return _font; }
            set
            {
                if (_font != value)
                {
                    FlushText();
                    _font = value;
                    if (_font != null)
                    {
                        _pdfFont = _page.GetFont(_font);
                        _fontSize = _font.Size;
                        _fontAscent = _fontSize * _pdfFont.Ascent;
                        _fontDescent = _fontSize * _pdfFont.Descent;
                        _fontHeight = _fontSize * _pdfFont.Height;
                        _fm = null;
                        _pdfFont.Size = _fontSize;

                        _semaphore.Select(_textOperator);
                        _textOperator.SetFont(_pdfFont);
                    }
                    else
                    {
                        _pdfFont = null;
                    }
                }
            }
        }

        /// <summary>
        /// A new brush flushes queued text, clears the derived values and fills them in one of
        /// three cases. An IndirectBrush is only stored and resolved later per area. A solid colour
        /// gives _brushColor and an opacity of alpha/255, so alpha 128 gives about 0.502. Any other
        /// brush becomes a page pattern. Null leaves colour and pattern null, so text and fills
        /// skip painting. Setting the same reference again does nothing.
        /// </summary>
        public Brush Brush
        {
            get { return _brush; }
            set
            {
                if (_brush != value)
                {
                    FlushText();
                    _brushColor = null;
                    _brushPattern = null;
                    _brushOpacity = 1f;
                    _indirectBrush = null;
                    _brush = value;
                    if (_brush != null)
                    {
                        if (_brush is IndirectBrush)
                        {
                            _indirectBrush = (IndirectBrush)_brush;
                        }
                        else if (_brush.Type == BrushType.SolidColor)
                        {
                            _brushColor = ((SolidColorBrush)_brush).Color;
                            _brushOpacity = (float)_brushColor.A / 255f;
                            // The stream may still hold a pattern fill, so a later switch back to
                            // a pattern must be written even if it is the same pattern object as
                            // before.
                            _applyFillPattern = true;
                        }
                        else
                        {
                            _brushPattern = _page.GetPattern(_brush);
                            // Likewise this pattern replaces the colour in the stream, so a later
                            // solid colour must be written again even if it equals the cached one.
                            _applyFillColor = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Asks the indirect brush for a concrete brush sized to the area about to be painted (a
        /// text box or path bounds), and fills the derived fields the same way the Brush setter
        /// does. An area with zero or negative width or height returns before anything is cleared,
        /// so the previous colour or pattern stays in use.
        /// </summary>
        void BoundIndirectBrush(Rectangle rectangle)
        {
            if (rectangle.Width <= 0 || rectangle.Height <= 0)
                return;
            _brushColor = null;
            _brushPattern = null;
            _brushOpacity = 1f;

            // The brush returned here is read at once and is not kept, so each painted area gets
            // its own resolution.
            Brush brush = _indirectBrush.Bound(
                rectangle.X, rectangle.Y,
                rectangle.Width, rectangle.Height);

            if (brush.Type == BrushType.SolidColor)
            {
                _brushColor = ((SolidColorBrush)brush).Color;
                _brushOpacity = (float)_brushColor.A / 255f;
                _applyFillPattern = true;
            }
            else
            {
                _brushPattern = _page.GetPattern(brush);
                _applyFillColor = true;
            }
        }

        /// <summary>
        /// A new pen flushes queued text and resets the _pen values to PDF defaults (no colour,
        /// width 0, cap and join 0, miter limit 10, solid dash). It then copies the pen, mapping
        /// Flat, Round and Square caps and Miter, Round and Bevel joins to the codes 0, 1 and 2.
        /// Null leaves _penColor null, which makes stroke modes skip the stroke. Setting the same
        /// reference again does nothing.
        /// </summary>
        public Pen Pen
        {
            get { return _pen; }
            set
            {
                if (_pen != value)
                {
                    FlushText();
                    _penColor = null;
                    _penOpacity = 1f;
                    _penWidth = 0f;
                    _penCap = 0;
                    _penMiterLimit = 10f;
                    _penJoin = 0;
                    _penPattern = DashStylePattern.Solid;
                    _pen = value;
                    if (_pen != null)
                    {
                        _penColor = _pen.Color;
                        _penOpacity = (float)_penColor.A / 255f;
                        _penWidth = _pen.Width;
                        // A cap value outside these three cases keeps the code 0 set above; the
                        // join switch below behaves the same.
                        switch (_pen.Cap)
                        {
                            case LineCap.Flat:
                                _penCap = 0;
                                break;
                            case LineCap.Round:
                                _penCap = 1;
                                break;
                            case LineCap.Square:
                                _penCap = 2;
                                break;
                        }
                        _penMiterLimit = _pen.MiterLimit;
                        switch (_pen.Join)
                        {
                            case LineJoin.Miter:
                                _penJoin = 0;
                                break;
                            case LineJoin.Round:
                                _penJoin = 1;
                                break;
                            case LineJoin.Bevel:
                                _penJoin = 2;
                                break;
                        }
                        // The dash pattern is taken as an array; UpdateStroke compares it by
                        // reference with the last one written.
                        _penPattern = DashStylePattern.GetPattern(_pen);
                    }
                }
            }
        }

        /// <summary>
        /// Built lazily from the scaled ascent, descent and height; the Font setter clears the
        /// cache, so the next read uses the new size.
        /// </summary>
        public FontMetrics FontMetrics
        {
            get
            {
                if (_fm == null)
                    _fm = new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
                return _fm;
            }
        }

        public Matrix Transformation
        {
            get { return _matrix.Clone(); }
        }

        public bool HyperlinkStarted
        {
            get { return _hyperlinkStarted; }
        }

        /// <summary>
        /// A changed value flushes queued text first so the old spacing applies to it, then marks
        /// the new spacing to be written with the next run. CharWidth adds it to each character, so
        /// it also changes measured widths.
        /// </summary>
        public float CharSpacing
        {
            get { return _charSpacing; }
            set
            {
                if (_charSpacing != value)
                {
                    FlushText();
                    _charSpacing = value;
                    _applyCharSpacing = true;
                }
            }
        }

        /// <summary>
        /// Changing this does not flush queued text; it takes effect at the next fill or
        /// rectangular clip that is written.
        /// </summary>
        public bool AlternateFill
        {
            get { return _alternateFill; }
            set { _alternateFill = value; }
        }
        #endregion

        #region State Operator
        /// <summary>
        /// Flushes text, pushes a State snapshot and writes a save, then writes the rectangle from
        /// (x, y) to (x + width, y + height) as a clip path; RestoreClip undoes both. Afterwards
        /// every fill and stroke apply flag is raised and the text operator is told to rewrite font
        /// and matrix, so later writes do not lean on values cached before the save.
        /// </summary>
        public void SaveClip(float x, float y, float width, float height)
        {
            FlushText();
            PushState();
            _semaphore.Select(_stateOperator);
            _stateOperator.Save();

            float x1 = x;
            float y1 = y;
            float x2 = x1 + width;
            float y2 = y1 + height;
            _semaphore.Select(_pathOperator);
            _pathOperator.MoveTo(x1, y1);
            _pathOperator.LineTo(x2, y1);
            _pathOperator.LineTo(x2, y2);
            _pathOperator.LineTo(x1, y2);
            _pathOperator.ClosePath();
            _pathOperator.Clip = true;
            // The current AlternateFill setting is passed along for the clip path, just as
            // UpdateFill does for fills.
            _pathOperator.Alternate = _alternateFill;
            _pathOperator.OutPath();
            _semaphore.Select(null);

            _applyFillColor = true;
            _applyFillPattern = true;
            _applyStrokeColor = true;
            _applyStrokeWidth = true;
            _applyStrokeCap = true;
            _applyStrokeMiterLimit = true;
            _applyStrokeJoin = true;
            _applyStrokePattern = true;

            _textOperator.ForceApplyFont();
            _textOperator.ForseApplyMatrix();
        }

        /// <summary>
        /// Does nothing when no state is saved, so an extra restore writes nothing. The PDF restore
        /// is written before PopState, so the setters PopState runs act on a stream that is already
        /// reverted.
        /// </summary>
        public void RestoreClip()
        {
            if (_states.Count > 0)
            {
                FlushText();
                _semaphore.Select(_stateOperator);
                _stateOperator.Restore();
                _semaphore.Select(null);
                PopState();
            }
        }

        /// <summary>
        /// Writes the same save as SaveClip without a clip path; unlike SaveClip, it leaves the
        /// fill and stroke apply flags as they are.
        /// </summary>
        public void SaveState()
        {
            FlushText();
            PushState();
            _semaphore.Select(_stateOperator);
            _stateOperator.Save();
            _semaphore.Select(null);

            _textOperator.ForceApplyFont();
            _textOperator.ForseApplyMatrix();
        }

        /// <summary>
        /// Behaves the same as RestoreClip: nothing on an empty stack, otherwise a PDF restore
        /// followed by PopState.
        /// </summary>
        public void RestoreState()
        {
            if (_states.Count > 0)
            {
                FlushText();
                _semaphore.Select(_stateOperator);
                _stateOperator.Restore();
                _semaphore.Select(null);
                PopState();
            }
        }

        /// <summary>
        /// Records the requested font, brush, pen, spacing and fill rule, a clone of the matrix,
        /// and the opacities last written, which are the ones the PDF restore brings back.
        /// </summary>
        void PushState()
        {
            State state = new State();
            state.Font = _font;
            state.Brush = _brush;
            state.Pen = _pen;
            state.Matrix = _matrix.Clone();
            state.CharSpacing = _charSpacing;
            state.FillOpacity = _fillOpacity;
            state.StrokeOpacity = _strokeOpacity;
            state.AlternateFill = _alternateFill;
            _states.Push(state);
        }

        /// <summary>
        /// Font, Brush, Pen and CharSpacing go through their setters, so derived values such as
        /// metrics, brush opacity and the PDF font are rebuilt; a value equal to the current one is
        /// left alone by those setters. The matrix and the written opacities are put back directly,
        /// because the PDF restore already reverted them in the stream. Every apply flag is then
        /// raised, since the restore may have changed colour, width, dash and the other stroke
        /// values behind the cache.
        /// </summary>
        void PopState()
        {
            State state = _states.Pop();
            this.Font = state.Font;
            this.Brush = state.Brush;
            this.Pen = state.Pen;
            this.CharSpacing = state.CharSpacing;
            _matrix = state.Matrix;
            _fillOpacity = state.FillOpacity;
            _strokeOpacity = state.StrokeOpacity;
            _alternateFill = state.AlternateFill;

            _applyFillColor = true;
            _applyFillPattern = true;
            _applyStrokeColor = true;
            _applyStrokeWidth = true;
            _applyStrokeCap = true;
            _applyStrokeMiterLimit = true;
            _applyStrokeJoin = true;
            _applyStrokePattern = true;

            _textOperator.ForceApplyFont();
            _textOperator.ForseApplyMatrix();
        }

        /// <summary>
        /// Queued text is flushed first so it is written under the old matrix. The matrix is then
        /// prepended to _matrix and written as a state operation, keeping the tracked matrix equal
        /// to the one in the stream. Translate, Rotate, Scale, Shear and Skew each build a one-step
        /// matrix and pass it here.
        /// </summary>
        public void Transform(Matrix matrix)
        {
            FlushText();
            _matrix.Multiply(matrix, MatrixOrder.Prepend);
            _semaphore.Select(_stateOperator);
            _stateOperator.Transform(matrix);
            _semaphore.Select(null);
        }

        public void Translate(float offsetX, float offsetY)
        {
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

        #region Hyperlink
        /// <summary>
        /// Marks a hyperlink as open, so FlushText adds a link area over each text run it writes
        /// until EndHyperlink. A null reference leaves _pdfAction as it was.
        /// </summary>
        public void StartHyperlink(string reference)
        {
            FlushText();
            _hyperlinkStarted = true;
            if (reference != null)
            {
                _pdfAction = _page.Document.GetURI(reference);
            }
        }

        /// <summary>
        /// Links to a point on a page of the same document; y is turned from top-down into PDF's
        /// bottom-up form by subtracting it from that page's height, so height 842 and y 100 give
        /// 742. For an index at or past the page count no action is made, but the hyperlink flag is
        /// still set.
        /// </summary>
        public void StartHyperlink(int pageIndex, float x, float y)
        {
            FlushText();
            _hyperlinkStarted = true;

            if (pageIndex < _page.Document.Pages.Count)
            {
                Page page = (Page)_page.Document.Pages[pageIndex];
                _pdfAction = new GotoAction(
                    new Destination(page, x, page.Height - y));
                _page.Document.Add(_pdfAction);
            }
        }

        /// <summary>
        /// Flushes first, so text queued inside the link still gets its link area.
        /// </summary>
        public void EndHyperlink()
        {
            FlushText();
            _hyperlinkStarted = false;
            _pdfAction = null;
        }

        /// <summary>
        /// Maps the box into page space using only the M11 and M22 scale terms and the offsets of
        /// _matrix, then adds an annotation for _pdfAction. With only the initial flip on a page
        /// 842 high, a box at y 100 with height 12 becomes y 742 with height -12. Without an action
        /// nothing is added.
        /// </summary>
        public void HyperlinkArea(float x, float y, float width, float height)
        {
            // When this is called from FlushText, the nested call returns at once because the
            // Flushing flag is already set.
            FlushText();
            if (_pdfAction != null)
            {
                float x1 = x * _matrix.M11 + _matrix.OffsetX;

                float y1 = y * _matrix.M22 + _matrix.OffsetY;
                float width1 = width * _matrix.M11;
                float height1 = height * _matrix.M22;

                _page.AddAnnot(new Rectangle(x1, y1, width1, height1), _pdfAction);
            }
        }
        #endregion

        #region Text

        /// <summary>
        /// Glyph widths are in thousandths of the font size, so size 12 and glyph width 500 give 6,
        /// plus the character spacing. Without a PDF font every width is 0.
        /// </summary>
        public float CharWidth(char ch)
        {
            if (_pdfFont != null)
            {
                return _fontSize * _pdfFont.GlyphWidth(ch) / 1000f + _charSpacing;
            }
            return 0;
        }

        /// <summary>
        /// Sums CharWidth over the text, measuring control characters below a space as a space;
        /// "ab" at 6 units each with spacing 1 gives 14.
        /// </summary>
        public float StringWidth(string text)
        {
            float width = 0f;
            int count = text.Length;
            for (int i = 0; i < count; i++)
            {
                char ch = text[i];
                if (ch < ' ') ch = ' ';
                width += CharWidth(ch);
            }
            return width;
        }

        /// <summary>
        /// Splits the text at each CR or LF character and queues each piece at x, moving y down by
        /// one font height for each break character; empty pieces are not queued. A null text draws
        /// nothing. The pieces go to DrawSolidString, which may join them to text queued earlier.
        /// </summary>
        public void DrawString(float x, float y, string text)
        {
            if (text != null)
            {
                CharBuffer cb = new CharBuffer(text.Length);
                foreach (char ch in text)
                {
                    if (ch=='\r'||ch=='\n') // 换行符, 直接输出字符串
                    {
                        if (cb.Count > 0)
                        {
                            DrawSolidString(x, y, cb.ToString());
                            cb.Clear();
                        }
                        y += _fontHeight;
                    }
                    else
                    {
                        cb.Add(ch);
                    }
                }
                if (cb.Count > 0) DrawSolidString(x, y, cb.ToString());
            }
        }

        /// <summary>
        /// Adds a run to the pending TextState. If text is already pending and the new run starts
        /// one space width after the pending run's end on the same line, within 0.01 units, a space
        /// is inserted and the run joins the pending one. Otherwise the pending text is flushed and
        /// the new run starts its own. With no PDF font nothing is queued.
        /// </summary>
        private void DrawSolidString(float x, float y, string text)
        {
            if (_pdfFont == null) return;

            if (_textState.Buffer.Count > 0)
            {
                float sw = CharWidth(' ');

                // 两字符串之间可能还有空白
                int x1 = (int)(x*100);
                // Both x values are scaled by 100 and truncated to int, so the test below allows a
                // difference of one hundredth. Example: pending X 10 and width 40 with space width
                // 2.5 expects the next run at x 52.5, i.e. 5250 on both sides.
                int x2 = (int)((_textState.X + _textState.Width + sw) * 100);
                int y1 = (int)(y*100);
                int y2 = (int)(_textState.Y*100);

                // y轴比较零，有一百分之一浮点误差
                if (Math.Abs(x1-x2)<=1 && Math.Abs(y1-y2)<=1)
                {
                    // The joined case keeps the pending X, so a 20-wide run at 52.5 leaves _posX
                    // at 72.5 and Width at 62.5.
                    _textState.Buffer.Add(' ');
                    _posX += sw;
                }
                else
                {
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

            _posX = x + StringWidth(text);
            _textState.Buffer.Add(text);
            // Width spans from the first run's X to the end of this run; FlushText uses it for the
            // link area and the indirect brush bounds.
            _textState.Width = _posX - _textState.X;
        }

        /// <summary>
        /// Writes the pending run, if any, as one text operation. The Flushing flag stops the
        /// nested FlushText made by HyperlinkArea from recursing, and Reset clears it at the end.
        /// The link area and the indirect brush bounds use the run's box: Width wide and one font
        /// height tall. When neither a colour nor a pattern is available the text is dropped, but
        /// the buffer is still reset.
        /// </summary>
        private void FlushText()
        {
            if (_textState.Flushing)
                return;

            if (_textState.Buffer.Count > 0)
            {
                _textState.Flushing = true;
                float x;
                float y;
                x = _textState.X;
                y = _textState.Y;
                var width = _textState.Width;
                if (_hyperlinkStarted)
                {
                    // Negative spacing widens the link box by its size, e.g. spacing -0.5 adds
                    // 0.5.
                    if (_charSpacing < 0) width -= _charSpacing;
                    HyperlinkArea(x, y, width, _fontHeight);
                }
                if (_indirectBrush != null)
                {
                    BoundIndirectBrush(new Rectangle(x, y, width, _fontHeight));
                }
                if ((_brushColor!=null)||(_brushPattern!=null))
                {
                    // Opacity is brought up to date before the text operator is selected, because
                    // UpdateOpacity selects the state operator itself and then null.
                    UpdateOpacity();
                    _semaphore.Select(_textOperator);
                    // y is the top of the line box; adding the scaled ascent gives the baseline
                    // position.
                    _textOperator.SetPosition(x, y + _fontAscent);
                    UpdateFill(Graphics.Target.Text);
                    // The spacing is written once after each change, not with every run.
                    if (_applyCharSpacing)
                    {
                        _textOperator.SetCharSpacing(_charSpacing);
                        _applyCharSpacing = false;
                    }
                    _textOperator.OutText(_textState.Buffer.ToString());
                }
                // Reset runs even when nothing was drawn, so a run queued without a brush is
                // discarded.
                _textState.Reset();
            }
        }
        #endregion

        #region Draw Path
        /// <summary>
        /// Tells UpdateFill which operator receives the fill colour or pattern.
        /// </summary>
        private enum Target
        {
            Text,
            Path
        }

        /// <summary>
        /// Writes an ExtGState when the pen or brush opacity differs from the values last written,
        /// then caches them; a brush with alpha 128 after an opaque one writes stroke 1 and fill
        /// about 0.502. If the page returns no ExtGState, nothing is written, but the cache is
        /// still updated. After a write, the text operator is told to rewrite font and matrix.
        /// </summary>
        void UpdateOpacity()
        {
            if (_strokeOpacity!=_penOpacity||_fillOpacity!=_brushOpacity)
            {
                _strokeOpacity = _penOpacity;
                _fillOpacity = _brushOpacity;
                ExtGState state = _page.GetExtGState(_strokeOpacity, _fillOpacity);
                if (state != null)
                {
                    _semaphore.Select(_stateOperator);
                    _stateOperator.Apply(state);
                    _semaphore.Select(null);
                    _textOperator.ForceApplyFont();
                    _textOperator.ForseApplyMatrix();
                }
            }
        }

        /// <summary>
        /// Writes the brush's pattern if it has one, otherwise its colour as RGB fractions (R 255,
        /// G 128, B 0 gives 1, about 0.502, 0). It writes only when the apply flag is raised or the
        /// value differs from the one last written. Whenever a pattern or colour exists, the path
        /// operator's Alternate flag is set from AlternateFill, even for text.
        /// </summary>
        void UpdateFill(Target target)
        {
            if (_brushPattern!=null)
            {
                // A pattern takes priority; when the brush has both a pattern and a colour, only
                // the pattern is written.
                if (_applyFillPattern || _fillPattern != _brushPattern)
                {
                    switch (target)
                    {
                        case Target.Text:
                            _textOperator.SetFillPattern(_brushPattern);
                            break;
                        case Target.Path:
                            _pathOperator.SetFillPattern(_brushPattern);
                            break;
                    }
                    _fillPattern = _brushPattern;
                    _applyFillPattern = false;
                }
            }
            else if (_brushColor!=null)
            {
                if (_applyFillColor || _fillColor != _brushColor)
                {
                    float r = (float)_brushColor.R / 255f;
                    float g = (float)_brushColor.G / 255f;
                    float b = (float)_brushColor.B / 255f;
                    switch (target)
                    {
                        case Target.Text:
                            _textOperator.SetFillColor(r, g, b);
                            break;
                        case Target.Path:
                            _pathOperator.SetFillColor(r, g, b);
                            break;
                    }
                    _fillColor = _brushColor;
                    _applyFillColor = false;
                }
            }
            else
            {
                // With no colour or pattern, the cached fill colour and pattern are cleared.
                // Callers then skip the Fill flag.
                _fillColor = null;
                // Clearing _fillPattern too means that once a brush is set again, its pattern or
                // colour is written, since the cache holds nothing to match.
                _fillPattern = null;
                _applyFillColor = false;
                return;
            }
            if (_alternateFill)
            {
                _pathOperator.Alternate = true;
            }
            else
            {
                _pathOperator.Alternate = false;
            }
        }

        /// <summary>
        /// Writes each stroke value (colour, width, cap, miter limit, join, dash) only when its
        /// apply flag is raised or the pen's value differs from the one last written. With no pen
        /// colour the cached stroke colour becomes null, and the stroke modes read that to skip the
        /// stroke.
        /// </summary>
        void UpdateStroke()
        {
            if (_penColor!=null)
            {
                // Colours are compared with != against the last written colour, and the colour is
                // written as R, G and B divided by 255.
                if (_applyStrokeColor || _strokeColor!=_penColor)
                {
                    float r = (float)_penColor.R/255f;
                    float g = (float)_penColor.G/255f;
                    float b = (float)_penColor.B/255f;
                    _pathOperator.SetStrokeColor(r, g, b);
                    _strokeColor = _penColor;
                    _applyStrokeColor = false;
                }
                if (_applyStrokeWidth || _strokeWidth!=_penWidth)
                {
                    _pathOperator.SetLineWidth(_penWidth);
                    _strokeWidth = _penWidth;
                    _applyStrokeWidth = false;
                    // SetLinePattern receives the width, so a width change marks the dash for
                    // rewriting whenever the pen's style is not solid.
                    if (_pen.Style != DashStyle.Solid)
                        _applyStrokePattern = true;
                }
                if (_applyStrokeCap || _strokeCap != _penCap)
                {
                    _pathOperator.SetLineCap(_penCap);
                    _strokeCap = _penCap;
                    _applyStrokeCap = false;
                }
                if (_applyStrokeMiterLimit || _strokeMiterLimit != _penMiterLimit)
                {
                    _pathOperator.SetLineMiterLimit(_penMiterLimit);
                    _strokeMiterLimit = _penMiterLimit;
                    _applyStrokeMiterLimit = false;
                }
                if (_applyStrokeJoin || _strokeJoin != _penJoin)
                {
                    _pathOperator.SetLineJoin(_penJoin);
                    _strokeJoin = _penJoin;
                    _applyStrokeJoin = false;
                }
                if (_applyStrokePattern || _strokePattern != _penPattern)
                {
                    _pathOperator.SetLinePattern(_penPattern, _penWidth);
                    _strokePattern = _penPattern;
                    _applyStrokePattern = false;
                }
            }
            else
            {
                _strokeColor = null;
                _applyStrokeColor = false;
            }
        }
        #endregion

        #region Rectangle
        /// <summary>
        /// DrawRectangle, FillRectangle and ClipRectangle pass Stroke, Fill and Clip to the
        /// overload that takes a mode.
        /// </summary>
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
        /// Appends a closed four-corner path, returning early for zero or negative width or height.
        /// Between StartShape and EndShape the path is only appended and the mode argument is
        /// ignored. Otherwise the mode decides: Fill resolves an indirect brush against the path
        /// bounds, updates opacity and fill, and sets Fill only if a colour or pattern exists.
        /// Stroke updates opacity and stroke and sets Stroke only with a pen colour; FillStroke
        /// does both; Clip sets the clip flag alone. OutPath then writes the path.
        /// </summary>
        public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;

            FlushText();

            float x1 = x;
            float y1 = y;
            float x2 = x1 + width;
            float y2 = y1 + height;

            _pathOperator.MoveTo(x1, y1);
            _pathOperator.LineTo(x2, y1);
            _pathOperator.LineTo(x2, y2);
            _pathOperator.LineTo(x1, y2);
            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        // The indirect brush must be resolved before UpdateOpacity and UpdateFill,
                        // which read the brush values it sets.
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern!=null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    // Clip skips UpdateOpacity and UpdateFill, so clipping writes no colour or
                    // opacity.
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                // After a path is written, the text operator is told to rewrite its matrix before
                // the next text.
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region RoundRect
        /// <summary>
        /// The three wrappers pass Stroke, Fill and Clip to the overload that takes a mode.
        /// </summary>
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
        /// Draws a rectangle whose corners are quarter ellipses with radii ew/2 and eh/2. It starts
        /// where the top-left corner ends and runs clockwise in the y-down space: top edge,
        /// top-right, right edge, bottom-right, bottom edge, bottom-left, left edge, top-left. Zero
        /// radii are accepted; negative radii or an empty rectangle draw nothing. Painting follows
        /// the same mode switch as DrawRectangle.
        /// </summary>
        public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
        {
            if (width <= 0 || height <= 0 || ew < 0 || eh < 0)
                return;

            FlushText();
            float a = ew / 2;
            float b = eh / 2;
            float x2, y2, cx1, cy1, cx2, cy2, ex, ey;

            ex = x + a;
            ey = y;
            x2 = x + width - a;
            y2 = y;
            _pathOperator.MoveTo(ex, ey);
            _pathOperator.LineTo(x2, y2);

            float startAngle = 0;
            float endAngle = (float) Math.PI/2f;
            float sSin = (float) Math.Sin((double) startAngle);
            float sCos = (float) Math.Cos((double) startAngle);
            float eSin = (float) Math.Sin((double) endAngle);
            float eCos = (float) Math.Cos((double) endAngle);
            // For a quarter turn k = 4·(1 − cos 45°)/sin 45°/3 ≈ 0.5523. The first control point
            // is built from the end angle and the second from the start angle, with y negated, so
            // each corner is traced from its end angle back toward its start angle.
            float k = 4f*(float) (1 - Math.Cos((double) ((endAngle - startAngle)/2)))/
                      (float) Math.Sin((double) ((endAngle - startAngle)/2))/3;
            cx1 = a*(eCos + k*eSin);
            cy1 = -b*(eSin - k*eCos);
            cx2 = a*(sCos - k*sSin);
            cy2 = -b*(sSin + k*sCos);
            cx1 += x2;
            cy1 += y + b;
            cx2 += x2;
            cy2 += y + b;
            ex = x + width;
            ey = y + b;
            // Example with x = y = 0, width 100 and a = b = 10: the curve runs from (90,0) with
            // controls (95.52,0) and (100,4.48) to (100,10).
            _pathOperator.CurveTo(cx1, cy1, cx2, cy2, ex, ey);

            ex = x + width;
            ey = y + height - b;
            _pathOperator.LineTo(ex, ey);

            startAngle = (float) Math.PI*3/2f;
            endAngle = (float) Math.PI*2f;
            sSin = (float) Math.Sin((double) startAngle);
            sCos = (float) Math.Cos((double) startAngle);
            eSin = (float) Math.Sin((double) endAngle);
            eCos = (float) Math.Cos((double) endAngle);
            k = 4f*(float) (1 - Math.Cos((double) ((endAngle - startAngle)/2)))/
                (float) Math.Sin((double) ((endAngle - startAngle)/2))/3;
            cx1 = a*(eCos + k*eSin);
            cy1 = -b*(eSin - k*eCos);
            cx2 = a*(sCos - k*sSin);
            cy2 = -b*(sSin + k*sCos);
            cx1 += x + width - a;
            cy1 += y + height - b;
            cx2 += x + width - a;
            cy2 += y + height - b;
            ex = x + width - a;
            ey = y + height;
            // This corner is centred at (x + width − a, y + height − b) and runs from the right
            // edge down to the bottom edge.
            _pathOperator.CurveTo(cx1, cy1, cx2, cy2, ex, ey);

            x2 = x + a;
            y2 = y + height;
            _pathOperator.LineTo(x2, y2);

            startAngle = (float) Math.PI;
            endAngle = (float) Math.PI*3/2f;
            sSin = (float) Math.Sin((double) startAngle);
            sCos = (float) Math.Cos((double) startAngle);
            eSin = (float) Math.Sin((double) endAngle);
            eCos = (float) Math.Cos((double) endAngle);
            k = 4f*(float) (1 - Math.Cos((double) ((endAngle - startAngle)/2)))/
                (float) Math.Sin((double) ((endAngle - startAngle)/2))/3;
            cx1 = a*(eCos + k*eSin);
            cy1 = -b*(eSin - k*eCos);
            cx2 = a*(sCos - k*sSin);
            cy2 = -b*(sSin + k*sCos);
            cx1 += x + a;
            cy1 += y + height - b;
            cx2 += x + a;
            cy2 += y + height - b;
            ex = x;
            ey = y + height - b;
            // This corner is centred at (x + a, y + height − b) and runs from the bottom edge up
            // to the left edge.
            _pathOperator.CurveTo(cx1, cy1, cx2, cy2, ex, ey);

            x2 = x;
            y2 = y + b;
            _pathOperator.LineTo(x2, y2);

            startAngle = (float) Math.PI/2f;
            endAngle = (float) Math.PI;
            sSin = (float) Math.Sin((double) startAngle);
            sCos = (float) Math.Cos((double) startAngle);
            eSin = (float) Math.Sin((double) endAngle);
            eCos = (float) Math.Cos((double) endAngle);
            k = 4f*(float) (1 - Math.Cos((double) ((endAngle - startAngle)/2)))/
                (float) Math.Sin((double) ((endAngle - startAngle)/2))/3;
            cx1 = a*(eCos + k*eSin);
            cy1 = -b*(eSin - k*eCos);
            cx2 = a*(sCos - k*sSin);
            cy2 = -b*(sSin + k*sCos);
            cx1 += x + a;
            cy1 += y + b;
            cx2 += x + a;
            cy2 += y + b;
            ex = x + a;
            ey = y;
            // This corner is centred at (x + a, y + b) and ends at the path's start, so ClosePath
            // adds no visible segment.
            _pathOperator.CurveTo(cx1, cy1, cx2, cy2, ex, ey);

            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern !=null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Line
        /// <summary>
        /// Appends one segment and, outside a shape, strokes it. It takes no mode, and Stroke is
        /// not set when there is no pen colour.
        /// </summary>
        public void DrawLine(float x1, float y1, float x2, float y2)
        {
            FlushText();

            _pathOperator.MoveTo(x1, y1);
            _pathOperator.LineTo(x2, y2);

            if (!_shapeStarted)
            {
                UpdateOpacity();
                _semaphore.Select(_pathOperator);
                UpdateStroke();
                if (_strokeColor != null)
                    _pathOperator.Stroke = true;
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }

        /// <summary>
        /// Builds an open polyline through the points in order and strokes it as DrawLine does;
        /// points[0] is read directly, so at least one point is expected.
        /// </summary>
        public void DrawLines(PointCollection points)
        {
            FlushText();

            _pathOperator.MoveTo(points[0].X, points[0].Y);
            int count = points.Count;
            for (int i = 1; i < count; i++)
            {
                _pathOperator.LineTo(points[i].X, points[i].Y);
            }

            if (!_shapeStarted)
            {
                UpdateOpacity();
                _semaphore.Select(_pathOperator);
                UpdateStroke();
                if (_strokeColor != null)
                    _pathOperator.Stroke = true;
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Polygon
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

        /// <summary>
        /// Same path as DrawLines but closed with ClosePath and painted through the DrawRectangle
        /// mode switch, so it can also fill or clip.
        /// </summary>
        public void DrawPolygon(PointCollection points, PaintMode mode)
        {
            FlushText();

            _pathOperator.MoveTo(points[0].X, points[0].Y);
            int count = points.Count;
            for (int i = 1; i < count; i++)
            {
                _pathOperator.LineTo(points[i].X, points[i].Y);
            }
            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern !=null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Ellipse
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

        /// <summary>
        /// Approximates the ellipse inscribed in the box with four cubic curves of 90 degrees each,
        /// starting at angle 0 on the right-hand point; in the y-down space, angle 90 is the bottom
        /// point. Each curve's inner control points lie along the tangents at its ends, at ratio
        /// times the radii. The loop can handle any sweep, but here it runs from 0 to 360, so it
        /// never takes the shorter last step.
        /// </summary>
        public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;

            FlushText();

            float w = width/2;
            float h = height/2;
            float centerX = x + w;
            float centerY = y + h;
            float angleStart;
            float angleEnd;
            float ratio, sSin, sCos, eSin, eCos;
            float x1, y1, bx1, by1, bx2, by2, x2, y2;
            angleStart = 0;
            angleEnd = 360;
            bool first = true;
            while (angleStart < angleEnd)
            {
                if (angleEnd - angleStart < 90)
                {
                    x1 = angleStart;
                    x2 = angleEnd;
                }
                else
                {
                    x1 = angleStart;
                    x2 = x1 + 90;
                }
                x1 = (float) (x1*Math.PI/180);
                x2 = (float) (x2*Math.PI/180);
                sSin = (float) Math.Sin((double) x1);
                sCos = (float) Math.Cos((double) x1);
                eSin = (float) Math.Sin((double) x2);
                eCos = (float) Math.Cos((double) x2);
                // ratio is 4·(1 − cos(θ/2))/sin(θ/2)/3 for a sweep θ; for 90 degrees it is about
                // 0.5523.
                ratio = 4f*(float) (1 - Math.Cos((double) ((x2 - x1)/2)))/
                        (float) Math.Sin((double) ((x2 - x1)/2))/3;
                x1 = w*sCos + centerX;
                y1 = h*sSin + centerY;
                // Example: box 0,0,100,60 gives w 50, h 30 and centre (50,30); the first curve
                // runs from (100,30) with controls (100,46.57) and (77.61,60) to (50,60).
                bx1 = w*(sCos - ratio*sSin) + centerX;
                by1 = h*(sSin + ratio*sCos) + centerY;
                bx2 = w*(eCos + ratio*eSin) + centerX;
                by2 = h*(eSin - ratio*eCos) + centerY;
                x2 = w*eCos + centerX;
                y2 = h*eSin + centerY;
                if (first)
                {
                    first = false;
                    _pathOperator.MoveTo(x1, y1);
                }
                _pathOperator.CurveTo(bx1, by1, bx2, by2, x2, y2);
                angleStart += 90;
            }
            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Arc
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
        /// Angles are in degrees. endAngle is raised by 360 until it is not below startAngle, so
        /// 300 to 30 becomes 300 to 390, a 90-degree sweep; equal angles draw nothing but still
        /// flush text. The sweep is cut into 90-degree curves plus a shorter last one, e.g. 135
        /// degrees gives 90 then 45. Stroke draws only the arc. The other modes start at the
        /// centre, line to the arc's start and close the path in their branch, giving a wedge to
        /// fill or clip.
        /// </summary>
        public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;

            FlushText();

            while (endAngle < startAngle)
                endAngle += 360;
            if (startAngle == endAngle)
                return;
            float w = width/2;
            float h = height/2;
            float centerX = x + w;
            float centerY = y + h;
            if (mode != PaintMode.Stroke)
            {
                _pathOperator.MoveTo(centerX, centerY);
            }
            float start, end;
            float ratio, sSin, sCos, eSin, eCos;
            float x1, y1, bx1, by1, bx2, by2, x2, y2;
            bool first = true;
            while (startAngle < endAngle)
            {
                if (endAngle - startAngle < 90)
                {
                    start = startAngle;
                    end = endAngle;
                }
                else
                {
                    start = startAngle;
                    end = start + 90;
                }
                start = (float) (start*Math.PI/180);
                end = (float) (end*Math.PI/180);
                sSin = (float) Math.Sin((double) start);
                sCos = (float) Math.Cos((double) start);
                eSin = (float) Math.Sin((double) end);
                eCos = (float) Math.Cos((double) end);
                ratio = 4f*(float) (1 - Math.Cos((double) ((end - start)/2)))/
                        (float) Math.Sin((double) ((end - start)/2))/3;
                x1 = w*sCos + centerX;
                y1 = h*sSin + centerY;
                bx1 = w*(sCos - ratio*sSin) + centerX;
                by1 = h*(sSin + ratio*sCos) + centerY;
                bx2 = w*(eCos + ratio*eSin) + centerX;
                by2 = h*(eSin - ratio*eCos) + centerY;
                x2 = w*eCos + centerX;
                y2 = h*eSin + centerY;
                if (first)
                {
                    first = false;
                    // Only in Stroke mode is the arc start a new subpath; the other modes already
                    // began at the centre, so a line joins it to the arc.
                    if (mode == PaintMode.Stroke)
                    {
                        _pathOperator.MoveTo(x1, y1);
                    }
                    else
                    {
                        _pathOperator.LineTo(x1, y1);
                    }
                }
                _pathOperator.CurveTo(bx1, by1, bx2, by2, x2, y2);
                startAngle += 90;
            }

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        // Closing after the arc joins its end back to the centre, completing the
                        // wedge.
                        _pathOperator.ClosePath();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        _pathOperator.ClosePath();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.ClosePath();
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Pie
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

        /// <summary>
        /// Works like DrawArc, but every mode, Stroke included, starts at the centre, lines to the
        /// arc start and closes back, so a stroked pie also shows both radii.
        /// </summary>
        public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;

            FlushText();

            while (endAngle < startAngle)
                endAngle += 360;
            if (startAngle == endAngle)
                return;
            float w = width/2;
            float h = height/2;
            float centerX = x + w;
            float centerY = y + h;
            _pathOperator.MoveTo(centerX, centerY);
            float start, end;
            float ratio, sSin, sCos, eSin, eCos;
            float x1, y1, bx1, by1, bx2, by2, x2, y2;
            bool first = true;
            while (startAngle < endAngle)
            {
                if (endAngle - startAngle < 90)
                {
                    start = startAngle;
                    end = endAngle;
                }
                else
                {
                    start = startAngle;
                    end = start + 90;
                }
                start = (float) (start*Math.PI/180);
                end = (float) (end*Math.PI/180);
                sSin = (float) Math.Sin((double) start);
                sCos = (float) Math.Cos((double) start);
                eSin = (float) Math.Sin((double) end);
                eCos = (float) Math.Cos((double) end);
                ratio = 4f*(float) (1 - Math.Cos((double) ((end - start)/2)))/
                        (float) Math.Sin((double) ((end - start)/2))/3;
                x1 = w*sCos + centerX;
                y1 = h*sSin + centerY;
                bx1 = w*(sCos - ratio*sSin) + centerX;
                by1 = h*(sSin + ratio*sCos) + centerY;
                bx2 = w*(eCos + ratio*eSin) + centerX;
                by2 = h*(eSin - ratio*eCos) + centerY;
                x2 = w*eCos + centerX;
                y2 = h*eSin + centerY;
                if (first)
                {
                    first = false;
                    _pathOperator.LineTo(x1, y1);
                }
                _pathOperator.CurveTo(bx1, by1, bx2, by2, x2, y2);
                startAngle += 90;
            }
            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Chord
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

        /// <summary>
        /// Works like DrawArc without the centre: the arc starts with MoveTo, and ClosePath joins
        /// its two ends with a straight line in every mode.
        /// </summary>
        public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;

            FlushText();

            while (endAngle < startAngle)
                endAngle += 360;
            if (startAngle == endAngle)
                return;
            float w = width/2;
            float h = height/2;
            float centerX = x + w;
            float centerY = y + h;
            float start, end;
            float ratio, sSin, sCos, eSin, eCos;
            float x1, y1, bx1, by1, bx2, by2, x2, y2;
            bool first = true;
            while (startAngle < endAngle)
            {
                if (endAngle - startAngle < 90)
                {
                    start = startAngle;
                    end = endAngle;
                }
                else
                {
                    start = startAngle;
                    end = start + 90;
                }
                start = (float) (start*Math.PI/180);
                end = (float) (end*Math.PI/180);
                sSin = (float) Math.Sin((double) start);
                sCos = (float) Math.Cos((double) start);
                eSin = (float) Math.Sin((double) end);
                eCos = (float) Math.Cos((double) end);
                ratio = 4f*(float) (1 - Math.Cos((double) ((end - start)/2)))/
                        (float) Math.Sin((double) ((end - start)/2))/3;
                x1 = w*sCos + centerX;
                y1 = h*sSin + centerY;
                bx1 = w*(sCos - ratio*sSin) + centerX;
                by1 = h*(sSin + ratio*sCos) + centerY;
                bx2 = w*(eCos + ratio*eSin) + centerX;
                by2 = h*(eSin - ratio*eCos) + centerY;
                x2 = w*eCos + centerX;
                y2 = h*eSin + centerY;
                if (first)
                {
                    first = false;
                    _pathOperator.MoveTo(x1, y1);
                }
                _pathOperator.CurveTo(bx1, by1, bx2, by2, x2, y2);
                startAngle += 90;
            }
            _pathOperator.ClosePath();

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Curve
        /// <summary>
        /// Strokes an open curve through all the points with one cubic between each pair of
        /// neighbours, so n points give n − 1 curves; at least three points are expected. Each
        /// control point moves away from a point by tension times half the span between that
        /// point's neighbours. The first curve treats the first point as its own previous
        /// neighbour, and the last curve treats the last point as its own next neighbour.
        /// </summary>
        public void DrawCurve(PointCollection points, float tension)
        {
            FlushText();

            float x0, y0, x1, y1, x2, y2, x3, y3;

            x0 = points[0].X;
            y0 = points[0].Y;
            x1 = points[1].X;
            y1 = points[1].Y;
            x2 = points[2].X;
            y2 = points[2].Y;
            float x, y, x4, y4;
            // Example with tension 0.5 and points (0,0), (10,0), (20,10): the first curve has
            // controls (2.5,0) and (5,−2.5) and ends at (10,0).
            x = x0 + (tension*((x1 - x0)/2));
            y = y0 + (tension*((y1 - y0)/2));
            x4 = x1 - (tension*((x2 - x0)/2));
            y4 = y1 - (tension*((y2 - y0)/2));
            _pathOperator.MoveTo(x0, y0);
            _pathOperator.CurveTo(x, y, x4, y4, x1, y1);
            int count = points.Count;
            // count is lowered by 2 so the loop covers only the middle curves from points[1] to
            // points[count − 2]; it is restored afterwards for the last curve. With three points
            // the loop does not run.
            count -= 2;
            for (int i = 1; i < count; i++)
            {
                x0 = points[i - 1].X;
                y0 = points[i - 1].Y;
                x1 = points[i].X;
                y1 = points[i].Y;

                x2 = points[i + 1].X;
                y2 = points[i + 1].Y;

                x3 = points[i + 2].X;
                y3 = points[i + 2].Y;
                x = x1 + (tension*((x2 - x0)/2));
                y = y1 + (tension*((y2 - y0)/2));
                x4 = x2 - (tension*((x3 - x1)/2));
                y4 = y2 - (tension*((y3 - y1)/2));
                _pathOperator.CurveTo(x, y, x4, y4, x2, y2);
            }

            count += 2;

            x1 = points[count - 3].X;
            y1 = points[count - 3].Y;
            x2 = points[count - 2].X;
            y2 = points[count - 2].Y;
            x3 = points[count - 1].X;
            y3 = points[count - 1].Y;
            x = x2 + (tension*((x3 - x1)/2));
            y = y2 + (tension*((y3 - y1)/2));
            x4 = x3 - (tension*((x3 - x2)/2));
            y4 = y3 - (tension*((y3 - y2)/2));
            _pathOperator.CurveTo(x, y, x4, y4, x3, y3);

            if (!_shapeStarted)
            {
                UpdateOpacity();
                _semaphore.Select(_pathOperator);
                UpdateStroke();
                if (_strokeColor != null)
                    _pathOperator.Stroke = true;
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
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

        /// <summary>
        /// Draws one cubic from each point to the next, wrapping at the end, so n points give n
        /// curves and the last one ends at points[0]; at least two points are expected. Painting
        /// uses the shared mode switch, and no ClosePath is appended.
        /// </summary>
        public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
        {
            FlushText();
            float x0, y0, x1, y1, x2, y2, x3, y3, x, y, x4, y4;
            int count = points.Count;
            for (int i = 0; i < count; i++)
            {
                if (i == 0)
                {
                    x0 = points[count - 1].X;
                    y0 = points[count - 1].Y;
                }
                else
                {
                    x0 = points[i - 1].X;
                    y0 = points[i - 1].Y;
                }
                x1 = points[i].X;
                y1 = points[i].Y;

                int n2 = i + 1;
                int n3 = i + 2;
                // n3 wraps first and is then overridden when n2 wraps, because the point after
                // index 0 is index 1. For three points, the curve from index 2 takes index 1 as
                // previous, index 0 as end and index 1 as next.
                if (n3 >= count)
                    n3 = 0;
                if (n2 >= count)
                {
                    n2 = 0;
                    n3 = 1;
                }
                x2 = points[n2].X;
                y2 = points[n2].Y;

                x3 = points[n3].X;
                y3 = points[n3].Y;
                x = x1 + (tension*((x2 - x0)/2));
                y = y1 + (tension*((y2 - y0)/2));
                x4 = x2 - (tension*((x3 - x1)/2));
                y4 = y2 - (tension*((y3 - y1)/2));
                if (i == 0)
                {
                    _pathOperator.MoveTo(x1, y1);
                }
                _pathOperator.CurveTo(x, y, x4, y4, x2, y2);
            }

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Bezier
        /// <summary>
        /// Strokes one cubic from (x1,y1) with controls (x2,y2) and (x3,y3) to (x4,y4).
        /// </summary>
        public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
        {
            FlushText();

            _pathOperator.MoveTo(x1, y1);
            _pathOperator.CurveTo(x2, y2, x3, y3, x4, y4);

            if (!_shapeStarted)
            {
                UpdateOpacity();
                _semaphore.Select(_pathOperator);
                UpdateStroke();
                if (_strokeColor != null)
                    _pathOperator.Stroke = true;
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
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
        /// points[0] is the start, and each following group of three is control, control and end.
        /// Points that do not fill a whole group are skipped: 7 points give two curves, while 6
        /// give one and leave the last two unused. No ClosePath is appended in any mode.
        /// </summary>
        public void DrawBeziers(PointCollection points, PaintMode mode)
        {
            FlushText();
            int count = points.Count;
            float x1 = points[0].X;
            float y1 = points[0].Y;
            _pathOperator.MoveTo(x1, y1);
            // Lowering count by 2 lets i < count hold only while i + 2 is still a valid index.
            count -= 2;
            float x2, y2, bx, by, x3, y3;
            for (int i = 1; i < count; i += 3)
            {
                x2 = points[i].X;
                y2 = points[i].Y;
                bx = points[i + 1].X;
                by = points[i + 1].Y;
                x3 = points[i + 2].X;
                y3 = points[i + 2].Y;
                _pathOperator.CurveTo(x2, y2, bx, by, x3, y3);
            }

            if (!_shapeStarted)
            {
                switch (mode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
            }
        }
        #endregion

        #region Shape
        /// <summary>
        /// Opens a composite path. After this, MoveTo, LineTo, CurveTo, ClosePath and the shape
        /// drawing methods only append segments, and EndShape paints the whole path once with this
        /// mode. A call while a shape is already open is ignored, so the first mode is kept.
        /// </summary>
        public void StartShape(PaintMode mode)
        {
            if (!_shapeStarted)
            {
                FlushText();
                _shapeStarted = true;
                _shapePaintMode = mode;
            }
        }

        /// <summary>
        /// Outside a StartShape/EndShape pair, this method and the three after it do nothing.
        /// </summary>
        public void MoveTo(float x, float y)
        {
            if (_shapeStarted)
            {
                _pathOperator.MoveTo(x, y);
            }
        }

        public void LineTo(float x, float y)
        {
            if (_shapeStarted)
            {
                _pathOperator.LineTo(x, y);
            }
        }

        public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
        {
            if (_shapeStarted)
            {
                _pathOperator.CurveTo(x1, y1, x2, y2, x3, y3);
            }
        }

        public void ClosePath()
        {
            if (_shapeStarted)
            {
                _pathOperator.ClosePath();
            }
        }

        /// <summary>
        /// Paints the gathered path with the mode given to StartShape, using the same branches as
        /// the single shapes, then closes the shape so later drawing paints at once. Without an
        /// open shape it does nothing.
        /// </summary>
        public void EndShape()
        {
            if (_shapeStarted)
            {
                switch (_shapePaintMode)
                {
                    case PaintMode.Fill:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        break;
                    case PaintMode.Stroke:
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateStroke();
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.FillStroke:
                        if (_indirectBrush != null)
                        {
                            BoundIndirectBrush(_pathOperator.Path.GetBounds());
                        }
                        UpdateOpacity();
                        _semaphore.Select(_pathOperator);
                        UpdateFill(Graphics.Target.Path);
                        UpdateStroke();
                        if (_fillColor != null || _fillPattern != null)
                            _pathOperator.Fill = true;
                        if (_strokeColor != null)
                            _pathOperator.Stroke = true;
                        break;
                    case PaintMode.Clip:
                        _semaphore.Select(_pathOperator);
                        _pathOperator.Clip = true;
                        break;
                }
                _pathOperator.OutPath();
                _semaphore.Select(null);
                _textOperator.ForseApplyMatrix();
                _shapeStarted = false;
            }
        }
        #endregion

        #region Image
        /// <summary>
        /// Draws the image inside its own save and restore at x, y with the given size, each
        /// clamped to at least 0.5, so a width of 0 or −3 is drawn as 0.5.
        /// </summary>
        public void DrawImage(Obmevel.Sparkle.Graphics.Image image, float x, float y, float width, float height)
        {
            FlushText();
            _semaphore.Select(_stateOperator);
            _stateOperator.Save();
            
            Image pdfImage =
                _page.GetImage(image);

            // If the pen or brush is not fully opaque, opacity 1 is written first so the image is
            // not faded, and the requested values are then put back. After the restore, the stream
            // is back at the earlier opacity while the cache says 1, so the next UpdateOpacity
            // sees a difference and writes the opacity again.
            if (_penOpacity != 1f || _brushOpacity != 1f)
            {
                float penOpacity = _penOpacity;
                float brushOpacity = _brushOpacity;
                _penOpacity = 1f;
                _brushOpacity = 1f;
                UpdateOpacity();
                _penOpacity = penOpacity;
                _brushOpacity = brushOpacity;
            }

            if (width < .5f) width = .5f;
            if (height < .5f) height = .5f;

            _semaphore.Select(_imageOperator);
            _imageOperator.SetPosition(x, y);
            _imageOperator.SetSize(width, height);
            _imageOperator.OutImage(pdfImage);

            _semaphore.Select(_stateOperator);
            _stateOperator.Restore();
            _semaphore.Select(null);
            _textOperator.ForseApplyMatrix();
        }
        #endregion

        /// <summary>
        /// Writes any pending text, then clears font, brush and pen through their setters and
        /// selects no operator. It runs once; later calls do nothing.
        /// </summary>
        public void Flush()
        {
            if (!_flushed)
            {
                FlushText();
                Font = null;
                Brush = null;
                Pen = null;
                _semaphore.Select(null);
                _flushed = true;
            }
        }

        /// <summary>
        /// Snapshot pushed by SaveState and SaveClip and applied by PopState; the constructor's
        /// opacities of 1 are overwritten by PushState.
        /// </summary>
        private class State
        {
            private Obmevel.Sparkle.Graphics.Font _font;
            private Brush _brush;
            private Pen _pen;
            private Matrix _matrix;
            private float _charSpacing;
            private float _fillOpacity;
            private float _strokeOpacity;
            private bool _alternateFill;

            public State()
            {
                _fillOpacity = 1f;
                _strokeOpacity = 1f;
            }

            public Obmevel.Sparkle.Graphics.Font Font
            {
                get { return _font; }
                set { _font = value; }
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

            public float FillOpacity
            {
                get { return _fillOpacity; }
                set { _fillOpacity = value; }
            }

            public float StrokeOpacity
            {
                get { return _strokeOpacity; }
                set { _strokeOpacity = value; }
            }

            public bool AlternateFill
            {
                get { return _alternateFill; }
                set { _alternateFill = value; }
            }
        }

        /// <summary>
        /// Holds the pending text run: its top-left X and Y, its width and its characters, plus the
        /// Flushing flag that guards FlushText. The buffer is created with 250.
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
            public CharBuffer Buffer
            {
                get { return _cb; }
            }

            /// <summary>
            /// Clearing Flushing here ends the guard that FlushText set, so the next flush can run.
            /// </summary>
            public void Reset()
            {
                _x = 0;
                _y = 0;
                _width = 0;
                _flushing = false;
                _cb.Clear();
            }
        }
    }
}
