using System;
using System.Collections.Generic;
using Obmevel.TTF;

namespace Obmevel.Graphics
{
	/// <summary>
	/// Represents graphics interface
	/// </summary>
	public class Graphics : IGraphics
	{
		/// <summary>
		/// Working transformation; changed in place by Transform and replaced wholesale by
		/// PopState, so callers only ever get clones of it.
		/// </summary>
		Matrix _matrix = new Matrix();
		/// <summary>
		/// Saved states, newest on top; SaveClip and SaveState share this stack, so a RestoreClip
		/// can undo a SaveState and the reverse.
		/// </summary>
		Stack<State> _states = new Stack<State>();
		/// <summary>
		/// Font manager that turns font streams into parsed TrueType fonts; supplied at
		/// construction and never replaced.
		/// </summary>
		Obmevel.TTF.FontManager _ttfm;
		/// <summary>
		/// Parsed font for _font; null whenever _font is null, which makes CharWidth return zero.
		/// </summary>
		Obmevel.TTF.Font _ttFont;
		Font _font;
		Brush _brush;
		Pen _pen;
		/// <summary>
		/// Size and metrics copied from the font when it is set, so measuring needs no lookups per
		/// character.
		/// </summary>
		float _fontSize;
		float _fontAscent;
		float _fontDescent;
		float _fontHeight;
		/// <summary>
		/// Lazily built metrics; cleared on each font change so the next read rebuilds them from
		/// the new values.
		/// </summary>
		FontMetrics _fm;
		bool _hyperlinkStarted;
		float _charSpacing;
		/// <summary>
		/// Starts true, so fills use the alternate rule until a caller changes it.
		/// </summary>
		bool _alternateFill = true;

		/// <summary>
		/// Initializes a new instance of the Graphics class
		/// </summary>
		public Graphics() : this(new Obmevel.TTF.FontManager())
		{
		}

		/// <summary>
		/// Initializes a new instance of the Graphics class
		/// </summary>
		internal Graphics(Obmevel.TTF.FontManager ttfm)
		{
			// No null check here; a null manager only fails once a non-null font is set.
			_ttfm = ttfm;
		}

		#region State

		/// <summary>
		/// Snapshot of everything SaveState and SaveClip can restore; the hyperlink flag and font
		/// metrics are not part of it.
		/// </summary>
		class State
		{
			public Font Font { get; set; }
			public Brush Brush { get; set; }
			public Pen Pen { get; set; }
			public Matrix Matrix { get; set; }
			public float CharSpacing { get; set; }
			public bool AlternateFill { get; set; }
		}

		#endregion

		#region IGraphics Members

		/// <summary>
		/// Gets or sets the font to use for text operations.
		/// </summary>
		public Font Font
		{
			get
			{
				return _font;
			}
			set
			{
				// Reference comparison: setting the same font object again skips the lookup and
				// keeps the cached metrics.
				if (_font != value)
				{
					_font = value;

					if (_font != null)
					{
						// The parsed font is written back onto the font object so other code
						// reading it sees the same TrueType data.
						_ttFont = _ttfm.GetFont(_font.Stream);
						_font.TTFont = _ttFont;

						_fontSize = _font.Size;
						// Font-unit metrics are scaled by size; for example size 10 with ascent
						// 0.9 gives an ascent of 9 points.
						_fontAscent = _fontSize * _ttFont.Ascent;
						_fontDescent = _fontSize * _ttFont.Descent;
						_fontHeight = _fontSize * _ttFont.Height;
						// Forces FontMetrics to rebuild from the new ascent, descent and height on
						// next access.
						_fm = null;
					}
					else
					{
						// Size and metrics keep their old values here; only the null parsed font
						// stops measuring.
						_ttFont = null;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the brush to use for fill operations.
		/// </summary>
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

		/// <summary>
		/// Gets or sets the pen to use for stroke operations.
		/// </summary>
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

		/// <summary>
		/// Gets FontMetrics of the current font
		/// </summary>
		public FontMetrics FontMetrics
		{
			get 
			{
				// With no font ever set, the metrics are built from zeros.
				if (_fm == null)
				{
					_fm = new FontMetrics(_fontAscent, _fontDescent, _fontHeight);
				}
				return _fm;
			}
		}

		/// <summary>
		/// Gets current transformation
		/// </summary>
		public Matrix Transformation
		{
			// A clone, so changing the returned matrix cannot alter the graphics state.
			get { return _matrix.Clone(); }
		}

		/// <summary>
		/// Indicates whether we are in hyperlink mode
		/// </summary>
		public bool HyperlinkStarted
		{
			get 
			{ 
				return _hyperlinkStarted; 
			}
		}

		/// <summary>
		/// Gets or sets additional character spacing
		/// </summary>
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

		/// <summary>
		/// Gets or sets <see cref="FillMode.Alternate"/> mode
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
		/// Saves the current clip
		/// </summary>
		/// <param name="x">x-coordinate of the rect [points]</param>
		/// <param name="y">y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		public void SaveClip(float x, float y, float width, float height)
		{
			// The rectangle is ignored; this only pushes a state so RestoreClip has something to
			// pop.
			PushState();
		}

		/// <summary>
		/// Restores the clip
		/// </summary>
		public void RestoreClip()
		{
			// Extra restores with an empty stack are ignored rather than throwing.
			if (_states.Count > 0)
			{
				PopState();
			}
		}

		/// <summary>
		/// Save the current graphics state
		/// </summary>
		public void SaveState()
		{
			PushState();
		}

		/// <summary>
		/// Resotres the graphics state
		/// </summary>
		public void RestoreState()
		{
			// An unmatched restore is a no-op.
			if (_states.Count > 0)
			{
				PopState();
			}
		}

		void PushState()
		{
			State state = new State();

			state.Font = _font;
			state.Brush = _brush;
			state.Pen = _pen;
			// Cloned because Transform changes _matrix in place; without the copy the saved state
			// would follow later transforms.
			state.Matrix = _matrix.Clone();
			state.CharSpacing = _charSpacing;
			state.AlternateFill = _alternateFill;

			_states.Push(state);
		}

		void PopState()
		{
			State state = _states.Pop();
			
			// Goes through the Font setter so the parsed font and metrics are rebuilt; Brush and
			// Pen are plain fields.
			Font = state.Font;
			Brush = state.Brush;
			Pen = state.Pen;
			// The saved clone becomes the live matrix; it was popped, so nothing else holds it.
			_matrix = state.Matrix;
			_charSpacing = state.CharSpacing;
			_alternateFill = state.AlternateFill;
		}

		/// <summary>
		/// Transforms the graphics origin and axes.
		/// </summary>
		/// <param name="matrix">Matrix</param>
		public void Transform(Matrix matrix)
		{
			if (matrix == null)
			{
				throw new ArgumentNullException("matrix");
			}
			// Prepend applies the new matrix to coordinates before the existing transformation, so
			// later calls act in the already transformed space.
			_matrix.Multiply(matrix, MatrixOrder.Prepend);
		}

		/// <summary>
		/// Translates the graphics origin.
		/// </summary>
		/// <param name="offsetX">Offset in x-direction</param>
		/// <param name="offsetY">Offset in y-direction</param>
		public void Translate(float offsetX, float offsetY)
		{
			Matrix matrix = new Matrix();
			// Each helper builds a fresh matrix and goes through Transform, so all of them compose
			// in the same order.
			matrix.Translate(offsetX, offsetY, MatrixOrder.Prepend);
			Transform(matrix);
		}

		/// <summary>
		/// Rotates the graphics axes. The rotation is centered at point X, Y.
		/// </summary>
		/// <param name="centerX">X-coordinate [points]</param>
		/// <param name="centerY">Y-coordinate [points]</param>
		/// <param name="angle">Angle [degrees]</param>
		public void Rotate(float centerX, float centerY, float angle)
		{
			Matrix matrix = new Matrix();
			matrix.RotateAt(angle, new Point(centerX, centerY), MatrixOrder.Prepend);
			Transform(matrix);
		}

		/// <summary>
		/// Scales the graphics axes. 
		/// </summary>
		/// <param name="scaleX">Scaling factor in x-direction</param>
		/// <param name="scaleY">Scaling factor in y-direction</param>
		public void Scale(float scaleX, float scaleY)
		{
			Matrix matrix = new Matrix();
			matrix.Scale(scaleX, scaleY, MatrixOrder.Prepend);
			Transform(matrix);
		}

		/// <summary>
		/// Sheares the graphics axes. 
		/// </summary>
		/// <param name="shearX">Shear factor in x-direction</param>
		/// <param name="shearY">Shear factor in y-direction</param>
		public void Shear(float shearX, float shearY)
		{
			Matrix matrix = new Matrix();
			matrix.Shear(shearX, shearY, MatrixOrder.Prepend);
			Transform(matrix);
		}

		/// <summary>
		/// Skews the graphics axes. 
		/// </summary>
		/// <param name="skewX">Skew angle in x-direction</param>
		/// <param name="skewY">Skew angle in y-direction</param>
		public void Skew(float skewX, float skewY)
		{
			Matrix matrix = new Matrix();
			matrix.Skew(skewX, skewY, MatrixOrder.Prepend);
			Transform(matrix);
		}

		/// <summary>
		/// Formats subsequent text as a web link
		/// </summary>
		/// <param name="reference">Link reference</param>
		public void StartHyperlink(string reference)
		{
			// A null reference leaves hyperlink mode as it was.
			if (reference != null)
			{
				_hyperlinkStarted = true;
			}
		}

		/// <summary>
		/// Formats subsequent text as a web link
		/// </summary>
		/// <param name="pageIndex">Page index</param>
		/// <param name="x">X-coordinate of the link [points]</param>
		/// <param name="y">Y-coordinate of the link [points]</param>
		public void StartHyperlink(int pageIndex, float x, float y)
		{
			// The target page and position are not stored; only the flag changes.
			_hyperlinkStarted = true;
		}

		/// <summary>
		/// Ends the current hyperlink
		/// </summary>
		public void EndHyperlink()
		{
			_hyperlinkStarted = false;
		}

		/// <summary>
		/// Creates a hyperlink area
		/// </summary>
		/// <param name="x">X-coordinate of the link [points]</param>
		/// <param name="y">Y-coordinate of the link [points]</param>
		/// <param name="width">Link width [points]</param>
		/// <param name="height">Link height [points]</param>
		public void HyperlinkArea(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Gets the width of a character in the current font
		/// </summary>
		/// <param name="ch">Character</param>
		/// <returns>Character width [points]</returns>
		public float CharWidth(char ch)
		{
			if (_ttFont != null)
			{
				// Glyph widths are per 1000 units of em; for example width 500 at size 12 gives 6
				// points, plus the extra character spacing.
				return _fontSize * _ttFont.GlyphWidth(ch) / 1000.0f + _charSpacing;
			}
			// No font set means every character measures zero.
			return 0;
		}

		/// <summary>
		/// Gets the width of a string in the current font
		/// </summary>
		/// <param name="text">String</param>
		/// <returns>String width [points]</returns>
		public float StringWidth(string text)
		{
			float res = 0;
			// A null text throws; an empty one measures zero.
			for (int i = 0, n = text.Length; i < n; i++)
			{
				var ch = text[i];
				// Control characters such as tab or newline are measured as spaces.
				if (ch < ' ')
				{
					ch = ' ';
				}
				res += CharWidth(ch);
			}
			return res;
		}

		/// <summary>
		/// Draws a text string
		/// </summary>
		/// <param name="x">X-coordinate of the text [points]</param>
		/// <param name="y">Y-coordinate of the text [points]</param>
		/// <param name="text">Text</param>
		public void DrawString(float x, float y, String text)
		{
		}

		/// <summary>
		/// Draws a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		public void DrawRectangle(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Fills a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		public void FillRectangle(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Clips to a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		public void ClipRectangle(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Draws a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawRectangle(float x, float y, float width, float height, PaintMode mode)
		{	
		}


		/// <summary>
		/// Draws a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh)
		{

		}

		/// <summary>
		/// Fills a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		public void FillRoundRect(float x, float y, float width, float height, float ew, float eh)
		{
		}

		/// <summary>
		/// Clips to a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		public void ClipRoundRect(float x, float y, float width, float height, float ew, float eh)
		{

		}

		/// <summary>
		/// Draws a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode)
		{

		}

		/// <summary>
		/// Draws a line
		/// </summary>
		/// <param name="x1">X-coordinate of the first line point [points]</param>
		/// <param name="y1">Y-coordinate of the first line point [points]</param>
		/// <param name="x2">X-coordinate of the second line point [points]</param>
		/// <param name="y2">Y-coordinate of the second line point [points]</param>
		public void DrawLine(float x1, float y1, float x2, float y2)
		{
		}

		/// <summary>
		/// Draws lines
		/// </summary>
		/// <param name="points">Bezier control points</param>
		public void DrawLines(PointCollection points)
		{
		}

		/// <summary>
		/// Draws a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		public void DrawPolygon(PointCollection points)
		{
		}

		/// <summary>
		/// Fills a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		public void FillPolygon(PointCollection points)
		{
		}

		/// <summary>
		/// Clips to a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		public void ClipPolygon(PointCollection points)
		{
		}

		/// <summary>
		/// Draws a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		/// <param name="mode">PaintMode</param>
		public void DrawPolygon(PointCollection points, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		public void DrawEllipse(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Fills an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		public void FillEllipse(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Clips to an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		public void ClipEllipse(float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Draws an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawEllipse(float x, float y, float width, float height, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Fills an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void FillArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Clips to an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Draws an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Fills a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void FillPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Clips to a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Draws a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Fills a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void FillChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Clips to a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		public void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle)
		{
		}

		/// <summary>
		/// Draws a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		/// <param name="mode">PaintMode</param>
		public void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws a curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		public void DrawCurve(PointCollection points, float tension)
		{
		}

		/// <summary>
		/// Draws a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		public void DrawClosedCurve(PointCollection points, float tension)
		{
		}

		/// <summary>
		/// Fills a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		public void FillClosedCurve(PointCollection points, float tension)
		{
		}

		/// <summary>
		/// Clips to a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		public void ClipClosedCurve(PointCollection points, float tension)
		{
		}

		/// <summary>
		/// Draws a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		/// <param name="mode">PaintMode</param>
		public void DrawClosedCurve(PointCollection points, float tension, PaintMode mode)
		{
		}

		/// <summary>
		/// Draws a bezier
		/// </summary>
		/// <param name="x1">X-coordinate of the start point [points]</param>
		/// <param name="y1">Y-coordinate of the start point [points]</param>
		/// <param name="x2">X-coordinate of the first control point [points]</param>
		/// <param name="y2">Y-coordinate of the first control point [points]</param>
		/// <param name="x3">X-coordinate of the second control point [points]</param>
		/// <param name="y3">Y-coordinate of the second control point [points]</param>
		/// <param name="x4">X-coordinate of the end point [points]</param>
		/// <param name="y4">Y-coordinate of the end point [points]</param>
		public void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4)
		{
		}

		/// <summary>
		/// Draws bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		public void DrawBeziers(PointCollection points)
		{
		}

		/// <summary>
		/// Fills bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		public void FillBeziers(PointCollection points)
		{
		}

		/// <summary>
		/// Clips to bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		public void ClipBeziers(PointCollection points)
		{
		}

		/// <summary>
		/// Draws bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		/// <param name="mode">PaintMode</param>
		public void DrawBeziers(PointCollection points, PaintMode mode)
		{
		}

		/// <summary>
		/// Creates a new shape
		/// </summary>
		/// <param name="mode">PaintMode</param>
		public void StartShape(PaintMode mode)
		{
		}

		/// <summary>
		/// Sets a new current point for use in a shape
		/// </summary>
		/// <param name="x">X-coordinate of the point [points]</param>
		/// <param name="y">Y-coordinate of the point [points]</param>
		public void MoveTo(float x, float y)
		{
		}

		/// <summary>
		/// Creates a line from the current point to the current point plus offset
		/// </summary>
		/// <param name="x">X-coordinate of the point [points]</param>
		/// <param name="y">Y-coordinate of the point [points]</param>
		public void LineTo(float x, float y)
		{
		}

		/// <summary>
		/// Creates a curve from the current position to the specified end point using the specified control points.
		/// </summary>
		/// <param name="x1">X-coordinate of the first control point [points]</param>
		/// <param name="y1">Y-coordinate of the first control point [points]</param>
		/// <param name="x2">X-coordinate of the second control point [points]</param>
		/// <param name="y2">Y-coordinate of the second control point [points]</param>
		/// <param name="x3">X-coordinate of the end point [points]</param>
		/// <param name="y3">Y-coordinate of the end point [points]</param>
		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
		}

		/// <summary>
		/// Appends a line from the current point to the last starting point of the current shape
		/// </summary>
		public void ClosePath()
		{
		}

		/// <summary>
		/// Ends the current shape
		/// </summary>
		public void EndShape()
		{
		}

		/// <summary>
		/// Draws an image
		/// </summary>
		/// <param name="image">Image to draw</param>
		/// <param name="x">X-coordinate of the image [points]</param>
		/// <param name="y">Y-coordinate of the image [points]</param>
		/// <param name="width">Image width [points]</param>
		/// <param name="height">Image height [points]</param>
		public void DrawImage(Image image, float x, float y, float width, float height)
		{
		}

		/// <summary>
		/// Flushes graphics and resets the current image, pen, and brush
		/// </summary>
		public void Flush()
		{
			// Font is set last through its setter, which also clears the parsed font.
			Pen = null;
			Brush = null;
			Font = null;
		}

		#endregion
	}
}
