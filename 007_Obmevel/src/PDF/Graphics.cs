/*
 * Turns drawing calls into content for one PDF page: text, paths, images, clip regions, transforms
 * and link annotations. Most paint settings are kept twice: once as values derived from the
 * current Font, Brush and Pen, and once as the values last written to the stream. Each Update
 * method writes only what differs, or what an apply flag marks as dirty. DrawString collects text
 * on one line into a TextState run. FlushText writes that run, and nearly every other call runs
 * FlushText first so buffered text keeps the settings it was drawn with. Each write selects one of
 * four operators on _semaphore and deselects it with Select(null) afterwards. SaveState and
 * SaveClip push a State snapshot that RestoreState and RestoreClip pop, and unmatched restores are
 * ignored.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security;

using d = System.Drawing;
using Obmevel.Graphics;
using Obmevel.PDF.Atoms;
using Rectangle = Obmevel.Graphics.Rectangle;
using Obmevel.PDF.Operators;
using Obmevel.Utils;

namespace Obmevel.PDF
{
	/// <summary>
	/// Implements both graphics interfaces over one Page, tracking which fill, stroke, font and
	/// opacity settings have already been written to that page's stream.
	/// </summary>
	internal class Graphics : IGraphics, Obmevel.Graphics.IGraphics
	{

		/// <summary>
		/// Tells UpdateFill whether fill commands go to the text operator or to the path operator.
		/// </summary>
		private enum Target
		{
			Text = 0,
			Path = 1
		}


		/// <summary>
		/// Snapshot pushed by SaveState and SaveClip and reapplied by PopState; it holds the
		/// caller-facing objects and the written opacities, not the derived colour and pen values.
		/// </summary>
		private class State
		{

			private Obmevel.Graphics.Font _font;
			private Brush _brush;
			private Pen _pen;
			private Matrix _matrix;
			private float _charSpacing;
			private float _fillOpacity;
			private float _strokeOpacity;
			private bool _alternateFill;


			/// <summary>
			/// Opacities start at 1 to match the stream's own initial state.
			/// </summary>
			public State()
			{
				_fillOpacity = 1.0f;
				_strokeOpacity = 1.0f;
			}


			public Obmevel.Graphics.Font Font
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
		/// Pending text run: the position of its first string, its total width so far, and the
		/// characters gathered from consecutive DrawString calls.
		/// </summary>
		private class TextState
		{

			private float _x;
			private float _y;
			private float _width;
			/// <summary>
			/// Set while FlushText runs; FlushText calls HyperlinkArea, which calls FlushText
			/// again, and this flag makes that inner call return at once.
			/// </summary>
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
			/// Called after every flush, whether or not the run was written, so the next DrawString
			/// starts a fresh run.
			/// </summary>
			public void Reset()
			{
				_x = 0.0f;
				_y = 0.0f;
				_width = 0.0f;
				_flushing = false;
				_cb.Clear();
			}

		}


		private Page _page;
		private Matrix _matrix;
		/// <summary>
		/// Snapshots pushed by SaveState and SaveClip; both restore methods do nothing when this is
		/// empty.
		/// </summary>
		private Stack<State> _states;
		/// <summary>
		/// Built over the page stream; every operator is selected on it before use, and
		/// Select(null) follows each sequence of writes.
		/// </summary>
		private Semaphore _semaphore;
		private TextOperator _textOperator;
		private PathOperator _pathOperator;
		private ImageOperator _imageOperator;
		private StateOperator _stateOperator;
		private TextState _textState;

		/// <summary>
		/// Current Font, Brush and Pen as assigned by callers; their setters derive the cached
		/// values in the fields below.
		/// </summary>
		private Obmevel.Graphics.Font _font;
		private Brush _brush;
		/// <summary>
		/// Set when the brush needs a bounding box before it can become a colour or pattern;
		/// BoundIndirectBrush resolves it for each painted shape or text run.
		/// </summary>
		private IndirectBrush _indirectBrush;
		private Pen _pen;

		/// <summary>
		/// _pdfFont and the font measures are derived in the Font setter; ascent, descent and
		/// height are already multiplied by the font size, and _fm is built from them on demand.
		/// </summary>
		private PDF.Font _pdfFont;
		/// <summary>
		/// Link target used by HyperlinkArea; while it is null no annotation is added.
		/// </summary>
		private PDF.Action _pdfAction;
		private float _fontSize;
		private float _fontAscent;
		private float _fontDescent;
		private float _fontHeight;
		private FontMetrics _fm;

		/// <summary>
		/// Values derived from the current brush: the setter fills either the colour or the
		/// pattern, and opacity comes from the colour's alpha.
		/// </summary>
		private Color _brushColor;
		private Obmevel.PDF.Pattern _brushPattern;
		private float _brushOpacity;

		/// <summary>
		/// Fill values last written to the stream, plus flags that force the next UpdateFill to
		/// write even when the cached value already matches.
		/// </summary>
		private Color _fillColor;
		private Obmevel.PDF.Pattern _fillPattern;
		private float _fillOpacity;
		private bool _applyFillColor;
		private bool _applyFillPattern;

		/// <summary>
		/// Pen-derived values, with cap and join held as PDF numeric codes; the miter limit
		/// defaults to 10.
		/// </summary>
		private Color _penColor;
		private float _penOpacity;
		private float _penWidth;
		private int _penCap;
		private float _penMiterLimit;
		private int _penJoin;
		private float[] _penPattern;
		/// <summary>
		/// Stroke values last written to the stream and their apply flags, which UpdateStroke
		/// checks one setting at a time.
		/// </summary>
		private Color _strokeColor;
		private float _strokeOpacity;
		private float _strokeWidth;
		private int _strokeCap;
		private float _strokeMiterLimit;
		private int _strokeJoin;
		private float[] _strokePattern;
		private bool _applyStrokeColor;
		private bool _applyStrokeWidth;
		private bool _applyStrokeCap;
		private bool _applyStrokeMiterLimit;
		private bool _applyStrokeJoin;
		private bool _applyStrokePattern;
		/// <summary>
		/// True between StartHyperlink and EndHyperlink; while it is set, FlushText adds a link
		/// area for every text run it flushes.
		/// </summary>
		private bool _hyperlinkStarted;

		/// <summary>
		/// _posX is the right edge of the last string added to the run; _applyCharSpacing asks the
		/// next text flush to write _charSpacing.
		/// </summary>
		private float _posX;
		private float _charSpacing;
		private bool _applyCharSpacing;
		private bool _alternateFill;

		/// <summary>
		/// While _shapeStarted is set, drawing methods append to one open path without painting it,
		/// and EndShape paints it with _shapePaintMode.
		/// </summary>
		private bool _shapeStarted;
		private PaintMode _shapePaintMode;


		/// <summary>
		/// The font and text matrix are forced to be written on first use, and every apply flag
		/// starts true so the first fill and stroke also write their settings.
		/// </summary>
		public Graphics(Page page)
		{
			_page = page;
			_matrix = new Matrix();
			_states = new Stack<State>();
			_semaphore = new Semaphore(_page.Stream);
			_textOperator = new TextOperator(_page.Document);
			_pathOperator = new PathOperator(_page.Document);
			_imageOperator = new ImageOperator(_page.Document);
			_stateOperator = new StateOperator(_page.Document);
			_textOperator.ForceApplyFont();
			_textOperator.ForseApplyMatrix();
			_textState = new TextState();
			_brushOpacity = 1.0f;
			_fillOpacity = 1.0f;
			_applyFillColor = true;
			_applyFillPattern = true;
			_penOpacity = 1.0f;
			_penMiterLimit = 10.0f;
			_penPattern = DashStylePattern.Solid;
			_strokeOpacity = 1.0f;
			_strokeMiterLimit = 10.0f;
			_strokePattern = DashStylePattern.Solid;
			_applyStrokeColor = true;
			_applyStrokeWidth = true;
			_applyStrokeCap = true;
			_applyStrokeMiterLimit = true;
			_applyStrokeJoin = true;
			_applyStrokePattern = true;
			_alternateFill = true;
			_shapePaintMode = PaintMode.Stroke;
			// Maps (x, y) to (x, pageHeight - y), so callers work with y growing downward from the
			// top edge: on a page 792 high, y = 0 lands at 792 and y = 100 at 692.
			Transform(new Matrix(1.0f, 0.0f, 0.0f, -1.0f, 0.0f, _page.Height));
		}


		public Page Page
		{
			get { return _page; }
		}


		public Obmevel.Graphics.Font Font
		{
			get { return _font; }
			set
			{
				if (_font != value)
				{
					// Buffered text is flushed before the switch so it is written with the font it
					// was measured with; a null font only clears _pdfFont, after which DrawString
					// ignores text and CharWidth returns 0.
					FlushText();
					_font = value;
					if (_font != null)
					{
						_pdfFont = _page.GetFont(_font);
						_fontSize = _font.Size;
						// The PDF font's measures are per unit of size, so size 12 with Ascent 0.9
						// gives a _fontAscent of 10.8.
						_fontAscent = _fontSize * _pdfFont.Ascent;
						_fontDescent = _fontSize * _pdfFont.Descent;
						_fontHeight = _fontSize * _pdfFont.Height;
						// Clearing the cached metrics makes the FontMetrics getter rebuild them
						// from the new values.
						_fm = null;
						_pdfFont.Size = _fontSize;
						// The font is written at once with the text operator selected, rather than
						// at the next text flush.
						_semaphore.Select(_textOperator);
						_textOperator.SetFont(_pdfFont);
					}
					else
						_pdfFont = null;
				}
			}
		}


		public Brush Brush
		{
			get { return _brush; }
			set
			{
				if (_brush != value)
				{
					// Every brush change first clears the derived colour, pattern and opacity, so
					// a null brush leaves nothing to fill with and the paint steps set no Fill
					// flag.
					FlushText();
					_brushColor = null;
					_brushPattern = null;
					_brushOpacity = 1.0f;
					_indirectBrush = null;
					_brush = value;
					if (_brush != null)
					{
						// An indirect brush is stored unresolved, because its colour or pattern
						// depends on shape bounds that BoundIndirectBrush supplies at paint time.
						if (_brush is IndirectBrush)
						{
							_indirectBrush = (IndirectBrush)_brush;
						}
						else
						{
							if (_brush.Type == BrushType.SolidColor)
							{
								_brushColor = ((SolidColorBrush)_brush).Color;
								// Opacity is the alpha scaled to 0..1, so A = 128 gives about
								// 0.502.
								_brushOpacity = _brushColor.A / 255.0f;
								// Once a colour is in use, the next pattern must be written again
								// even if _fillPattern still equals it; the pattern branch does
								// the same for colour.
								_applyFillPattern = true;
							}
							else
							{
								_brushPattern = _page.GetPattern(_brush);
								_applyFillColor = true;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Resolves the indirect brush against a box into a concrete colour or pattern, the same
		/// way the Brush setter handles a direct brush. An empty or inverted box returns before
		/// anything is cleared, so the values from the previous resolution stay in effect.
		/// </summary>
		private void BoundIndirectBrush(Rectangle rectangle)
		{
			if (rectangle.Width <= 0.0 || rectangle.Height <= 0.0)
				return;
			_brushColor = null;
			_brushPattern = null;
			_brushOpacity = 1.0f;
			Brush brush = _indirectBrush.Bound(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
			if (brush.Type == BrushType.SolidColor)
			{
				_brushColor = ((SolidColorBrush)brush).Color;
				_brushOpacity = _brushColor.A / 255.0f;
				_applyFillPattern = true;
			}
			else
			{
				_brushPattern = _page.GetPattern(brush);
				_applyFillColor = true;
			}
		}


		public Pen Pen
		{
			get { return _pen; }
			set
			{
				if (_pen != value)
				{
					// Every pen field is reset to its default before the new pen is read, so a
					// null pen leaves _penColor null and UpdateStroke then reports nothing to
					// stroke.
					FlushText();
					_penColor = null;
					_penOpacity = 1.0f;
					_penWidth = 0.0f;
					_penCap = 0;
					_penMiterLimit = 10.0f;
					_penJoin = 0;
					_penPattern = DashStylePattern.Solid;
					_pen = value;
					if (_pen != null)
					{
						_penColor = _pen.Color;
						_penOpacity = _penColor.A / 255.0f;
						_penWidth = _pen.Width;
						// Cap codes are those of PDF: 0 butt, 1 round, 2 projecting square. A cap
						// outside these three cases keeps 0.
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
						// Join codes are those of PDF: 0 miter, 1 round, 2 bevel. A join outside
						// these three cases keeps 0.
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
						// UpdateStroke compares this array by reference with the last written
						// pattern, so a new array counts as a change.
						_penPattern = DashStylePattern.GetPattern(_pen);
					}
				}
			}
		}


		/// <summary>
		/// Built on first request after each font change from the size-scaled measures; before any
		/// font is set those measures are 0.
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


		/// <summary>
		/// Returns a copy so callers cannot alter _matrix, which HyperlinkArea and PushState read.
		/// </summary>
		public Matrix Transformation
		{
			get { return _matrix.Clone(); }
		}


		public bool HyperlinkStarted
		{
			get { return _hyperlinkStarted; }
		}


		public float CharSpacing
		{
			get { return _charSpacing; }
			set
			{
				if (_charSpacing != value)
				{
					// The buffered run is flushed first so it keeps the old spacing; the flag
					// makes FlushText write the new value before the next run's text.
					FlushText();
					_charSpacing = value;
					_applyCharSpacing = true;
				}
			}
		}


		/// <summary>
		/// Unlike the other setters, this neither flushes nor writes anything; the value reaches
		/// the path operator at the next UpdateFill or SaveClip.
		/// </summary>
		public bool AlternateFill
		{
			get { return _alternateFill; }
			set { _alternateFill = value; }
		}


		/// <summary>
		/// Saves the stream state and then intersects the clip with a rectangle, so RestoreClip can
		/// undo both at once. The rectangle uses the same corner order as DrawRectangle and follows
		/// the current AlternateFill setting.
		/// </summary>
		public void SaveClip(float x, float y, float width, float height)
		{
			FlushText();
			PushState();
			_semaphore.Select(_stateOperator);
			_stateOperator.Save();
			float x1 = x;							// --> *--*
			float y1 = y;							//     |  |
			float x2 = x1 + width;				//     |  |
			float y2 = y1 + height;				// <-- *--*
			_semaphore.Select(_pathOperator);
			_pathOperator.MoveTo(x1, y1);
			_pathOperator.LineTo(x2, y1);
			_pathOperator.LineTo(x2, y2);
			_pathOperator.LineTo(x1, y2);
			_pathOperator.ClosePath();
			// Clip is set without Fill or Stroke, so OutPath only narrows the clipping area.
			_pathOperator.Clip = true;
			_pathOperator.Alternate = _alternateFill;
			_pathOperator.OutPath();
			_semaphore.Select(null);
			// Every fill and stroke setting, the font and the text matrix are marked to be written
			// again, so later drawing does not lean on values cached before the save.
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
		/// Same steps as RestoreState. With no saved snapshot it does nothing and writes no
		/// restore, so an unmatched call leaves the stream unchanged.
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
		/// Flushes before pushing so buffered text is written inside the state it was drawn in; the
		/// font and text matrix are forced to be rewritten after the save.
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
		/// Stores the caller-facing objects and a copy of the matrix; derived values such as
		/// colours and pen codes are rebuilt by the setters when the snapshot is popped.
		/// </summary>
		private void PushState()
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
		/// Font, Brush, Pen and CharSpacing go through their setters, which only rederive values
		/// when the snapshot differs from the current setting. The matrix is assigned without
		/// writing a transform, because both callers write the stream restore first. All apply
		/// flags are then set so the next drawing rewrites fill and stroke whatever the caches
		/// hold.
		/// </summary>
		private void PopState()
		{
			State state = _states.Pop();
			Font = state.Font;
			Brush = state.Brush;
			Pen = state.Pen;
			CharSpacing = state.CharSpacing;
			_matrix = state.Matrix;
			// The written opacities are restored because UpdateOpacity compares them with the pen
			// and brush opacity to decide whether to write a new graphics state.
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
		/// Prepends the matrix to _matrix, so it acts on coordinates before the existing transform,
		/// and writes the same matrix to the stream. After Translate(10, 20) in the initial state,
		/// point (0, 0) maps to (10, pageHeight - 20).
		/// </summary>
		public void Transform(Matrix matrix)
		{
			FlushText();
			_matrix.Multiply(matrix, MatrixOrder.Prepend);
			_semaphore.Select(_stateOperator);
			_stateOperator.Transform(matrix);
			_semaphore.Select(null);
		}


		/// <summary>
		/// Translate, Rotate, Scale, Shear and Skew each build a fresh matrix holding one operation
		/// and hand it to Transform.
		/// </summary>
		public void Translate(float offsetX, float offsetY)
		{
			Matrix matrix = new Matrix();
			matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);
			Transform(matrix);
		}


		public void Rotate(float centerX, float centerY, float angle)
		{
			Matrix matrix = new Matrix();
			// The angle is passed to RotateAt unchanged, turning about the given centre point.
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


		/// <summary>
		/// Flushes so that text drawn before the link gets no area. A null reference leaves
		/// _pdfAction as it was; after EndHyperlink that is null, so no areas are added.
		/// </summary>
		public void StartHyperlink(string reference)
		{
			FlushText();
			_hyperlinkStarted = true;
			if (reference != null)
				_pdfAction = _page.Document.GetURI(reference);
		}


		/// <summary>
		/// A link is only made to a page index below the document's page count, and never when the
		/// document is partial; otherwise _pdfAction is left unchanged.
		/// </summary>
		public void StartHyperlink(int pageIndex, float x, float y)
		{
			FlushText();
			_hyperlinkStarted = true;
			if (!_page.Document.Partial)
			{
				if (pageIndex < _page.Document.Pages.Count)
				{
					Page pdfPage = _page.Document.Pages[pageIndex];
					// The destination y is flipped against the target page's height, so y = 100 on
					// a page 792 high becomes 692.
					_pdfAction = new GotoAction(new Destination(pdfPage, x, pdfPage.Height - y));
					_page.Document.Add(_pdfAction);
				}
			}
		}


		public void EndHyperlink()
		{
			// Flushing first lets the last text run inside the link still get its area.
			FlushText();
			_hyperlinkStarted = false;
			_pdfAction = null;
		}


		/// <summary>
		/// Maps the box through the scale and offset terms of _matrix only; the rotation and shear
		/// terms are not used. With just the initial flip on a page 792 high, y = 100 and height =
		/// 20 give y2 = 692 and h = -20.
		/// </summary>
		public void HyperlinkArea(float x, float y, float width, float height)
		{
			// When called from FlushText, this call returns at once because the Flushing flag is
			// already set.
			FlushText();
			if (_pdfAction != null)
			{
				float x2 = x * _matrix.M11 + _matrix.OffsetX;
				float y2 = y * _matrix.M22 + _matrix.OffsetY;
				float w = width * _matrix.M11;
				float h = height * _matrix.M22;
				_page.AddAnnot(new Rectangle(x2, y2, w, h), _pdfAction);
			}
		}


		/// <summary>
		/// Glyph widths are in thousandths of the font size, so size 12 and glyph width 500 give
		/// 6.0, plus the current character spacing. Returns 0 when no font is set.
		/// </summary>
		public float CharWidth(char ch)
		{
			if (_pdfFont != null)
				return _fontSize * _pdfFont.GlyphWidth(ch) / 1000.0f + _charSpacing;
			return 0.0f;
		}


		/// <summary>
		/// Characters below space are measured as spaces, so a tab counts as one space width; every
		/// character adds the character spacing once through CharWidth.
		/// </summary>
		public float StringWidth(string text)
		{
			float width = 0.0f;
			int count = text.Length;
			for (int pos = 0; pos < count; pos++)
			{
				char ch = text[pos];
				if (ch < ' ')
					ch = ' ';
				width += CharWidth(ch);
			}
			return width;
		}


		/// <summary>
		/// Appends text to the pending run when it continues that run on the same line; otherwise
		/// it flushes the run and starts a new one at (x, y). Nothing happens while no font is set.
		/// </summary>
		public void DrawString(float x, float y, string text)
		{
			if (_pdfFont != null)
			{
				if (_textState.Buffer.Count > 0)
				{
					// A continuation must start one space width after the run's end. Both axes are
					// compared in hundredths, truncated to int, with a tolerance of 1: with run X
					// 10, Width 30 and space 3, x = 43.005 gives 4300 against 4300 and joins the
					// run, while x = 43.5 does not.
					float spaceWidth = CharWidth(' ');
					int x2 = (int)(x * 100.0f);
					int posX = (int)((_textState.X + _textState.Width + spaceWidth) * 100.0f);
					int y2 = (int)(y * 100.0f);
					int posY = (int)(_textState.Y * 100.0f);
					if (Math.Abs(x2 - posX) <= 1 && Math.Abs(y2 - posY) <= 1)
					{
						// The gap between the two strings is stored as a real space character in
						// the run.
						_textState.Buffer.Add(' ');
						_posX += spaceWidth;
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
				// The run width is measured from the run's start to the end of this text, so a
				// joined space is covered by the distance to x.
				_posX = x + StringWidth(text);
				_textState.Buffer.Add(text);
				_textState.Width = _posX - _textState.X;
			}
		}


		/// <summary>
		/// Writes the pending run, if there is one, and clears it. The link area and the indirect
		/// brush bounds use the run box, whose height is the font height. Text is only written when
		/// the brush yields a colour or pattern; otherwise the run is dropped, though a link area
		/// is still added.
		/// </summary>
		private void FlushText()
		{
			if (_textState.Flushing)
				return;
			if (_textState.Buffer.Count > 0)
			{
				_textState.Flushing = true;
				float x = _textState.X;
				float y = _textState.Y;
				float width = _textState.Width;
				if (_hyperlinkStarted)
				{
					// Subtracting a negative spacing widens the link box by its size, so a spacing
					// of -0.5 adds 0.5.
					if (_charSpacing < 0.0f)
						width -= _charSpacing;
					HyperlinkArea(x, y, width, _fontHeight);
				}
				if (_indirectBrush != null)
					BoundIndirectBrush(new Rectangle(x, y, width, _fontHeight));
				if (_brushColor != null || _brushPattern != null)
				{
					// Opacity is handled before the text operator is selected, because
					// UpdateOpacity selects and releases the state operator itself.
					UpdateOpacity();
					_semaphore.Select(_textOperator);
					// The run's y is its top; adding the ascent moves the text position down to
					// the baseline.
					_textOperator.SetPosition(x, y + _fontAscent);
					UpdateFill(Target.Text);
					if (_applyCharSpacing)
					{
						_textOperator.SetCharSpacing(_charSpacing);
						_applyCharSpacing = false;
					}
					_textOperator.OutText(_textState.Buffer.ToString());
				}
				_textState.Reset();
			}
		}


		/// <summary>
		/// Writes a graphics state only when the pen or brush opacity differs from the last written
		/// values; a translucent brush with A = 128 and an opaque pen asks the page for (1.0,
		/// 0.502). The cached values are updated before the lookup, so a null result is not
		/// requested again until an opacity changes. Applying a state forces the font and text
		/// matrix to be rewritten.
		/// </summary>
		private void UpdateOpacity()
		{
			if (_strokeOpacity != _penOpacity || _fillOpacity != _brushOpacity)
			{
				_strokeOpacity = _penOpacity;
				_fillOpacity = _brushOpacity;
				ExtGState gs = _page.GetExtGState(_strokeOpacity, _fillOpacity);
				if (gs != null)
				{
					_semaphore.Select(_stateOperator);
					_stateOperator.Apply(gs);
					_semaphore.Select(null);
					_textOperator.ForceApplyFont();
					_textOperator.ForseApplyMatrix();
				}
			}
		}


		/// <summary>
		/// Writes the fill colour or pattern only when it changed or an apply flag is set. When
		/// both colour and pattern are null, _fillColor and _fillPattern are cleared. Callers skip the fill.
		/// </summary>
		private void UpdateFill(Target target)
		{
			// A pattern takes priority over a colour, though the Brush setter and
			// BoundIndirectBrush never leave both set.
			if (_brushPattern != null)
			{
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
			else
			{
				if (_brushColor == null)
				{
					_fillColor = null;
					_fillPattern = null;
					_applyFillColor = false;
					return;
				}
				else
				{
					if (_applyFillColor || _fillColor != _brushColor)
					{
						// Channels are scaled to 0..1, so R 255, G 128, B 0 become 1.0, 0.502,
						// 0.0.
						float r = _brushColor.R / 255.0f;
						float g = _brushColor.G / 255.0f;
						float b = _brushColor.B / 255.0f;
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
			}
			// The fill rule is copied to the path operator on every call that gets this far,
			// including text calls; the early return taken when there is no fill skips it.
			if (_alternateFill)
				_pathOperator.Alternate = true;
			else
				_pathOperator.Alternate = false;
		}


		/// <summary>
		/// Writes each stroke setting that differs from the last written value or whose apply flag
		/// is set, then records it. With no pen colour it clears the written colour and returns,
		/// which the drawing methods read as nothing to stroke.
		/// </summary>
		private void UpdateStroke()
		{
			if (_penColor == null)
			{
				_strokeColor = null;
				_applyStrokeColor = false;
				return;
			}
			else
			{
				if (_applyStrokeColor || _strokeColor != _penColor)
				{
					float r = _penColor.R / 255.0f;
					float g = _penColor.G / 255.0f;
					float b = _penColor.B / 255.0f;
					_pathOperator.SetStrokeColor(r, g, b);
					_strokeColor = _penColor;
					_applyStrokeColor = false;
				}
			}
			// SetLinePattern takes the width as well, so a width change marks a non-solid pattern
			// to be written again.
			if (_applyStrokeWidth || _strokeWidth != _penWidth)
			{
				_pathOperator.SetLineWidth(_penWidth);
				_strokeWidth = _penWidth;
				_applyStrokeWidth = false;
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
			// Patterns are compared by array reference, so only a different array or an apply flag
			// causes a rewrite.
			if (_applyStrokePattern || _strokePattern != _penPattern)
			{
				_pathOperator.SetLinePattern(_penPattern, _penWidth);
				_strokePattern = _penPattern;
				_applyStrokePattern = false;
			}
		}


		//
		// IGraphics: Graphics context methods
		//
		public void DrawRectangle(float x, float y, float width, float height)
		{ DrawRectangle(x, y, width, height, PaintMode.Stroke); }

		public void FillRectangle(float x, float y, float width, float height)
		{ DrawRectangle(x, y, width, height, PaintMode.Fill); }

		public void ClipRectangle(float x, float y, float width, float height)
		{ DrawRectangle(x, y, width, height, PaintMode.Clip); }

		/// <summary>
		/// Builds a closed rectangle path, then paints it according to mode unless a shape is open,
		/// in which case the path waits for EndShape. Zero or negative sizes return before
		/// FlushText, so pending text stays buffered. The path is built before the path operator is
		/// selected; painting then sets the Fill, Stroke or Clip flags that OutPath reads.
		/// </summary>
		public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f)
				return;
			FlushText();
			float x1 = x;							// --> *--*
			float y1 = y;							//     |  |
			float x2 = x1 + width;				//     |  |
			float y2 = y1 + height;				// <-- *--*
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
						// The indirect brush is resolved against this path's bounds before the
						// fill is written.
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
						// Fill is only requested when UpdateFill left a colour or pattern written;
						// with no brush the Fill flag stays unset.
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
						UpdateStroke();
						if (_fillColor != null || _fillPattern != null)
							_pathOperator.Fill = true;
						if (_strokeColor != null)
							_pathOperator.Stroke = true;
						break;
					// Clip mode skips the opacity, colour and stroke updates because nothing is
					// painted.
					case PaintMode.Clip:
						_semaphore.Select(_pathOperator);
						_pathOperator.Clip = true;
						break;
				}
				_pathOperator.OutPath();
				_semaphore.Select(null);
				// The text matrix is forced to be written again after each path that is written
				// out.
				_textOperator.ForseApplyMatrix();
			}
		}


		public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh)
		{ DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Stroke); }

		public void FillRoundRect(float x, float y, float width, float height, float ew, float eh)
		{ DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Fill); }

		public void ClipRoundRect(float x, float y, float width, float height, float ew, float eh)
		{ DrawRoundRect(x, y, width, height, ew, eh, PaintMode.Clip); }

		/// <summary>
		/// ew and eh are the full width and height of each corner ellipse and are halved to radii,
		/// so zero gives sharp corners; negative sizes return before FlushText. Each corner is one
		/// cubic Bezier approximating a quarter ellipse.
		/// </summary>
		public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f || ew < 0.0f || eh < 0.0f)
				return;
			FlushText();
			float rx = ew / 2.0f;
			float ry = eh / 2.0f;
			float xs = x + rx;
			float ys = y;
			float xe = (x + width) - rx;
			float ye = y;
			float xe1 = x + width;
			float ye1 = y + ry;
			float xs3 = x + width;
			float ys3 = (y + height) - ry;
			float xe3 = (x + width) - rx;
			float ye3 = y + height;
			float xs5 = x + rx;
			float ys5 = y + height;
			float xe5 = x;
			float ye5 = (y + height) - ry;
			float xs7 = x;
			float ys7 = y + ry;
			float angleStart = 0.0f;
			float angleEnd = (float)(Math.PI / 2.0);
			float sinStart = (float)Math.Sin(angleStart);
			float cosStart = (float)Math.Cos(angleStart);
			float sinEnd = (float)Math.Sin(angleEnd);
			float cosEnd = (float)Math.Cos(angleEnd);
			// For a 90 degree arc the constant is 4(1 - cos 45°) / sin 45° / 3, about 0.5523, the
			// distance of each control point along the tangent as a fraction of the radius.
			float constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
									/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
			float xa1 = rx * (cosEnd + constant * sinEnd);
			float ya1 = -ry * (sinEnd - constant * cosEnd);
			float xa2 = rx * (cosStart - constant * sinStart);
			float ya2 = -ry * (sinStart + constant * cosStart);
			// For the top-right corner the control points come out as (xe + 0.5523 rx, y) and (x +
			// width, y + ry - 0.5523 ry). With x = 0, y = 0, width 100 and rx = ry = 10: start
			// (90, 0), controls (95.52, 0) and (100, 4.48), end (100, 10).
			xa1 += xe;
			ya1 += ye1;
			xa2 += xe;
			ya2 += ye1;
			// The other three corners reuse the formula with different quarter angles and corner
			// ends, and the signs of their sines and cosines put the control points on the
			// matching sides.
			angleStart = (float)(3.0 * Math.PI / 2.0);
			angleEnd = (float)(2.0 * Math.PI);
			sinStart = (float)Math.Sin(angleStart);
			cosStart = (float)Math.Cos(angleStart);
			sinEnd = (float)Math.Sin(angleEnd);
			cosEnd = (float)Math.Cos(angleEnd);
			constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
									/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
			float xa3 = rx * (cosEnd + constant * sinEnd);
			float ya3 = -ry * (sinEnd - constant * cosEnd);
			float xa4 = rx * (cosStart - constant * sinStart);
			float ya4 = -ry * (sinStart + constant * cosStart);
			xa3 += xe3;
			ya3 += ys3;
			xa4 += xe3;
			ya4 += ys3;
			angleStart = (float)Math.PI;
			angleEnd = (float)(3.0 * Math.PI / 2.0);
			sinStart = (float)Math.Sin(angleStart);
			cosStart = (float)Math.Cos(angleStart);
			sinEnd = (float)Math.Sin(angleEnd);
			cosEnd = (float)Math.Cos(angleEnd);
			constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
									/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
			float xa5 = rx * (cosEnd + constant * sinEnd);
			float ya5 = -ry * (sinEnd - constant * cosEnd);
			float xa6 = rx * (cosStart - constant * sinStart);
			float ya6 = -ry * (sinStart + constant * cosStart);
			xa5 += xs5;
			ya5 += ye5;
			xa6 += xs5;
			ya6 += ye5;
			angleStart = (float)(Math.PI / 2.0);
			angleEnd = (float)Math.PI;
			sinStart = (float)Math.Sin(angleStart);
			cosStart = (float)Math.Cos(angleStart);
			sinEnd = (float)Math.Sin(angleEnd);
			cosEnd = (float)Math.Cos(angleEnd);
			constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
									/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
			float xa7 = rx * (cosEnd + constant * sinEnd);
			float ya7 = -ry * (sinEnd - constant * cosEnd);
			float xa8 = rx * (cosStart - constant * sinStart);
			float ya8 = -ry * (sinStart + constant * cosStart);
			xa7 += xs;
			ya7 += ys7;
			xa8 += xs;
			ya8 += ys7;
			// The path runs right along the top edge, round the top-right corner, down the right
			// edge, then along the bottom edge and up the left edge back to the start.
			_pathOperator.MoveTo(xs, ys);
			_pathOperator.LineTo(xe, ye);
			_pathOperator.CurveTo(xa1, ya1, xa2, ya2, xe1, ye1);
			_pathOperator.LineTo(xs3, ys3);
			_pathOperator.CurveTo(xa3, ya3, xa4, ya4, xe3, ye3);
			_pathOperator.LineTo(xs5, ys5);
			_pathOperator.CurveTo(xa5, ya5, xa6, ya6, xe5, ye5);
			_pathOperator.LineTo(xs7, ys7);
			_pathOperator.CurveTo(xa7, ya7, xa8, ya8, xs, ys);
			_pathOperator.ClosePath();
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		/// <summary>
		/// Always a stroke; with no pen colour the Stroke flag stays unset. There is no length
		/// check, so equal end points still add a path.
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
		/// Opens at the first point and joins the rest with straight lines, leaving the polyline
		/// open and always stroking it; at least one point is read.
		/// </summary>
		public void DrawLines(PointCollection points)
		{
			FlushText();
			_pathOperator.MoveTo(points[0].X, points[0].Y);
			int count = points.Count;
			for (int i = 1; i < count; i++)
				_pathOperator.LineTo(points[i].X, points[i].Y);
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


		public void DrawPolygon(PointCollection points)
		{ DrawPolygon(points, PaintMode.Stroke); }

		public void FillPolygon(PointCollection points)
		{ DrawPolygon(points, PaintMode.Fill); }

		public void ClipPolygon(PointCollection points)
		{ DrawPolygon(points, PaintMode.Clip); }

		/// <summary>
		/// Same polyline as DrawLines but closed, so the last point joins back to the first before
		/// painting by mode.
		/// </summary>
		public void DrawPolygon(PointCollection points, PaintMode mode)
		{
			FlushText();
			_pathOperator.MoveTo(points[0].X, points[0].Y);
			int count = points.Count;
			for (int i = 1; i < count; i++)
				_pathOperator.LineTo(points[i].X, points[i].Y);
			_pathOperator.ClosePath();
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		public void DrawEllipse(float x, float y, float width, float height)
		{ DrawEllipse(x, y, width, height, PaintMode.Stroke); }

		public void FillEllipse(float x, float y, float width, float height)
		{ DrawEllipse(x, y, width, height, PaintMode.Fill); }

		public void ClipEllipse(float x, float y, float width, float height)
		{ DrawEllipse(x, y, width, height, PaintMode.Clip); }

		/// <summary>
		/// Approximates the ellipse with Bezier pieces, starting at the point (cx + rx, cy) and
		/// moving toward increasing angle. The loop cuts the sweep into 90 degree pieces and uses a
		/// shorter final piece if one remains; for 0 to 360 it runs exactly four times.
		/// </summary>
		public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f)
				return;
			FlushText();
			float rx = width / 2.0f;						// Radio x
			float ry = height / 2.0f;						// Radio y
			float cx = x + rx;							// Radio x + Padding left = Center x
			float cy = y + ry;							// Radio y + Padding top = Center y
			float startAngle = 0.0f;
			float endAngle = 360.0f;
			float angleStart, angleEnd;
			bool moveto = true;
			while (startAngle < endAngle)
			{
				if (endAngle - startAngle < 90.0f)
				{
					angleStart = startAngle;
					angleEnd = endAngle;
				}
				else
				{
					angleStart = startAngle;
					angleEnd = angleStart + 90.0f;
				}
				angleStart = (float)(angleStart * Math.PI / 180.0);
				angleEnd = (float)(angleEnd * Math.PI / 180.0);
				float sinStart = (float)Math.Sin(angleStart);
				float cosStart = (float)Math.Cos(angleStart);
				float sinEnd = (float)Math.Sin(angleEnd);
				float cosEnd = (float)Math.Cos(angleEnd);
				float constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
										 / Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
				// Control points lie on the tangents at both ends of the piece; for the piece from
				// 0 to 90 degrees they are (cx + rx, cy + 0.5523 ry) and (cx + 0.5523 rx, cy +
				// ry).
				float xs = rx * cosStart + cx;
				float ys = ry * sinStart + cy;
				float xa1 = rx * (cosStart - constant * sinStart) + cx;
				float ya1 = ry * (sinStart + constant * cosStart) + cy;
				float xa2 = rx * (cosEnd + constant * sinEnd) + cx;
				float ya2 = ry * (sinEnd - constant * cosEnd) + cy;
				float xe = rx * cosEnd + cx;
				float ye = ry * sinEnd + cy;
				if (moveto)
				{
					moveto = false;
					_pathOperator.MoveTo(xs, ys);
				}
				_pathOperator.CurveTo(xa1, ya1, xa2, ya2, xe, ye);
				startAngle += 90.0f;
			}
			_pathOperator.ClosePath();
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Stroke); }

		public void FillArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Fill); }

		public void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawArc(x, y, width, height, startAngle, endAngle, PaintMode.Clip); }

		/// <summary>
		/// Angles are in degrees, measured from the positive x axis toward positive y. Stroke mode
		/// draws only the arc. Other modes start at the centre and draw a line to the arc start, so
		/// their outline is a wedge.
		/// </summary>
		public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f)
				return;
			FlushText();
			// endAngle is raised by 360 until it is not below startAngle, so 300 to 30 becomes 300
			// to 390, a 90 degree sweep. Equal angles draw nothing, while 0 to 360 draws a full
			// turn.
			while (endAngle < startAngle)
				endAngle += 360.0f;
			if (startAngle == endAngle)
				return;
			float rx = width / 2.0f;						// Radio x
			float ry = height / 2.0f;						// Radio y
			float cx = x + rx;							// Radio x + Padding left = Center x
			float cy = y + ry;							// Radio y + Padding top = Center y
			if (mode != PaintMode.Stroke)
				_pathOperator.MoveTo(cx, cy);
			float angleStart, angleEnd;
			bool moveto = true;
			while (startAngle < endAngle)
			{
				// A sweep of 0 to 135 becomes one piece from 0 to 90 and a shorter one from 90 to
				// 135.
				if (endAngle - startAngle < 90.0f)
				{
					angleStart = startAngle;
					angleEnd = endAngle;
				}
				else
				{
					angleStart = startAngle;
					angleEnd = angleStart + 90.0f;
				}
				angleStart = (float)(angleStart * Math.PI / 180.0);
				angleEnd = (float)(angleEnd * Math.PI / 180.0);
				float sinStart = (float)Math.Sin(angleStart);
				float cosStart = (float)Math.Cos(angleStart);
				float sinEnd = (float)Math.Sin(angleEnd);
				float cosEnd = (float)Math.Cos(angleEnd);
				float constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
										/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
				float xs = rx * cosStart + cx;
				float ys = ry * sinStart + cy;
				float xa1 = rx * (cosStart - constant * sinStart) + cx;
				float ya1 = ry * (sinStart + constant * cosStart) + cy;
				float xa2 = rx * (cosEnd + constant * sinEnd) + cx;
				float ya2 = ry * (sinEnd - constant * cosEnd) + cy;
				float xe = rx * cosEnd + cx;
				float ye = ry * sinEnd + cy;
				if (moveto)
				{
					moveto = false;
					if (mode == PaintMode.Stroke)
						_pathOperator.MoveTo(xs, ys);
					else
						_pathOperator.LineTo(xs, ys);
				}
				_pathOperator.CurveTo(xa1, ya1, xa2, ya2, xe, ye);
				startAngle += 90.0f;
			}
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
						// Only the fill, fill-and-stroke and clip modes close the path back to the
						// centre; inside an open shape no ClosePath is added.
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Stroke); }

		public void FillPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Fill); }

		public void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawPie(x, y, width, height, startAngle, endAngle, PaintMode.Clip); }

		/// <summary>
		/// Like DrawArc, but every mode starts at the centre and closes the path, so even a stroked
		/// pie outlines both radii.
		/// </summary>
		public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f)
				return;
			FlushText();
			while (endAngle < startAngle)
				endAngle += 360.0f;
			if (startAngle == endAngle)
				return;
			float rx = width / 2.0f;						// Radio x
			float ry = height / 2.0f;						// Radio y
			float cx = x + rx;							// Radio x + Padding left = Center x
			float cy = y + ry;							// Radio y + Padding top = Center y			
			_pathOperator.MoveTo(cx, cy);
			float angleStart, angleEnd;
			bool moveto = true;
			while (startAngle < endAngle)
			{
				if (endAngle - startAngle < 90.0f)
				{
					angleStart = startAngle;
					angleEnd = endAngle;
				}
				else
				{
					angleStart = startAngle;
					angleEnd = angleStart + 90.0f;
				}
				angleStart = (float)(angleStart * Math.PI / 180.0);
				angleEnd = (float)(angleEnd * Math.PI / 180.0);
				float sinStart = (float)Math.Sin(angleStart);
				float cosStart = (float)Math.Cos(angleStart);
				float sinEnd = (float)Math.Sin(angleEnd);
				float cosEnd = (float)Math.Cos(angleEnd);
				float constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
										/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
				float xs = rx * cosStart + cx;
				float ys = ry * sinStart + cy;
				float xa1 = rx * (cosStart - constant * sinStart) + cx;
				float ya1 = ry * (sinStart + constant * cosStart) + cy;
				float xa2 = rx * (cosEnd + constant * sinEnd) + cx;
				float ya2 = ry * (sinEnd - constant * cosEnd) + cy;
				float xe = rx * cosEnd + cx;
				float ye = ry * sinEnd + cy;
				if (moveto)
				{
					moveto = false;
					_pathOperator.LineTo(xs, ys);
				}
				_pathOperator.CurveTo(xa1, ya1, xa2, ya2, xe, ye);
				startAngle += 90.0f;
			}
			_pathOperator.ClosePath();
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Stroke); }

		public void FillChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Fill); }

		public void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{ DrawChord(x, y, width, height, startAngle, endAngle, PaintMode.Clip); }

		/// <summary>
		/// Starts on the arc itself and closes with a straight line between the arc ends, giving a
		/// chord in every mode.
		/// </summary>
		public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
			if (width <= 0.0f || height <= 0.0f)
				return;
			FlushText();
			while (endAngle < startAngle)
				endAngle += 360.0f;
			if (startAngle == endAngle)
				return;
			float rx = width / 2.0f;						// Radio x
			float ry = height / 2.0f;						// Radio y
			float cx = x + rx;							// Radio x + Padding left = Center x
			float cy = y + ry;							// Radio y + Padding top = Center y			
			float angleStart, angleEnd;
			bool moveto = true;
			while (startAngle < endAngle)
			{
				if (endAngle - startAngle < 90.0f)
				{
					angleStart = startAngle;
					angleEnd = endAngle;
				}
				else
				{
					angleStart = startAngle;
					angleEnd = angleStart + 90.0f;
				}
				angleStart = (float)(angleStart * Math.PI / 180.0);
				angleEnd = (float)(angleEnd * Math.PI / 180.0);
				float sinStart = (float)Math.Sin(angleStart);
				float cosStart = (float)Math.Cos(angleStart);
				float sinEnd = (float)Math.Sin(angleEnd);
				float cosEnd = (float)Math.Cos(angleEnd);
				float constant = (float)(4.0 * (1.0 - Math.Cos((angleEnd - angleStart) / 2.0))
										/ Math.Sin((angleEnd - angleStart) / 2.0) / 3.0);
				float xs = rx * cosStart + cx;
				float ys = ry * sinStart + cy;
				float xa1 = rx * (cosStart - constant * sinStart) + cx;
				float ya1 = ry * (sinStart + constant * cosStart) + cy;
				float xa2 = rx * (cosEnd + constant * sinEnd) + cx;
				float ya2 = ry * (sinEnd - constant * cosEnd) + cy;
				float xe = rx * cosEnd + cx;
				float ye = ry * sinEnd + cy;
				if (moveto)
				{
					moveto = false;
					_pathOperator.MoveTo(xs, ys);
				}
				_pathOperator.CurveTo(xa1, ya1, xa2, ya2, xe, ye);
				startAngle += 90.0f;
			}
			_pathOperator.ClosePath();
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		/// <summary>
		/// Draws an open cardinal spline through the points as cubic Beziers, one between each pair
		/// of neighbouring points, and always strokes it; at least three points are read. Each
		/// control point is offset from its point by tension times half the vector between its
		/// neighbours, and the end points use half the vector to their single neighbour. A tension
		/// of 0 puts the controls on the points and gives straight segments.
		/// </summary>
		public void DrawCurve(PointCollection points, float tension)
		{
			FlushText();
			float x1, y1, x2, y2, x3, y3, x4, y4, xc1, yc1, xc2, yc2;
			x1 = points[0].X;
			y1 = points[0].Y;
			x2 = points[1].X;
			y2 = points[1].Y;
			x3 = points[2].X;
			y3 = points[2].Y;
			xc1 = x1 + (tension * ((x2 - x1) / 2.0f)); 
			yc1 = y1 + (tension * ((y2 - y1) / 2.0f));
			xc2 = x2 - (tension * ((x3 - x1) / 2.0f)); 
			yc2 = y2 - (tension * ((y3 - y1) / 2.0f));
			_pathOperator.MoveTo(x1, y1);
			_pathOperator.CurveTo(xc1, yc1, xc2, yc2, x2, y2);
			// The middle segments run from points[i] to points[i + 1] for i from 1 up to Count -
			// 3. With four points, the first block gives p0 to p1, the loop at i = 1 gives p1 to
			// p2, and the final block gives p2 to p3; with three points the loop does not run.
			int count = points.Count - 2;
			for (int i = 1; i < count; i++)
			{
				x1 = points[i - 1].X;
				y1 = points[i - 1].Y;
				x2 = points[i].X;
				y2 = points[i].Y;
				x3 = points[i + 1].X;
				y3 = points[i + 1].Y;
				x4 = points[i + 2].X;
				y4 = points[i + 2].Y;
				xc1 = x2 + (tension * ((x3 - x1) / 2.0f)); 
				yc1 = y2 + (tension * ((y3 - y1) / 2.0f));
				xc2 = x3 - (tension * ((x4 - x2) / 2.0f)); 
				yc2 = y3 - (tension * ((y4 - y2) / 2.0f));
				_pathOperator.CurveTo(xc1, yc1, xc2, yc2, x3, y3);
			}
			// count is back to Count, so the final block uses the last three points for the
			// segment that ends at the last point.
			count += 2;
			x2 = points[count - 3].X;
			y2 = points[count - 3].Y;
			x3 = points[count - 2].X;
			y3 = points[count - 2].Y;
			x4 = points[count - 1].X;
			y4 = points[count - 1].Y;
			xc1 = x3 + (tension * ((x4 - x2) / 2.0f)); 
			yc1 = y3 + (tension * ((y4 - y2) / 2.0f));
			xc2 = x4 - (tension * ((x4 - x3) / 2.0f)); 
			yc2 = y4 - (tension * ((y4 - y3) / 2.0f));
			_pathOperator.CurveTo(xc1, yc1, xc2, yc2, x4, y4);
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
		{ DrawClosedCurve(points, tension, PaintMode.Stroke); }

		public void FillClosedCurve(PointCollection points, float tension)
		{ DrawClosedCurve(points, tension, PaintMode.Fill); }

		public void ClipClosedCurve(PointCollection points, float tension)
		{ DrawClosedCurve(points, tension, PaintMode.Clip); }

		/// <summary>
		/// Closed cardinal spline: one Bezier per point, each ending at the next point with indices
		/// wrapping. The outline is closed because the last curve ends at points[0]; ClosePath is
		/// not called.
		/// </summary>
		public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
		{
			FlushText();
			float x1, y1, x2, y2, x3, y3, x4, y4, xc1, yc1, xc2, yc2;
			int count = points.Count;
			for (int i = 0; i < count; i++)
			{
				if (i == 0)
				{
					x1 = points[count - 1].X;
					y1 = points[count - 1].Y;
				}
				else
				{
					x1 = points[i - 1].X;
					y1 = points[i - 1].Y;
				}
				x2 = points[i].X;
				y2 = points[i].Y;
				// j is the next index and k the one after it, both wrapped: with three points, i =
				// 1 gives j = 2 and k = 0, and i = 2 gives j = 0 and k = 1.
				int j = i + 1;
				int k = i + 2;
				if (k >= count)
					k = 0;
				if (j >= count)
				{
					j = 0;
					k = 1;
				}
				x3 = points[j].X;
				y3 = points[j].Y;
				x4 = points[k].X;
				y4 = points[k].Y;
				xc1 = x2 + (tension * ((x3 - x1) / 2.0f)); 
				yc1 = y2 + (tension * ((y3 - y1) / 2.0f));
				xc2 = x3 - (tension * ((x4 - x2) / 2.0f)); 
				yc2 = y3 - (tension * ((y4 - y2) / 2.0f));
				if (i == 0)
					_pathOperator.MoveTo(x2, y2);
				_pathOperator.CurveTo(xc1, yc1, xc2, yc2, x3, y3);
			}
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		/// <summary>
		/// One cubic curve from (x1, y1) through controls (x2, y2) and (x3, y3) to (x4, y4), always
		/// stroked.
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
		{ DrawBeziers(points, PaintMode.Stroke); }

		public void FillBeziers(PointCollection points)
		{ DrawBeziers(points, PaintMode.Fill); }

		public void ClipBeziers(PointCollection points)
		{ DrawBeziers(points, PaintMode.Clip); }

		/// <summary>
		/// The first point starts the path and each following triple adds one cubic as control,
		/// control, end. Leftover points that do not fill a triple are ignored, so seven points
		/// give two curves and six give one. The path is not closed, even for fill or clip.
		/// </summary>
		public void DrawBeziers(PointCollection points, PaintMode mode)
		{
			FlushText();
			int count = points.Count;
			float x1 = points[0].X;
			float y1 = points[0].Y;
			_pathOperator.MoveTo(x1, y1);
			--count;
			--count;
			float x2, y2, x3, y3, x4, y4;
			for (int i = 1; i < count; i += 3)
			{
				x2 = points[i].X;
				y2 = points[i].Y;
				x3 = points[i + 1].X;
				y3 = points[i + 1].Y;
				x4 = points[i + 2].X;
				y4 = points[i + 2].Y;
				_pathOperator.CurveTo(x2, y2, x3, y3, x4, y4);
			}
			if (!_shapeStarted)
			{
				switch (mode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		/// <summary>
		/// Opens a composite path: until EndShape, MoveTo, LineTo, CurveTo, ClosePath and every
		/// Draw method append to one path without painting, and their own mode arguments are
		/// ignored. A second StartShape while a shape is open is ignored and keeps the first mode.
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
		/// This and the next three path methods are ignored unless a shape is open.
		/// </summary>
		public void MoveTo(float x, float y)
		{
			if (_shapeStarted)
				_pathOperator.MoveTo(x, y);
		}


		public void LineTo(float x, float y)
		{
			if (_shapeStarted)
				_pathOperator.LineTo(x, y);
		}


		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
			if (_shapeStarted)
				_pathOperator.CurveTo(x1, y1, x2, y2, x3, y3);
		}


		public void ClosePath()
		{
			if (_shapeStarted)
				_pathOperator.ClosePath();
		}


		/// <summary>
		/// Paints the gathered path once with the mode given to StartShape, using the same steps as
		/// the single-shape methods, then closes the shape. Without an open shape it does nothing.
		/// </summary>
		public void EndShape()
		{
			if (_shapeStarted)
			{
				switch (_shapePaintMode)
				{
					case PaintMode.Fill:
						if (_indirectBrush != null)
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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
							BoundIndirectBrush(_pathOperator.Path.GetBounds());
						UpdateOpacity();
						_semaphore.Select(_pathOperator);
						UpdateFill(Target.Path);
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


		/// <summary>
		/// Writes the image inside its own save and restore, so the opacity change below ends with
		/// the call. When the pen or brush is translucent, both values are set to 1 so
		/// UpdateOpacity writes an opaque state; afterwards every cached opacity is put back, which
		/// matches the stream once Restore runs.
		/// </summary>
		public void DrawImage(Obmevel.Graphics.Image image, float x, float y, float width, float height)
		{
			FlushText();
			_semaphore.Select(_stateOperator);
			_stateOperator.Save();
			Obmevel.PDF.Image pdfImage = _page.GetImage(image);
			if (_penOpacity != 1.0f || _brushOpacity != 1.0f)
			{
				float penOpacity = _penOpacity;
				float brushOpacity = _brushOpacity;
				float strokeOpacity = _strokeOpacity;
				float fillOpacity = _fillOpacity;
				_penOpacity = 1.0f;
				_brushOpacity = 1.0f;
				UpdateOpacity();
				_penOpacity = penOpacity;
				_brushOpacity = brushOpacity;
				_strokeOpacity = strokeOpacity;
				_fillOpacity = fillOpacity;
			}
			// Sizes below 0.5 are raised to 0.5, so a width of 0 or -3 becomes 0.5.
			if (width < 0.5f)
				width = 0.5f;
			if (height < 0.5f)
				height = 0.5f;
			_semaphore.Select(_imageOperator);
			_imageOperator.SetPosition(x, y);
			_imageOperator.SetSize(width, height);
			_imageOperator.OutImage(pdfImage);
			_semaphore.Select(_stateOperator);
			_stateOperator.Restore();
			_semaphore.Select(null);
			_textOperator.ForseApplyMatrix();
		}


		/// <summary>
		/// Writes pending text, then clears the font, brush and pen through their setters, so the
		/// next assignment of any of them, even the same object, counts as a change and is derived
		/// again.
		/// </summary>
		public void Flush()
		{
			FlushText();
			Font = null;
			Brush = null;
			Pen = null;
			_semaphore.Select(null);
		}

	}
}
