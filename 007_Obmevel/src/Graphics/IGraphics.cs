namespace Obmevel.Graphics
{
	/// <summary>
	/// Basic graphics interface
	/// </summary>
	public interface IGraphics
	{
		/// <summary>
		/// Gets or sets the font to use for text operations.
		/// </summary>
		Font Font { get; set; }

		/// <summary>
		/// Gets or sets the brush to use for fill operations.
		/// </summary>
		Brush Brush { get; set; }

		/// <summary>
		/// Gets or sets the pen to use for stroke operations.
		/// </summary>
		Pen Pen { get; set; }

		/// <summary>
		/// Gets FontMetrics of the current font
		/// </summary>
		FontMetrics FontMetrics { get; }

		/// <summary>
		/// Gets current transformation
		/// </summary>
		Matrix Transformation { get; }

		/// <summary>
		/// Indicates whether we are in hyperlink mode
		/// </summary>
		bool HyperlinkStarted { get; }

		/// <summary>
		/// Gets or sets additional character spacing
		/// </summary>
		float CharSpacing { get; set; }

		/// <summary>
		/// Gets or sets the fill rule for filling the interior of the shape
		/// </summary>
		bool AlternateFill { get; set; }

		/// <summary>
		/// Saves the current clip
		/// </summary>
		/// <param name="x">x-coordinate of the rect [points]</param>
		/// <param name="y">y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		void SaveClip(float x, float y, float width, float height);

		/// <summary>
		/// Restores the clip
		/// </summary>
		void RestoreClip();

		/// <summary>
		/// Save the current graphics state
		/// </summary>
		void SaveState();

		/// <summary>
		/// Resotres the graphics state
		/// </summary>
		void RestoreState();

		/// <summary>
		/// Transforms the graphics origin and axes.
		/// </summary>
		/// <param name="matrix">Matrix</param>
		void Transform(Matrix matrix);

		/// <summary>
		/// Translates the graphics origin.
		/// </summary>
		/// <param name="offsetX">Offset in x-direction</param>
		/// <param name="offsetY">Offset in y-direction</param>
		void Translate(float offsetX, float offsetY);

		/// <summary>
		/// Rotates the graphics axes. The rotation is centered at point X, Y.
		/// </summary>
		/// <param name="centerX">X-coordinate [points]</param>
		/// <param name="centerY">Y-coordinate [points]</param>
		/// <param name="angle">Angle [degrees]</param>
		void Rotate(float centerX, float centerY, float angle);

		/// <summary>
		/// Scales the graphics axes. 
		/// </summary>
		/// <param name="scaleX">Scaling factor in x-direction</param>
		/// <param name="scaleY">Scaling factor in y-direction</param>
		void Scale(float scaleX, float scaleY);

		/// <summary>
		/// Sheares the graphics axes. 
		/// </summary>
		/// <param name="shearX">Shear factor in x-direction</param>
		/// <param name="shearY">Shear factor in y-direction</param>
		void Shear(float shearX, float shearY);

		/// <summary>
		/// Skews the graphics axes. 
		/// </summary>
		/// <param name="skewX">Skew angle in x-direction</param>
		/// <param name="skewY">Skew angle in y-direction</param>
		void Skew(float skewX, float skewY);

		/// <summary>
		/// Formats subsequent text as a web link
		/// </summary>
		/// <param name="reference">Link reference</param>
		void StartHyperlink(string reference);

		/// <summary>
		/// Formats subsequent text as a web link
		/// </summary>
		/// <param name="pageIndex">Page index</param>
		/// <param name="x">X-coordinate of the link [points]</param>
		/// <param name="y">Y-coordinate of the link [points]</param>
		void StartHyperlink(int pageIndex, float x, float y);

		/// <summary>
		/// Ends the current hyperlink
		/// </summary>
		void EndHyperlink();

		/// <summary>
		/// Creates a hyperlink area
		/// </summary>
		/// <param name="x">X-coordinate of the link [points]</param>
		/// <param name="y">Y-coordinate of the link [points]</param>
		/// <param name="width">Link width [points]</param>
		/// <param name="height">Link height [points]</param>
		void HyperlinkArea(float x, float y, float width, float height);

		/// <summary>
		/// Gets the width of a character in the current font
		/// </summary>
		/// <param name="ch">Character</param>
		/// <returns>Character width [points]</returns>
		float CharWidth(char ch);

		/// <summary>
		/// Gets the width of a string in the current font
		/// </summary>
		/// <param name="text">String</param>
		/// <returns>String width [points]</returns>
		float StringWidth(string text);

		/// <summary>
		/// Draws a text string
		/// </summary>
		/// <param name="x">X-coordinate of the text [points]</param>
		/// <param name="y">Y-coordinate of the text [points]</param>
		/// <param name="text">Text</param>
		void DrawString(float x, float y, string text);

		/// <summary>
		/// Draws a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		void DrawRectangle(float x, float y, float width, float height);

		/// <summary>
		/// Draws a rectangle
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="mode">PaintMode</param>
		void DrawRectangle(float x, float y, float width, float height, PaintMode mode);

		/// <summary>
		/// Draws a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		void DrawRoundRect(float x, float y, float width, float height, float ew, float eh);

		/// <summary>
		/// Fills a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		void FillRoundRect(float x, float y, float width, float height, float ew, float eh);

		/// <summary>
		/// Clips to a round rect
		/// </summary>
		/// <param name="x">X-coordinate of the rect [points]</param>
		/// <param name="y">Y-coordinate of the rect [points]</param>
		/// <param name="width">Width [points]</param>
		/// <param name="height">Height [points]</param>
		/// <param name="ew">Round horizontal width [points]</param>
		/// <param name="eh">Round vertical width [points]</param>
		void ClipRoundRect(float x, float y, float width, float height, float ew, float eh);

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
		void DrawRoundRect(float x, float y, float width, float height, float ew, float eh, PaintMode mode);

		/// <summary>
		/// Draws a line
		/// </summary>
		/// <param name="x1">X-coordinate of the first line point [points]</param>
		/// <param name="y1">Y-coordinate of the first line point [points]</param>
		/// <param name="x2">X-coordinate of the second line point [points]</param>
		/// <param name="y2">Y-coordinate of the second line point [points]</param>
		void DrawLine(float x1, float y1, float x2, float y2);

		/// <summary>
		/// Draws lines
		/// </summary>
		/// <param name="points">Bezier control points</param>
		void DrawLines(PointCollection points);

		/// <summary>
		/// Draws a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		void DrawPolygon(PointCollection points);

		/// <summary>
		/// Fills a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		void FillPolygon(PointCollection points);

		/// <summary>
		/// Clips to a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		void ClipPolygon(PointCollection points);

		/// <summary>
		/// Draws a polygon
		/// </summary>
		/// <param name="points">Polygon points</param>
		/// <param name="mode">PaintMode</param>
		void DrawPolygon(PointCollection points, PaintMode mode);

		/// <summary>
		/// Draws an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		void DrawEllipse(float x, float y, float width, float height);

		/// <summary>
		/// Draws an ellipse
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="mode">PaintMode</param>
		void DrawEllipse(float x, float y, float width, float height, PaintMode mode);

		/// <summary>
		/// Draws an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Fills an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void FillArc(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Clips to an arc
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void ClipArc(float x, float y, float width, float height, float startAngle, float endAngle);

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
		void DrawArc(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode);

		/// <summary>
		/// Draws a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Fills a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void FillPie(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Clips to a pie
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void ClipPie(float x, float y, float width, float height, float startAngle, float endAngle);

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
		void DrawPie(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode);

		/// <summary>
		/// Draws a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Fills a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void FillChord(float x, float y, float width, float height, float startAngle, float endAngle);

		/// <summary>
		/// Clips to a chord
		/// </summary>
		/// <param name="x">X-coordinate of the ellipse [points]</param>
		/// <param name="y">Y-coordinate of the ellipse [points]</param>
		/// <param name="width">Width of the ellipse [points]</param>
		/// <param name="height">Height of the ellipse [points]</param>
		/// <param name="startAngle">Start angle [degrees]</param>
		/// <param name="endAngle">End angle [degrees]</param>
		void ClipChord(float x, float y, float width, float height, float startAngle, float endAngle);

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
		void DrawChord(float x, float y, float width, float height, float startAngle, float endAngle, PaintMode mode);

		/// <summary>
		/// Draws a curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		void DrawCurve(PointCollection points, float tension);

		/// <summary>
		/// Draws a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		void DrawClosedCurve(PointCollection points, float tension);

		/// <summary>
		/// Fills a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		void FillClosedCurve(PointCollection points, float tension);

		/// <summary>
		/// Clips to a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		void ClipClosedCurve(PointCollection points, float tension);

		/// <summary>
		/// Draws a closed curve defined by an array of points
		/// </summary>
		/// <param name="points">Points</param>
		/// <param name="tension">Tension</param>
		/// <param name="mode">PaintMode</param>
		void DrawClosedCurve(PointCollection points, float tension, PaintMode mode);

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
		void DrawBezier(float x1, float y1, float x2, float y2, float x3, float y3, float x4, float y4);

		/// <summary>
		/// Draws bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		void DrawBeziers(PointCollection points);

		/// <summary>
		/// Fills bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		void FillBeziers(PointCollection points);

		/// <summary>
		/// Clips to bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		void ClipBeziers(PointCollection points);

		/// <summary>
		/// Draws bezier curves
		/// </summary>
		/// <param name="points">Bezier control points</param>
		/// <param name="mode">PaintMode</param>
		void DrawBeziers(PointCollection points, PaintMode mode);

		/// <summary>
		/// Creates a new shape
		/// </summary>
		/// <param name="mode">PaintMode</param>
		void StartShape(PaintMode mode);

		/// <summary>
		/// Sets a new current point for use in a shape
		/// </summary>
		/// <param name="x">X-coordinate of the point [points]</param>
		/// <param name="y">Y-coordinate of the point [points]</param>
		void MoveTo(float x, float y);

		/// <summary>
		/// Creates a line from the current point to the current point plus offset
		/// </summary>
		/// <param name="x">X-coordinate of the point [points]</param>
		/// <param name="y">Y-coordinate of the point [points]</param>
		void LineTo(float x, float y);

		/// <summary>
		/// Creates a curve from the current position to the specified end point using the specified control points.
		/// </summary>
		/// <param name="x1">X-coordinate of the first control point [points]</param>
		/// <param name="y1">Y-coordinate of the first control point [points]</param>
		/// <param name="x2">X-coordinate of the second control point [points]</param>
		/// <param name="y2">Y-coordinate of the second control point [points]</param>
		/// <param name="x3">X-coordinate of the end point [points]</param>
		/// <param name="y3">Y-coordinate of the end point [points]</param>
		void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3);

		/// <summary>
		/// Appends a line from the current point to the last starting point of the current shape
		/// </summary>
		void ClosePath();

		/// <summary>
		/// Ends the current shape
		/// </summary>
		void EndShape();

		/// <summary>
		/// Draws an image
		/// </summary>
		/// <param name="image">Image to draw</param>
		/// <param name="x">X-coordinate of the image [points]</param>
		/// <param name="y">Y-coordinate of the image [points]</param>
		/// <param name="width">Image width [points]</param>
		/// <param name="height">Image height [points]</param>
		void DrawImage(Image image, float x, float y, float width, float height);

		/// <summary>
		/// Flushes graphics and resets the current image, pen, and brush
		/// </summary>
		void Flush();
	}
}
