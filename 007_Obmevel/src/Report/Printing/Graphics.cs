/*
 * Renders drawing calls onto a System.Windows Canvas tree, turning each primitive into a native
 * Path, TextBlock or Image element on the current canvas. Transforms and clips are never applied
 * to single shapes: each opens a nested child Canvas carrying a RenderTransform or Clip, so
 * everything drawn afterwards inherits it. A stack records which canvas to return to. SaveState
 * and SaveClip push a full snapshot of font, brush, pen, matrix, spacing and fill rule, transforms
 * and path clips push a bare canvas marker, and a restore unwinds markers down to the latest
 * snapshot. Shape calls paint at once or, between StartShape and EndShape, add to one shared path.
 * Fonts are parsed once and cached with the font source used by text elements.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using System.Collections.Generic;

using Obmevel.Graphics;

using Font = Obmevel.Graphics.Font;
using Brush = Obmevel.Graphics.Brush;
using Pen = Obmevel.Graphics.Pen;
using Matrix = Obmevel.Graphics.Matrix;
using Path = Obmevel.Graphics.Path;
using Rectangle = Obmevel.Graphics.Rectangle;
using Image = Obmevel.Graphics.Image;
using PointCollection = Obmevel.Graphics.PointCollection;
using TTFFont = Obmevel.TTF.Font;

namespace Obmevel.Report.Printing
{
    /// <summary>
    /// Implements IGraphics by building a retained element tree rather than painting pixels. Every
    /// draw call adds an element to _canvas, and _canvas is swapped for a new nested child canvas
    /// whenever a transform or clip must affect later drawing only.
    /// </summary>
    internal class Graphics : IGraphics
    {
        /// <summary>
        /// The canvas that receives new elements. It starts as the canvas passed to the constructor
        /// and is replaced by nested children as transforms and clips are applied; PopState puts
        /// back a saved one.
        /// </summary>
        private Canvas                                                    _canvas;
        /// <summary>
        /// Running product of every transform applied so far, kept only so Transformation can
        /// report it and FullState can save it. Rendering does not use it: the on-screen effect
        /// comes from the RenderTransform of each nested canvas.
        /// </summary>
        private Matrix                                                    _matrix;
        /// <summary>
        /// Saved canvases, newest on top. FullState entries come from SaveState and SaveClip;
        /// BasicState entries come from Transform and ClipPath when they have to nest a new canvas.
        /// </summary>
        private Stack<State>                                              _states;
        /// <summary>
        /// True only right after PushState has created an empty child canvas with no transform or
        /// clip yet. Transform and ClipPath then configure that canvas instead of nesting another
        /// one; any drawing, transform or clip sets it back to false, so later transforms never
        /// overwrite a RenderTransform that earlier content already depends on.
        /// </summary>
        private bool                                                      _freshState;
        private Font                                                      _font;
        private Brush                                                     _brush;
        /// <summary>
        /// Set to the same object as _brush when that brush is an IndirectBrush. Such a brush
        /// cannot be used as is and is bound to the bounds of each filled shape or string first.
        /// </summary>
        private IndirectBrush                                             _indirectBrush;
        private Pen                                                       _pen;
        /// <summary>
        /// The open path. It is non-null while a primitive builds its outline, and also between
        /// StartShape and EndShape, when primitives add to it instead of painting on their own.
        /// </summary>
        private Path                                                      _path;
        /// <summary>
        /// Paint mode of the open path, fixed by whichever call created it; calls that only add to
        /// an open path do not change it.
        /// </summary>
        private PaintMode                                                 _paintMode;
        /// <summary>
        /// Every distinct parsed font, used by GetFont to find an already loaded font with the same
        /// name.
        /// </summary>
        private List<TTFFont>                                             _fonts;
        /// <summary>
        /// Maps a report Font object to its parsed TrueType font, so the font stream is parsed only
        /// the first time that Font object is set.
        /// </summary>
        private Dictionary<Font, TTFFont>                                 _fontHash;
        /// <summary>
        /// Font source for each parsed font, looked up by DrawString when it builds text elements.
        /// </summary>
        private Dictionary<TTFFont, FontSource>                           _fontSourceHash;
        private TTFFont                                                   _ttFont;
        private float                                                     _fontSize;
        /// <summary>
        /// Ascent, descent and height are scaled by the font size in the Font setter, so they are
        /// in drawing units: a per-unit ascent of 0.9 at size 10 is stored as 9.
        /// </summary>
        private float                                                     _fontAscent;
        private float                                                     _fontDescent;
        private float                                                     _fontHeight;
        /// <summary>
        /// Built on first read of FontMetrics and cleared whenever a new font is set, so it always
        /// reflects the metrics at the time of that read.
        /// </summary>
        private FontMetrics                                               _fm;
        /// <summary>
        /// Only records whether a hyperlink is open; no link element is created for it.
        /// </summary>
        private bool                                                      _hyperlinkStarted;
        private float                                                     _charSpacing;
        private bool                                                      _alternateFill;


        /// <summary>
        /// The canvas passed in becomes the root of the tree. Because _freshState starts false, the
        /// opening Transform pushes a BasicState for the root and nests a child canvas scaled by
        /// 1.333 in both axes, so all drawing lands inside that scaled child. _matrix is then
        /// reset, so Transformation reports identity even though that scale is in effect, and a
        /// full restore can still unwind back to the root canvas.
        /// </summary>
        public Graphics(Canvas canvas)
        {
            _canvas       = canvas;
            _matrix       = new Matrix();
            _states       = new Stack<State>();
            _fonts        = new List<TTFFont>(25);
            _fontHash     = new Dictionary<Font, TTFFont>(25);
            _fontSourceHash = new Dictionary<TTFFont, FontSource>(25);
			_alternateFill = true;
            Transform(new Matrix((float)1.333, 0, 0, (float)1.333, 0, 0));
            _matrix.Reset();
        }
        
        /// <summary>
        /// Setting a different font parses or fetches its TrueType form and recomputes the
        /// size-scaled metrics. Setting null clears only _ttFont, which makes CharWidth return 0
        /// and DrawString draw nothing; the metric fields keep their previous values.
        /// </summary>
        public Font Font
        {
            get
            {
                return _font;
            }
            set
            {
                if (_font != value)
                {
                    _font = value;
                    if (_font != null)
                    {
                        // _font has already been assigned here, which GetFont relies on when it
                        // stores the parsed font back on _font.
                        _ttFont        = GetFont(_font);
                        _fontSize      = _font.Size;
                        _fontAscent    = _fontSize * _ttFont.Ascent;
                        _fontDescent   = _fontSize * _ttFont.Descent;
                        _fontHeight    = _fontSize * _ttFont.Height;
                        _fm = null;
                    }
                    else
                    {
                        _ttFont = null;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the parsed form of a font in three steps: a cache hit on the Font object, then a
        /// parse of its stream followed by a search of _fonts for a font with the same name, and
        /// finally registration of the new font. Only the last step adds entries to the caches and
        /// the font-source table.
        /// </summary>
        private TTFFont GetFont(Font font)
        {
            // try to find font in the font cache
            if (_fontHash.ContainsKey(font))
            {
                return (TTFFont)_fontHash[font];
            }

            // this is a new font, so parse it
            TTFFont newTTFFont = new TTFFont(font.Stream);
            string name = newTTFFont.Name;

            // make sure this font is not stored more than once
            foreach (TTFFont ttFont in _fonts)
            {
                // Two Font objects with equal names share one parsed font, so only one font source
                // exists per name; the freshly parsed copy is discarded.
                if (name == ttFont.Name)
                {
                    return ttFont;
                }
            }

            // remember the new font
            _fonts.Add(newTTFFont);
            // Uses _font rather than the parameter; the only caller, the Font setter, has already
            // made them the same object.
            _font.TTFont = newTTFFont;
            _fontHash.Add(font, newTTFFont);
            // The font source is built from the same stream the TrueType parser read, and
            // DrawString needs this entry for every font it draws with.
            _fontSourceHash.Add(newTTFFont, new FontSource(font.Stream));

            return newTTFFont;
        }

        /// <summary>
        /// Holds the fill and text brush. An IndirectBrush is also kept in _indirectBrush, so
        /// drawing code can tell it must be bound to a shape's bounds before it is turned into a
        /// native brush.
        /// </summary>
        public Brush Brush
        {
            get
            {
                return _brush;
            }
            set
            {
                if (_brush != value)
                {
                    _indirectBrush = null;
                    _brush = value;
                    if (_brush != null && _brush is IndirectBrush)
                    {
                        _indirectBrush = (IndirectBrush)_brush;
                    }
                }
            }
        }

        /// <summary>
        /// Binds the current indirect brush to a bounding box. An empty box, with width or height
        /// zero or less, gives null, which callers treat as nothing to paint.
        /// </summary>
        private Brush BoundIndirectBrush(Rectangle rectangle)
        {
            if (rectangle.Width <= 0 || rectangle.Height <= 0)
            {
                return null;
            }
            
            return _indirectBrush.Bound(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
        }
        
        public Pen Pen
        {
            get
            {
                return _pen;
            }
            set
            {
                if (_pen != value)
                {
                    _pen = value;
                }
            }
        }

        /// <summary>
        /// Created lazily from the current size-scaled ascent, descent and height and reused until
        /// the font changes.
        /// </summary>
        public FontMetrics FontMetrics
        {
            get
            {
                if (_fm == null)
                {
                    _fm = new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
                }
                return _fm;
            }
        }
        
        /// <summary>
        /// Returns a copy, so callers cannot change the matrix that FullState snapshots are taken
        /// from.
        /// </summary>
        public Matrix Transformation
        {
            get
            {
                return _matrix.Clone();
            }
        }
        
        public bool HyperlinkStarted
        {
            get
            {
                return _hyperlinkStarted;
            }
        }

        /// <summary>
        /// Extra advance added after every character by CharWidth. Any non-zero value makes
        /// DrawString place characters one at a time.
        /// </summary>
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
                    _charSpacing = value;
                }
            }
        }

        /// <summary>
        /// True selects the alternate (even-odd) fill rule for filled and clipped paths, false the
        /// winding rule; it is read when a path is painted, not when it is started.
        /// </summary>
        public bool AlternateFill
        {
            get
            {
                return _alternateFill;
            }
            set
            {
                _alternateFill = value;
            }
        }

        /// <summary>
        /// Starts a saved state that can be undone with RestoreClip or RestoreState. The clip
        /// rectangle is set on the new child canvas in that canvas's own coordinates, so it sits
        /// under whatever transforms enclose it.
        /// </summary>
        public void SaveClip(float x, float y, float width, float height)
        {
            PushState();
 			RectangleGeometry rectangle = new RectangleGeometry();
			rectangle.Rect = new Rect(x, y, width, height);
			_canvas.Clip = rectangle;
 			// Marking the canvas as used makes the next Transform nest a deeper canvas. Otherwise
 			// the transform would become the RenderTransform of this canvas and move its clip
 			// along with the content.
 			_freshState = false;
        }

        /// <summary>
        /// Same unwinding as RestoreState: it pops back to the last full snapshot, so clips and
        /// transforms applied after that snapshot are undone as well.
        /// </summary>
        public void RestoreClip()
        {
            if (_states.Count > 0)
            {
                PopState();
            }
        }

        public void SaveState()
        {
            PushState();
        }
        
        /// <summary>
        /// With an empty stack there is nothing to undo and the call does nothing.
        /// </summary>
        public void RestoreState()
        {
            if (_states.Count > 0)
            {
                PopState();
            }
        }
        
        /// <summary>
        /// Snapshots all drawing attributes together with the current canvas, then moves drawing
        /// into a new empty child canvas. _freshState tells the next Transform or ClipPath that
        /// this child is still free to configure. The matrix is cloned because later transforms
        /// change _matrix in place.
        /// </summary>
        private void PushState()
        {
            _freshState = true;
            FullState newState     = new FullState();
            newState.Canvas        = _canvas;
            newState.Font          = _font;
            newState.Brush         = _brush;
            newState.Pen           = _pen;
            newState.Matrix        = _matrix.Clone();
            newState.CharSpacing   = _charSpacing;
            newState.AlternateFill = _alternateFill;
            _states.Push(newState);
            Canvas newCanvas = new Canvas();
            _canvas.Children.Add(newCanvas);
            _canvas = newCanvas;
        }

        /// <summary>
        /// Pops entries until a FullState is found. Each BasicState passed on the way only returns
        /// to its parent canvas, undoing one nested transform or clip. The FullState then restores
        /// the attributes, font, brush and pen through their setters, so font metrics and the
        /// indirect brush are rebuilt. Child canvases stay in the tree with everything drawn into
        /// them; new drawing simply goes to the outer canvas. If no FullState is left, every entry
        /// is popped and drawing returns to the root canvas.
        /// </summary>
        private void PopState()
        {
            while (_states.Count > 0)
            {
                State state = (State)_states.Pop();

                _canvas      = state.Canvas;
                _freshState  = false;

                //
                // full state
                //
                if (state.Type == StateType.Full)
                {
                    FullState fullState = (FullState)state;
                    Font        = fullState.Font;
                    Brush       = fullState.Brush;
                    Pen         = fullState.Pen;
                    // The saved matrix is a clone taken in PushState, so it can be taken back
                    // directly.
                    _matrix     = fullState.Matrix;
                    _charSpacing   = fullState.CharSpacing;
                    _alternateFill = fullState.AlternateFill;
                    return;
                }
            }
        }
        
        /// <summary>
        /// Turns the open path into a native Path element and styles it. A fill uses the current
        /// brush, or the indirect brush bound to the path bounds; if that binding gives null the
        /// shape is left unfilled. A stroke uses the pen colour, and every other pen property is
        /// set only when it differs from the native default (thickness 1, solid, flat caps, miter
        /// join, miter limit 10), so default pens add no extra properties.
        /// </summary>
        private void DrawPath(bool fill, bool stroke)
        {
            System.Windows.Shapes.Path dpath = _path.ToNative();
            // The element is added before styling; properties set afterwards still apply, because
            // it is the same object the canvas holds.
            _canvas.Children.Add(dpath);
            _freshState = false;
            Brush brush = _brush;
            if (fill)
            {
                if (_indirectBrush != null)
                {
                    brush = BoundIndirectBrush(_path.GetBounds());
                }

                if (brush != null)
                {
                    dpath.Fill = brush.ToNative();
                }
            }
            if (stroke && _pen != null)
            {
                dpath.Stroke                = new SolidColorBrush(_pen.Color.ToNative());
                if (_pen.Width != 1)
                {
                    dpath.StrokeThickness   = _pen.Width;
                }
                if (_pen.Style != DashStyle.Solid)
                {
                    // The pattern comes from DashStylePattern for the pen and is copied value by
                    // value into the native double collection.
                    float[] dash = DashStylePattern.GetPattern(_pen);
                    DoubleCollection pattern = new DoubleCollection();
                    for (int i = 0, n = dash.Length; i < n; i++)
                        pattern.Add((double)dash[i]);
                    dpath.StrokeDashArray   = pattern;
                }
                if (_pen.Cap != LineCap.Flat)
                {
                    switch (_pen.Cap)
                    {
                        case LineCap.Round:
                            dpath.StrokeStartLineCap = PenLineCap.Round;
                            dpath.StrokeEndLineCap   = PenLineCap.Round;
                            // Dash ends get the same cap as the line ends only when the pen is
                            // dashed; solid lines have no dash ends.
                            if (_pen.Style != DashStyle.Solid)
                            {
                                dpath.StrokeDashCap  = PenLineCap.Round;
                            }
                            break;
                        case LineCap.Square:
                            dpath.StrokeStartLineCap = PenLineCap.Square;
                            dpath.StrokeEndLineCap   = PenLineCap.Square;
                            if (_pen.Style != DashStyle.Solid)
                            {
                                dpath.StrokeDashCap  = PenLineCap.Square;
                            }
                            break;
                    }
                }
                if (_pen.Join != LineJoin.Miter)
                {
                    switch (_pen.Join)
                    {
                        case LineJoin.Bevel:
                            dpath.StrokeLineJoin = PenLineJoin.Bevel;
                            break;
                        case LineJoin.Round:
                            dpath.StrokeLineJoin = PenLineJoin.Round;
                            break;
                    }
                }
                if (_pen.MiterLimit != 10)
                {
                    dpath.StrokeMiterLimit      = _pen.MiterLimit;
                }
            }
        }
        
        /// <summary>
        /// Clips later drawing to the open path by setting it as the Clip of a canvas. A fresh
        /// canvas from PushState is reused. Otherwise a BasicState is pushed and a new child
        /// nested, so drawing already on the current canvas stays unclipped and the clip lasts
        /// until the next restore.
        /// </summary>
        private void ClipPath()
        {
 			if (_freshState)
            {
                _freshState = false;
            }
            else
            {
                BasicState newState    = new BasicState();
                newState.Canvas        = _canvas;
                _states.Push(newState);
                Canvas newCanvas = new Canvas();
                _canvas.Children.Add(newCanvas);
                _canvas = newCanvas;
            }
			// The clip geometry is in the coordinates of this canvas, inside every enclosing
			// transform, so it lines up with shapes drawn at the same coordinates.
			_canvas.Clip = _path.GetGeometry();
        }
		
        /// <summary>
        /// Prepends the matrix to the running _matrix and applies it on screen through a canvas
        /// RenderTransform. Each canvas holds one transform only, so every call after the first
        /// nests a new child whose transform composes with its parents'. Two calls to Translate(10,
        /// 0) therefore give two nested canvases, each moved 10 units, and a total shift of 20.
        /// </summary>
        public void Transform(Matrix matrix)
        {
            _matrix.Multiply(matrix, MatrixOrder.Prepend);
            if (_freshState)
            {
                _freshState = false;
            }
            else
            {
                BasicState newState = new BasicState();
                newState.Canvas     = _canvas;
                _states.Push(newState);
                Canvas newCanvas    = new Canvas();
                _canvas.Children.Add(newCanvas);
                _canvas             = newCanvas;
            }
            MatrixTransform transform  = new MatrixTransform();
            // Only the new matrix is set here, not the running product, because the enclosing
            // canvases already supply the earlier transforms.
            transform.Matrix           = matrix.ToNative();
			_canvas.RenderTransform    = transform;
        }
        
        /// <summary>
        /// Each helper builds its matrix from identity and hands it to Transform, so the effect is
        /// relative to the current transformation.
        /// </summary>
        public void Translate(float offsetX, float offsetY)
        {
            Matrix matrix       = new Matrix();
            matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);
            Transform(matrix);
        }
        
        /// <summary>
        /// Rotation is about the given centre point, in the same degree or radian units
        /// Matrix.RotateAt expects.
        /// </summary>
        public void Rotate(float centerX, float centerY, float angle)
        {
            Matrix matrix       = new Matrix();
            matrix.RotateAt(angle, new Obmevel.Graphics.Point(centerX, centerY), MatrixOrder.Prepend);
            Transform(matrix);
        }
        
        public void Scale(float scaleX, float scaleY)
        {
            Matrix matrix       = new Matrix();
            matrix.Scale(scaleX, scaleY, MatrixOrder.Prepend);
            Transform(matrix);
        }
        
        public void Shear(float shearX, float shearY)
        {
            Matrix matrix       = new Matrix();
            matrix.Shear(shearX, shearY, MatrixOrder.Prepend);
            Transform(matrix);
        }
        
        public void Skew(float skewX, float skewY)
        {
            Matrix matrix       = new Matrix();
            matrix.Skew(skewX, skewY, MatrixOrder.Prepend);
            Transform(matrix);
        }

        /// <summary>
        /// Both overloads only raise the flag; the target is not stored.
        /// </summary>
        public void StartHyperlink(string reference)
        {
            _hyperlinkStarted = true;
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
        /// Empty: no link region is added to the output.
        /// </summary>
        public void HyperlinkArea(float x, float y, float width, float height)
        {
        }
        
        /// <summary>
        /// Width of one character in drawing units: the glyph width is divided by 1000 and scaled
        /// by the font size, then the character spacing is added. Example: glyph width 500 at size
        /// 12 with spacing 1 gives 12 * 500 / 1000 + 1 = 7. With no font the result is 0.
        /// </summary>
        public float CharWidth(char ch)
        {
            if (_ttFont != null)
            {
                return _fontSize * _ttFont.GlyphWidth(ch) / 1000 + _charSpacing;
            }
            return 0;
        }
        
        /// <summary>
        /// Sums CharWidth over the text, so spacing is counted once per character, the last one
        /// included. Control characters below the space are measured as spaces. Example: glyph
        /// widths 500 and 600 at size 10 with spacing 0 give 5 + 6 = 11.
        /// </summary>
        public float StringWidth(string text)
        {
            float width = (float)0.0;
            for (int i = 0, n = text.Length; i < n; i++)
            {
                char ch = text[i];
                if (ch < ' ')
                    ch = ' ';
                width += CharWidth(ch);
            }
            return width;
        }
        
        /// <summary>
        /// Adds text elements at the given point, which becomes the top-left of the text element.
        /// Nothing is drawn without a font or a brush, or when an indirect brush cannot be bound.
        /// Zero spacing gives a single element for the whole string; any other spacing gives one
        /// element per character, so the layout follows CharWidth.
        /// </summary>
        public void DrawString(float x, float y, string text)
        {
            if (_ttFont == null)
                return;
            if (_brush == null)
                return;
            float stringWidth = StringWidth(text);

            //
            // hyperlink area
            //
            if (_hyperlinkStarted)
            {
                // Negative spacing makes the measured width shorter than the glyphs; subtracting
                // one spacing adds its size back. Example: width 20 with spacing -1 gives a link
                // width of 21.
                if (_charSpacing < 0)
                {
                    stringWidth -= _charSpacing;
                }
 				HyperlinkArea(x, y, stringWidth, _fontHeight);
            }

            //
            // draw unicode text
            //
            Brush brush = _brush;
            if (_indirectBrush != null)
            {
                // The indirect brush is bound to the text box, the measured width by the font
                // height starting at the drawing point.
                brush = BoundIndirectBrush(new Rectangle(x, y, stringWidth, _fontHeight));
                if (brush == null)
                    return;
            }
            if (_charSpacing == 0)
            {
                TextBlock dtext = new TextBlock();
                dtext.Text = text;
                dtext.FontSize = _fontSize;
                // This lookup needs _ttFont to have been registered by GetFont; that holds for
                // every font returned there, including one found by name.
                dtext.FontSource = _fontSourceHash[_ttFont];
                if (_ttFont.Descriptor.FontFamily != null)
                {
                    dtext.FontFamily = new FontFamily(_ttFont.Descriptor.FontFamily);
                }
                else
                {
                    // Used when the font descriptor names no family.
                    dtext.FontFamily = new FontFamily("Arial");
                }
                dtext.SetValue(Canvas.LeftProperty, (double)x);
                dtext.SetValue(Canvas.TopProperty, (double)y);
                _canvas.Children.Add(dtext);
                // One native brush is made per text element; the foreground is set after the
                // element has been added.
                dtext.Foreground = brush.ToNative();
            }
            else 
            {
                FontSource fontSource = _fontSourceHash[_ttFont];
                FontFamily fontFamily;
                if (_ttFont.Descriptor.FontFamily != null)
                {
                    fontFamily = new FontFamily(_ttFont.Descriptor.FontFamily);
                }
                else
                {
                    fontFamily = new FontFamily("Arial");
                }
                // Each character becomes its own element at the current x, and x then advances by
                // CharWidth, spacing included. Control characters are placed as they are here,
                // though StringWidth measures them as spaces. Example: at x = 0 with advances 5
                // and 6, characters land at 0 and 5.
                foreach (char ch in text)
                {
                    TextBlock dtext = new TextBlock();
                    dtext.Text = ch.ToString();
                    dtext.FontSize = _fontSize;
                    dtext.FontSource = fontSource;
                    dtext.FontFamily = fontFamily;
                    dtext.SetValue(Canvas.LeftProperty, (double)x);
                    dtext.SetValue(Canvas.TopProperty, (double)y);
                    _canvas.Children.Add(dtext);
                    dtext.Foreground = brush.ToNative();
                    x += CharWidth(ch);
                }
            }
			// The canvas now holds content, so a later Transform must nest a new canvas rather
			// than move this text.
			_freshState = false;
		}
        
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
        /// Adds the rectangle as a closed four-point subpath, clockwise on screen starting at the
        /// top-left. Zero or negative sizes draw nothing, even inside an open shape. If no shape is
        /// open, the path is created and painted here with the given mode and then dropped; inside
        /// StartShape and EndShape it only adds to the shared path, and the mode argument is
        /// ignored.
        /// </summary>
        public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
        {
			if (width <= 0 || height <= 0)
				return;
            // The same pattern runs through every primitive: makePath records whether this call
            // owns the path, and only the owner fills, strokes or clips it and clears _path.
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float x1 = x;
            float y1 = y;
            // Example: x 10, y 20, width 30, height 5 give corners (10,20), (40,20), (40,25) and
            // (10,25).
            float x2 = x1 + width;
            float y2 = y1 + height;

            _path.MoveTo(x1, y1);
            _path.LineTo(x2, y1);
            _path.LineTo(x2, y2);
            _path.LineTo(x1, y2);
            _path.ClosePath();

            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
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
        /// Builds a rounded rectangle from four straight edges and four quarter-ellipse corners,
        /// each a single cubic Bezier. ew and eh are the full width and height of a corner ellipse,
        /// so ew2 and eh2 are its radii. A zero corner size makes each curve collapse to a point,
        /// leaving a plain rectangle. Negative corner sizes and empty boxes draw nothing.
        /// </summary>
        public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
        {
			if (width <= 0 || height <= 0 || ew < 0 || eh < 0)
				return;
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float ew2 = ew / 2;
            float eh2 = eh / 2;

            // Points 1 to 8 are where the straight edges meet the corners, going clockwise on
            // screen: both ends of the top edge, then the right, bottom and left edges. Example: x
            // 0, y 0, width 100, height 50, ew 20, eh 10 give (10,0), (90,0), (100,5), (100,45),
            // (90,50), (10,50), (0,45) and (0,5).
            float x1  = x + ew2, y1 = y;
            float x2  = x + width - ew2, y2 = y;
            float x3  = x + width, y3 = y + eh2;
            float x4  = x + width, y4 = y + height - eh2;
            float x5  = x + width - ew2, y5 = y + height;
            float x6  = x + ew2, y6 = y + height;
            float x7  = x, y7 = y + height - eh2;
            float x8  = x, y8 = y + eh2;

            float startRad = 0 * (float)(Math.PI / 180);
            float arcRad   = 90 * (float)(Math.PI / 180);
            float sinStart = (float)Math.Sin(startRad);
            float cosStart = (float)Math.Cos(startRad);
            float sinArc   = (float)Math.Sin(arcRad);
            float cosArc   = (float)Math.Cos(arcRad);
            // Bezier handle length for the arc as a fraction of the radius, 4/3 times (1 -
            // cos(a/2)) / sin(a/2). For the 90 degree corners used here it is about 0.5523, the
            // usual factor for a quarter circle.
            float radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
            // Handles of the top-right corner, relative to its centre (x2, y3), with y negated to
            // suit the downward y axis. With the example numbers the first handle is (90 + 0.5523
            // * 10, 0) = (95.52, 0), on the top edge, and the second is (100, 5 - 0.5523 * 5) =
            // (100, 2.24), on the right edge, so the curve leaves and meets both edges
            // tangentially.
            float xa       = ew2 * (cosArc + radius * sinArc);
            float ya       = -eh2 * (sinArc - radius * cosArc);
            float xb       = ew2 * (cosStart - radius * sinStart);
            float yb       = -eh2 * (sinStart + radius * cosStart);
            xa += x2;
            ya += y3;
            xb += x2;
            yb += y3;

            // Bottom-right corner, centred at (x5, y4), with handles from the 270 to 360 degree
            // arc.
            startRad = 270 * (float)(Math.PI / 180);
            arcRad   = 360 * (float)(Math.PI / 180);
            sinStart = (float)Math.Sin(startRad);
            cosStart = (float)Math.Cos(startRad);
            sinArc   = (float)Math.Sin(arcRad);
            cosArc   = (float)Math.Cos(arcRad);
            radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
            float xd = ew2 * (cosArc + radius * sinArc);
            float yd = -eh2 * (sinArc - radius * cosArc);
            float xe = ew2 * (cosStart - radius * sinStart);
            float ye = -eh2 * (sinStart + radius * cosStart);
            xd += x5;
            yd += y4;
            xe += x5;
            ye += y4;

            // Bottom-left corner, centred at (x6, y7), with handles from the 180 to 270 degree
            // arc.
            startRad = 180 * (float)(Math.PI / 180);
            arcRad   = 270 * (float)(Math.PI / 180);
            sinStart = (float)Math.Sin(startRad);
            cosStart = (float)Math.Cos(startRad);
            sinArc   = (float)Math.Sin(arcRad);
            cosArc   = (float)Math.Cos(arcRad);
            radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
            float xf = ew2 * (cosArc + radius * sinArc);
            float yf = -eh2 * (sinArc - radius * cosArc);
            float xg = ew2 * (cosStart - radius * sinStart);
            float yg = -eh2 * (sinStart + radius * cosStart);
            xf += x6;
            yf += y7;
            xg += x6;
            yg += y7;

            // Top-left corner, centred at (x1, y8), with handles from the 90 to 180 degree arc.
            startRad = 90 * (float)(Math.PI / 180);
            arcRad   = 180 * (float)(Math.PI / 180);
            sinStart = (float)Math.Sin(startRad);
            cosStart = (float)Math.Cos(startRad);
            sinArc   = (float)Math.Sin(arcRad);
            cosArc   = (float)Math.Cos(arcRad);
            radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
            float xh = ew2 * (cosArc + radius * sinArc);
            float yh = -eh2 * (sinArc - radius * cosArc);
            float xi = ew2 * (cosStart - radius * sinStart);
            float yi = -eh2 * (sinStart + radius * cosStart);
            xh += x1;
            yh += y8;
            xi += x1;
            yi += y8;

            // The outline starts at the end of the top-left corner and finishes with that corner's
            // curve back to the start point, before the path is closed.
            _path.MoveTo(x1, y1);
            _path.LineTo(x2, y2);
            _path.CurveTo(xa, ya, xb, yb, x3, y3);
            _path.LineTo(x4, y4);
            _path.CurveTo(xd, yd, xe, ye, x5, y5);
            _path.LineTo(x6, y6);
            _path.CurveTo(xf, yf, xg, yg, x7, y7);
            _path.LineTo(x8, y8);
            _path.CurveTo(xh, yh, xi, yi, x1, y1);
            _path.ClosePath();

            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
        }
        
        /// <summary>
        /// Always a stroke. Inside an open shape it adds a separate two-point subpath, which is
        /// then painted with the shape's mode.
        /// </summary>
        public void DrawLine(float x1, float y1, float x2, float y2)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = PaintMode.Stroke;
                makePath = true;
            }
            _path.MoveTo(x1, y1);
            _path.LineTo(x2, y2);
            if (makePath)
            {
                DrawPath(false, true);
                _path = null;
            }
        }
        
        /// <summary>
        /// Strokes an open polyline through the points in order; at least one point is needed, and
        /// a single point gives only a move. Here i holds the count and n is the running index,
        /// starting at the second point.
        /// </summary>
        public void DrawLines(PointCollection points)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = PaintMode.Stroke;
                makePath = true;
            }
            _path.MoveTo(points[0].X, points[0].Y);
            for (int i = points.Count, n = 1; n < i; ++n)
            {
                _path.LineTo(points[n].X, points[n].Y);
            }
            if (makePath)
            {
                DrawPath(false, true);
                _path = null;
            }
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

        /// <summary>
        /// Same as DrawLines but the subpath is closed back to the first point, so it can be filled
        /// or used as a clip as well as stroked.
        /// </summary>
        public void DrawPolygon(PointCollection points, PaintMode mode)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            _path.MoveTo(points[0].X, points[0].Y);
            for (int i = points.Count, n = 1; n < i; ++n)
            {
                _path.LineTo(points[n].X, points[n].Y);
            }
            _path.ClosePath();
            if (makePath)
            {
 				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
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

        /// <summary>
        /// Builds a full ellipse inside the box from four 90 degree Bezier arcs around the centre.
        /// Angle 0 is the rightmost point, and as the angle grows the points move downward on
        /// screen because y adds ry * sin. Example for the first arc: start (cx + rx, cy), handles
        /// (cx + rx, cy + 0.5523 * ry) and (cx + 0.5523 * rx, cy + ry), end (cx, cy + ry).
        /// </summary>
        public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
        {
			if (width <= 0 || height <= 0)
				return;
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float rx = width / 2, ry = height / 2;
            float cx = x + rx, cy = y + ry;
            float startAngle = 0, endAngle = 360;
            float startRad, arcRad;
            bool move = true;
            // draw ellipse through bezier arcs
            while (startAngle < endAngle)
            {
                // A span shorter than 90 degrees is drawn in one last arc from the current angle
                // to the end; for a full ellipse every arc is exactly 90 degrees.
                if (endAngle - startAngle < 90)
                {
                    startRad = startAngle;
                    arcRad   = endAngle;
                }
                else
                {
                    startRad = startAngle;
                    arcRad   = startRad + 90;
                }
                startRad = (float)(startRad * Math.PI/180);
                arcRad   = (float)(arcRad   * Math.PI/180);
                float sinStart = (float)Math.Sin(startRad);
                float cosStart = (float)Math.Cos(startRad);
                float sinArc   = (float)Math.Sin(arcRad);
                float cosArc   = (float)Math.Cos(arcRad);
                float radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                    /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
                // Each arc has a start point, two handles along the tangents at its ends, and an
                // end point, all scaled by the radii and shifted to the centre.
                float s1x = rx * cosStart + cx;
                float s1y = ry * sinStart + cy;
                float a1x = rx * (cosStart - radius * sinStart) + cx;
                float a1y = ry * (sinStart + radius * cosStart)  + cy;
                float a2x = rx * (cosArc + radius * sinArc) + cx;
                float a2y = ry * (sinArc - radius * cosArc) + cy;
                float e1x = rx * cosArc + cx;
                float e1y = ry * sinArc + cy;
                // Only the first arc starts with a move; each later arc continues from where the
                // previous one ended.
                if (move)
                {
                    move = false;
                    _path.MoveTo(s1x, s1y);
                }
                _path.CurveTo(a1x, a1y, a2x, a2y, e1x, e1y);
                startAngle += 90;
            }
            _path.ClosePath();
            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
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
        /// Draws part of an ellipse between two angles in degrees, 0 at the right and growing
        /// clockwise on screen. When end is below start, 360 is added until it is not, so start 300
        /// and end 30 sweep 300 to 390; equal angles or an empty box draw nothing. Stroke mode
        /// gives an open arc. Fill and clip modes start at the centre and draw a line to the arc,
        /// giving a wedge that can be filled.
        /// </summary>
        public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;
            while (endAngle < startAngle)
            {
                endAngle += 360;
            }
            if (startAngle == endAngle)
            {
                return;
            }
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float rx = width / 2, ry = height / 2;
            float cx = x + rx, cy = y + ry;
            if (mode != PaintMode.Stroke)
            {
                _path.MoveTo(cx, cy);
            }
            float startRad, arcRad;
            bool move = true;
            // draw ellipse through bezier arcs
            while (startAngle < endAngle)
            {
                // The sweep is cut into 90 degree pieces with a shorter last piece. Example: 30 to
                // 200 gives 30 to 120, then 120 to 200 (80 degrees, under 90).
                if (endAngle - startAngle < 90)
                {
                    startRad = startAngle;
                    arcRad   = endAngle;
                }
                else
                {
                    startRad = startAngle;
                    arcRad   = startRad + 90;
                }
                startRad = (float)(startRad * Math.PI/180);
                arcRad   = (float)(arcRad   * Math.PI/180);
                float sinStart = (float)Math.Sin(startRad);
                float cosStart = (float)Math.Cos(startRad);
                float sinArc   = (float)Math.Sin(arcRad);
                float cosArc   = (float)Math.Cos(arcRad);
                float radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                    /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
                float s1x = rx * cosStart + cx;
                float s1y = ry * sinStart + cy;
                float a1x = rx * (cosStart - radius * sinStart) + cx;
                float a1y = ry * (sinStart + radius * cosStart)  + cy;
                float a2x = rx * (cosArc + radius * sinArc) + cx;
                float a2y = ry * (sinArc - radius * cosArc) + cy;
                float e1x = rx * cosArc + cx;
                float e1y = ry * sinArc + cy;
                if (move)
                {
                    move = false;
                    if (mode == PaintMode.Stroke)
                    {
                        _path.MoveTo(s1x, s1y);
                    }
                    else
                    {
                        _path.LineTo(s1x, s1y);
                    }
                }
                _path.CurveTo(a1x, a1y, a2x, a2y, e1x, e1y);
                startAngle += 90;
            }
            if (makePath)
            {
                // Only a path created here and painted as a fill or clip is closed, which joins
                // the arc end back to the centre.
                if (_paintMode != PaintMode.Stroke)
                {
                    _path.ClosePath();
                }
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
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

        /// <summary>
        /// Always starts at the centre, draws a line to the arc start, then the arc, and closes
        /// back to the centre, so even a stroke shows the two radii. Angles are handled as in
        /// DrawArc: end is raised by 360 until it reaches start, and equal angles draw nothing.
        /// </summary>
        public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;
            while (endAngle < startAngle)
            {
                endAngle += 360;
            }
            if (startAngle == endAngle)
            {
                return;
            }
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float rx = width / 2, ry = height / 2;
            float cx = x + rx, cy = y + ry;
            _path.MoveTo(cx, cy);
            float startRad, arcRad;
            bool move = true;
            // draw ellipse through bezier arcs
            while (startAngle < endAngle)
            {
                if (endAngle - startAngle < 90)
                {
                    startRad = startAngle;
                    arcRad   = endAngle;
                }
                else
                {
                    startRad = startAngle;
                    arcRad   = startRad + 90;
                }
                startRad = (float)(startRad * Math.PI/180);
                arcRad   = (float)(arcRad   * Math.PI/180);
                float sinStart = (float)Math.Sin(startRad);
                float cosStart = (float)Math.Cos(startRad);
                float sinArc   = (float)Math.Sin(arcRad);
                float cosArc   = (float)Math.Cos(arcRad);
                float radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                    /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
                float s1x = rx * cosStart + cx;
                float s1y = ry * sinStart + cy;
                float a1x = rx * (cosStart - radius * sinStart) + cx;
                float a1y = ry * (sinStart + radius * cosStart)  + cy;
                float a2x = rx * (cosArc + radius * sinArc) + cx;
                float a2y = ry * (sinArc - radius * cosArc) + cy;
                float e1x = rx * cosArc + cx;
                float e1y = ry * sinArc + cy;
                if (move)
                {
                    move = false;
                    _path.LineTo(s1x, s1y);
                }
                _path.CurveTo(a1x, a1y, a2x, a2y, e1x, e1y);
                startAngle += 90;
            }
            _path.ClosePath();
            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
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

        /// <summary>
        /// Draws the arc alone and closes it, so the straight chord from the arc end to its start
        /// completes the outline. Angles are handled as in DrawArc.
        /// </summary>
        public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
        {
            if (width <= 0 || height <= 0)
                return;
            while (endAngle < startAngle)
            {
                endAngle += 360;
            }
            if (startAngle == endAngle)
            {
                return;
            }
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float rx = width / 2, ry = height / 2;
            float cx = x + rx, cy = y + ry;
            float startRad, arcRad;
            bool move = true;
            // draw ellipse through bezier arcs
            while (startAngle < endAngle)
            {
                if (endAngle - startAngle < 90)
                {
                    startRad = startAngle;
                    arcRad   = endAngle;
                }
                else
                {
                    startRad = startAngle;
                    arcRad   = startRad + 90;
                }
                startRad = (float)(startRad * Math.PI/180);
                arcRad   = (float)(arcRad   * Math.PI/180);
                float sinStart = (float)Math.Sin(startRad);
                float cosStart = (float)Math.Cos(startRad);
                float sinArc   = (float)Math.Sin(arcRad);
                float cosArc   = (float)Math.Cos(arcRad);
                float radius   = 4 * (float)(1 - Math.Cos((arcRad - startRad) / 2)) 
                    /*tan(midRad)*/ / (float)Math.Sin((arcRad - startRad) / 2) / 3;
                float s1x = rx * cosStart + cx;
                float s1y = ry * sinStart + cy;
                float a1x = rx * (cosStart - radius * sinStart) + cx;
                float a1y = ry * (sinStart + radius * cosStart)  + cy;
                float a2x = rx * (cosArc + radius * sinArc) + cx;
                float a2y = ry * (sinArc - radius * cosArc) + cy;
                float e1x = rx * cosArc + cx;
                float e1y = ry * sinArc + cy;
                if (move)
                {
                    move = false;
                    _path.MoveTo(s1x, s1y);
                }
                _path.CurveTo(a1x, a1y, a2x, a2y, e1x, e1y);
                startAngle += 90;
            }
            _path.ClosePath();
            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
        }
        
        /// <summary>
        /// Strokes an open curve through all points, one cubic Bezier between each pair of
        /// neighbours, with handles set by tension: each handle is a tension-scaled half of the
        /// line joining that point's neighbours. At least three points are needed. Tension 0 puts
        /// every handle on its own point, giving a straight polyline.
        /// </summary>
        public void DrawCurve(PointCollection points, float tension)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = PaintMode.Stroke;
                makePath = true;
            }
            float x1 = points[0].X;
            float y1 = points[0].Y;
            float x2 = points[1].X;
            float y2 = points[1].Y;
            float x3 = points[2].X;
            float y3 = points[2].Y;
            float x4, y4;
            // The first segment, point 0 to point 1, has no point before it, so its first handle
            // uses half the step to point 1 instead of a neighbour difference.
            float x5 = x1 + tension * ((x2 - x1) / 2);
            float y5 = y1 + tension * ((y2 - y1) / 2);
            float x6 = x2 - tension * ((x3 - x1) / 2);
            float y6 = y2 - tension * ((y3 - y1) / 2);
            _path.MoveTo(x1, y1);
            _path.CurveTo(x5, y5, x6, y6, x2, y2);
            // The loop covers the inner segments, from point i to i + 1 for i = 1 up to count - 3.
            // With 4 points it runs once, for point 1 to point 2; with 3 points it does not run.
            int n = points.Count - 2; 
            for (int i = 1; i < n; i++)
            {
                x1 = points[i-1].X;
                y1 = points[i-1].Y;
                x2 = points[i].X;
                y2 = points[i].Y;
                x3 = points[i+1].X;
                y3 = points[i+1].Y;
                x4 = points[i+2].X;
                y4 = points[i+2].Y;
                x5 = x2 + tension * ((x3 - x1) / 2);
                y5 = y2 + tension * ((y3 - y1) / 2);
                x6 = x3 - tension * ((x4 - x2) / 2);
                y6 = y3 - tension * ((y4 - y2) / 2);
                _path.CurveTo(x5, y5, x6, y6, x3, y3);
            }
            // n goes back to the count, and the last segment runs from point n - 2 to point n - 1.
            // Its final handle uses half the last step because there is no point after the end.
            // With 3 points the whole curve is the first segment plus this one.
            n += 2;
            x2 = points[n-3].X;
            y2 = points[n-3].Y;
            x3 = points[n-2].X;
            y3 = points[n-2].Y;
            x4 = points[n-1].X;
            y4 = points[n-1].Y;
            x5 = x3 + tension * ((x4 - x2) / 2);
            y5 = y3 + tension * ((y4 - y2) / 2);
            x6 = x4 - tension * ((x4 - x3) / 2);
            y6 = y4 - tension * ((y4 - y3) / 2);
            _path.CurveTo(x5, y5, x6, y6, x4, y4);
            if (makePath)
            {
                DrawPath(false, true);
                _path = null;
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
        /// Builds a closed curve: one Bezier from every point to the next, wrapping from the last
        /// point back to the first. The neighbours used for the handles wrap around the ends too,
        /// so the curve has no corner where it meets its start. No ClosePath is added, because the
        /// final segment already ends at the first point.
        /// </summary>
        public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            {
                float x1, y1, x2, y2, x3, y3, x4, y4, x5, y5, x6, y6;
                int n = points.Count;
                for (int i = 0; i < n; i++)
                {
                    // For the first point the previous neighbour is the last point.
                    if (i == 0)
                    {
                        x1 = points[n-1].X;
                        y1 = points[n-1].Y;
                    }
                    else
                    {
                        x1 = points[i-1].X;
                        y1 = points[i-1].Y;
                    }
                    x2 = points[i].X;
                    y2 = points[i].Y;
                    int j = i + 1;
                    int k = i + 2;
                    // Index wrap for the two points ahead: at i = n - 2 the second point ahead
                    // wraps to 0, and at i = n - 1 the next point is 0 and the one after it is 1.
                    // Example with 4 points: i = 2 uses 1, 2, 3, 0 and i = 3 uses 2, 3, 0, 1.
                    if (k >= n)
                    {
                        k = 0;
                    }
                    if (j >= n)
                    {
                        j = 0;
                        k = 1;
                    }
                    x3 = points[j].X;
                    y3 = points[j].Y;
                    x4 = points[k].X;
                    y4 = points[k].Y;
                    x5 = x2 + tension * ((x3 - x1) / 2);
                    y5 = y2 + tension * ((y3 - y1) / 2);
                    x6 = x3 - tension * ((x4 - x2) / 2);
                    y6 = y3 - tension * ((y4 - y2) / 2);
                    if (i == 0)
                    {
                        _path.MoveTo(x2, y2);
                    }
                    _path.CurveTo(x5, y5, x6, y6, x3, y3);
                }
            }
            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
        }
        
        /// <summary>
        /// A single cubic Bezier from the first point to the last, using the middle two points as
        /// handles, always stroked.
        /// </summary>
        public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
        {
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = PaintMode.Stroke;
                makePath = true;
            }
            _path.MoveTo(x1, y1);
            _path.CurveTo(x2, y2, x3, y3, x4, y4);
            if (makePath)
            {
                DrawPath(false, true);
                _path = null;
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
        /// The first point starts the path and each following group of three points (two handles
        /// and an end point) adds one Bezier, continuing from the previous end. Points that do not
        /// make a full group are skipped: with 7 points the groups start at 1 and 4, and with 6
        /// points points 4 and 5 go unused. The path is not closed.
        /// </summary>
        public void DrawBeziers(PointCollection points, PaintMode mode)
        {
            int n = points.Count;
            bool makePath = false;
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
                makePath = true;
            }
            float xa, ya, x1, y1, x2, y2, x3, y3;
            xa = points[0].X;
            ya = points[0].Y;
            _path.MoveTo(xa, ya);
            // Lowering the bound by 2 lets the loop run only while i + 2 is still a valid index.
            n -= 2;
            for (int i = 1; i < n; i += 3)
            {
                x1 = points[i].X;
                y1 = points[i].Y;
                x2 = points[i+1].X;
                y2 = points[i+1].Y;
                x3 = points[i+2].X;
                y3 = points[i+2].Y;
                _path.CurveTo(x1, y1, x2, y2, x3, y3);
            }
            if (makePath)
            {
                //
                // set fill mode before fill or clip
                //
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
                //
                // draw or clip
                //
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
        }
 
        /// <summary>
        /// Opens a composite shape: later primitive calls add subpaths to it instead of painting,
        /// until EndShape. If a shape is already open the call does nothing and the first mode is
        /// kept.
        /// </summary>
        public void StartShape(PaintMode mode)
        {
            if (_path == null)
            {
                _path = new Path();
                _paintMode = mode;
            }
        }

        /// <summary>
        /// Path-building calls do nothing unless a shape is open.
        /// </summary>
        public void MoveTo(float x, float y)
        {
            if (_path != null)
            {
                _path.MoveTo(x, y);
            }
        }
 
        public void LineTo(float x, float y)
        {
            if (_path != null)
            {
                _path.LineTo(x, y);
            }
        }
        
        public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
        {
            if (_path != null)
            {
                _path.CurveTo(x1, y1, x2, y2, x3, y3);
            }
        }
        
        public void ClosePath()
        {
            if (_path != null)
            {
                _path.ClosePath();
            }
        }

        /// <summary>
        /// Paints the open shape once with the mode from StartShape and the current fill rule, then
        /// closes it; without an open shape it does nothing.
        /// </summary>
        public void EndShape()
        {
            if (_path != null)
            {
				//
				// set fill mode before fill or clip
				//
				if (_alternateFill) _path.Mode = Path.FillMode.Alternate; 
                else _path.Mode = Path.FillMode.Winding;
				//
				// draw or clip
				//
                switch (_paintMode)
                {
                    case PaintMode.Fill:
                        DrawPath(true, false);
                        break;
                    case PaintMode.Stroke:
                        DrawPath(false, true);
                        break;
                    case PaintMode.FillStroke:
                        DrawPath(true, true);
                        break;
                    case PaintMode.Clip:
                        ClipPath();
                        break;
                }
                _path = null;
            }
        }
        
        /// <summary>
        /// Decodes the image stream into a bitmap and adds an image element sized to the given box
        /// with its top-left at x, y. The element's default stretch fits the bitmap to that box.
        /// </summary>
        public void DrawImage(Image image, float x, float y, float width, float height)
        {
            BitmapImage bitmapImage = new BitmapImage();
            bitmapImage.SetSource(image.Stream);
            System.Windows.Controls.Image img = new System.Windows.Controls.Image();
            img.Source = bitmapImage;
            img.SetValue(Canvas.LeftProperty, (double)x);
            img.SetValue(Canvas.TopProperty, (double)y);
            img.Width = (double)width;
            img.Height = (double)height;
            _canvas.Children.Add(img);
			// Content now sits on this canvas, so a later Transform nests a new canvas instead of
			// moving the image.
			_freshState = false;
		}
        
        /// <summary>
        /// Clears font, brush and pen, then unwinds the state stack to the last full snapshot,
        /// whose attributes are restored. If none is left, everything is popped, the constructor's
        /// scaled canvas included, and drawing returns to the root canvas.
        /// </summary>
        public void Flush()
        {
            Font   = null;
            Brush  = null;
            Pen    = null;
            PopState();
        }
        
        //
        // State
        //
        private enum StateType
        {
            /// <summary>
            /// Full entries come from SaveState and SaveClip and end a restore; Basic entries come
            /// from nested transforms and clips and are passed over.
            /// </summary>
            Full,
            Basic
        }
            
        /// <summary>
        /// A stack entry; every kind remembers the canvas that was current before a nested one
        /// replaced it.
        /// </summary>
        private abstract class State
        {
            protected Canvas _canvas;

            public abstract StateType Type { get; }

            public Canvas Canvas
            {
                get { return _canvas; }
                set { _canvas = value; }
            }
        }
 
        // FullState
        private class FullState : State
        {
            /// <summary>
            /// The attributes a FullState restores. The matrix is a clone taken when the state was
            /// pushed, so later changes to the live matrix do not reach it.
            /// </summary>
            private Font   	_font;
            private Brush   _brush;
            private Pen     _pen;
            private Matrix _matrix;
            private float	_charSpacing;
            private bool	_alternateFill;
            
            //
            // State abstract override
            //
            public override StateType Type
            {
                get
                {
                    return StateType.Full;
                }
            }

            //
            // Attributes
            //
            public Font Font
            {
                get
                {
                    return _font;
                }
                set
                {
                    _font = value;
                }
            }

            public Brush Brush
            {
                get
                {
                    return _brush;
                }
                set
                {
                    _brush = value;
                }
            }

            public Pen Pen
            {
                get
                {
                    return _pen;
                }
                set
                {
                    _pen = value;
                }
            }

            public Matrix Matrix
            {
                get
                {
                    return _matrix;
                }
                set
                {
                    _matrix = value;
                }
            }

            public float CharSpacing
            {
                get
                {
                    return _charSpacing;
                }
                set
                {
                    _charSpacing = value;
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
                    _alternateFill = value;
                }
            }
        } // FullState

        // BasicState
        private class BasicState : State
        {
            /// <summary>
            /// Carries only the canvas to return to, which is all a nested transform or clip needs
            /// to undo.
            /// </summary>
            public override StateType Type
            {
                get
                {
                    return StateType.Basic;
                }
            }
        } // BasicState
    } // Graphics
}
