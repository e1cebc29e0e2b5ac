/*
 * Replays a recorded drawing stream onto an IGraphics target. Draw finds where the canvas sits in
 * the view, translates the graphics there inside a saved state, and passes the stream and its
 * owning report to Playback. Playback reads one opcode byte at a time. For each opcode it reads
 * that operation's operands in a fixed order and calls the matching IGraphics method. Fonts,
 * brushes, pens and images arrive as int indexes into the report's tables. Nothing in the stream
 * marks where one operation ends, so each case's read order must match the order the stream was
 * written in.
 */
using System;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Utils;
using R = Obmevel.Report;

namespace Obmevel.Report.Projection.Canvas
{
	internal class Canvas : Area
	{
		/// <summary>
		/// Source canvas: supplies the recorded byte stream and the report whose resource tables
		/// and ids the opcodes refer to.
		/// </summary>
		private R.Canvas _canvas;

		public Canvas(R.Canvas canvas)
		{
			_canvas = canvas;
		}

		public override void Draw(IGraphics graphics)
		{
			// An empty or negative extent draws nothing, and the stream is not read at all in that
			// case.
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X;
			float Y = point.Y;
			
			// Stream coordinates are relative to the canvas, so the whole recording is shifted
			// once here rather than per call. Example: ClientToView(0,0) = (10,20) with a scene
			// Left/Top of (5,5) gives a translation of (15,25).
			float x = X + _scene.Left;
			float y = Y + _scene.Top;
			// SaveState and RestoreState bracket the translation so it does not carry over to
			// areas drawn after this one.
			graphics.SaveState();
			graphics.Translate(x, y);
			Playback(graphics, _canvas.Stream, _canvas.Report);
			graphics.RestoreState();
		}

		private static void Playback(IGraphics graphics, Stream stream, Report report)
		{
			// The reader is rewound to the start on every call, so each Draw replays the whole
			// recording instead of continuing from where the last one stopped.
			Obmevel.Report.Canvas.Reader crb = new Obmevel.Report.Canvas.Reader(stream);
			crb.Stream.Position = 0;
			while (true)
			{
				// ReadByte returns -1 at the end of the stream, which ends the loop. An opcode not
				// listed below matches no case, and the next byte is then read as an opcode.
				int b = crb.ReadByte();
				if (b == -1)
					break;

				switch (b)
				{
					// Font
					case R.Canvas.Functions.Font:
					{
						// The operand is an index into report.Fonts, not the font itself; the
						// Reset variants below clear the property to null instead.
						graphics.Font = report.Fonts[crb.ReadInt()];
						break;
					}
					// No Font
					case R.Canvas.Functions.ResetFont:
					{
						graphics.Font = null;
						break;
					}
					// Brush
					case R.Canvas.Functions.Brush:
					{
						graphics.Brush = report.Brushes[crb.ReadInt()];
						break;
					}
					// No Brush
					case R.Canvas.Functions.ResetBrush:
					{
						graphics.Brush = null;
						break;
					}
					// Pen
					case R.Canvas.Functions.Pen:
					{
						graphics.Pen = report.Pens[crb.ReadInt()];
						break;
					}
					// No Pen
					case R.Canvas.Functions.ResetPen:
					{
						graphics.Pen = null;
						break;
					}
					// CharSpacing
					case R.Canvas.Functions.CharSpacing:
					{
						graphics.CharSpacing = crb.ReadFloat();
						break;
					}
					// AlternateFill
					case R.Canvas.Functions.AlternateFill:
					{
						graphics.AlternateFill = crb.ReadBoolean();
						break;
					}
					// SaveClip
					case R.Canvas.Functions.SaveClip:
					{
						// Clip operands are x, y, width and height in that order. RestoreClip is a
						// separate opcode with no operands.
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float w = crb.ReadFloat();
						float h = crb.ReadFloat();
						graphics.SaveClip(x, y, w, h);
						break;
					}
					// RestoreClip
					case R.Canvas.Functions.RestoreClip:
					{
						graphics.RestoreClip();
						break;
					}
					// SaveState
					case R.Canvas.Functions.SaveState:
					{
						graphics.SaveState();
						break;
					}
					// RestoreState
					case R.Canvas.Functions.RestoreState:
					{
						graphics.RestoreState();
						break;
					}
					// Transform
					case R.Canvas.Functions.Transform:
					{
						// The six floats form the Matrix in a, b, c, d, e, f order. The second one
						// is named b2 because b already holds the opcode.
						float a = crb.ReadFloat();
						float b2 = crb.ReadFloat();
						float c = crb.ReadFloat();
						float d = crb.ReadFloat();
						float e = crb.ReadFloat();
						float f = crb.ReadFloat();
						graphics.Transform(new Matrix(a, b2, c, d, e, f));
						break;
					}
					// Start Hyperlink
					case R.Canvas.Functions.StartHyperlink:
					{
						// A leading boolean chooses the form. True means a string target follows;
						// false means a page index, x and y follow directly.
						if (crb.ReadBoolean())
						{
							string url = crb.ReadString();
							// Substring(5) drops the five-character "Page:" prefix. One value
							// selects the page, two add y, three add x and y. Example: "Page:3"
							// calls StartHyperlink(2, 0, 0), because the stored number is 1-based
							// and the call takes page-1. Any other count keeps page 1 at (0, 0).
							if (url.StartsWith("Page:"))
							{
								string[] values = Converter.Split(url.Substring(5));
								int page = 1;
								float x = 0, y = 0;
								switch (values.Length)
								{
									case 1:
										page = Converter.ToInt(values[0]);
										break;
									case 2:
										page = Converter.ToInt(values[0]);
										y = Converter.ToPoints(values[1]);
										break;
									case 3:
										page = Converter.ToInt(values[0]);
										x = Converter.ToPoints(values[1]);
										y = Converter.ToPoints(values[2]);
										break;
								}
								graphics.StartHyperlink(page-1, x, y);
							}
							else if (report.Ids.ContainsKey(url))
							{
								// Other strings are looked up as report ids. When the id has no
								// destination, break leaves the switch without starting a
								// hyperlink, and playback continues with the next opcode.
								Destination destination = report.Ids[url].GetDestination();
								if (destination == null)
									break;

								graphics.StartHyperlink(destination.Page.AbsoluteIndex, destination.X, destination.Y);
							}
							else
							{
								// A string that is neither a page target nor a known id is passed
								// on unchanged as the link target.
								graphics.StartHyperlink(url);
							}
						}
						else
						{
							// This index is passed on as stored, with no 1-based adjustment,
							// unlike the "Page:" form.
							int index = crb.ReadInt();
							float x = crb.ReadFloat();
							float y = crb.ReadFloat();
							graphics.StartHyperlink(index, x, y);
						}
						break;
					}
					// End Hyperlink
					case R.Canvas.Functions.EndHyperlink:
					{
						graphics.EndHyperlink();
						break;
					}
					// Hyperlink Area
					case R.Canvas.Functions.HyperlinkArea:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float w = crb.ReadFloat();
						float h = crb.ReadFloat();

						graphics.HyperlinkArea(x, y, w, h);
						break;
					}
					// String
					case R.Canvas.Functions.DrawString:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						string text = crb.ReadString();
						graphics.DrawString(x, y, text);
						break;
					}
					// Rectangle
					case R.Canvas.Functions.DrawRectangle:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						// PaintMode is stored as a single byte after the geometry and cast
						// directly, so PaintMode's numeric values must match those used when the
						// stream was written.
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawRectangle(x, y, width, height, mode);
						break;
					}
					// Rrectangle
					case R.Canvas.Functions.DrawRoundRect:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						float arcWidth = crb.ReadFloat();
						float arcHeight = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawRoundRect(x, y, width, height, arcWidth, arcHeight, mode);
						break;
					}
					// Line
					case R.Canvas.Functions.DrawLine:
					{
						float x1 = crb.ReadFloat();
						float y1 = crb.ReadFloat();
						float x2 = crb.ReadFloat();
						float y2 = crb.ReadFloat();
						graphics.DrawLine(x1, y1, x2, y2);
						break;
					}
					// Lines
					case R.Canvas.Functions.DrawLines:
					{
						PointCollection points = crb.ReadPoints();
						graphics.DrawLines(points);
						break;
					}
					// Polygon
					case R.Canvas.Functions.DrawPolygon:
					{
						PointCollection points = crb.ReadPoints();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawPolygon(points, mode);
						break;
					}
					// Ellipse
					case R.Canvas.Functions.DrawEllipse:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawEllipse(x, y, width, height, mode);
						break;
					}
					// Arc
					case R.Canvas.Functions.DrawArc:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						float startAngle = crb.ReadFloat();
						float arcAngle = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawArc(x, y, width, height, startAngle, arcAngle, mode);
						break;
					}
					// Pie
					case R.Canvas.Functions.DrawPie:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						float startAngle = crb.ReadFloat();
						float arcAngle = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawPie(x, y, width, height, startAngle, arcAngle, mode);
						break;
					}
					// Chord
					case R.Canvas.Functions.DrawChord:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						float startAngle = crb.ReadFloat();
						float arcAngle = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawChord(x, y, width, height, startAngle, arcAngle, mode);
						break;
					}
					// Curve
					case R.Canvas.Functions.DrawCurve:
					{
						PointCollection points = crb.ReadPoints();
						float tension = crb.ReadFloat();
						graphics.DrawCurve(points, tension);
						break;
					}
					// ClosedCurve
					case R.Canvas.Functions.DrawClosedCurve:
					{
						PointCollection points = crb.ReadPoints();
						float tension = crb.ReadFloat();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawClosedCurve(points, tension, mode);
						break;
					}
					// Bezier
					case R.Canvas.Functions.DrawBezier:
					{
						// A single Bezier carries its four points as eight floats, x then y for
						// each point.
						float a1 = crb.ReadFloat();
						float b1 = crb.ReadFloat();
						float a2 = crb.ReadFloat();
						float b2 = crb.ReadFloat();
						float a3 = crb.ReadFloat();
						float b3 = crb.ReadFloat();
						float a4 = crb.ReadFloat();
						float b4 = crb.ReadFloat();
						graphics.DrawBezier(a1, b1, a2, b2, a3, b3, a4, b4);
						break;
					}
					// Beziers
					case R.Canvas.Functions.DrawBeziers:
					{
						PointCollection points = crb.ReadPoints();
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.DrawBeziers(points, mode);
						break;
					}
					// Shape
					case R.Canvas.Functions.StartShape:
					{
						// StartShape opens a shape that the following MoveTo, LineTo, CurveTo and
						// ClosePath opcodes build, up to an EndShape opcode.
						PaintMode mode = (PaintMode)crb.ReadByte();
						graphics.StartShape(mode);
						break;
					}
					// MoveTo
					case R.Canvas.Functions.MoveTo:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						graphics.MoveTo(x, y);
						break;
					}
					// LineTo
					case R.Canvas.Functions.LineTo:
					{
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						graphics.LineTo(x, y);
						break;
					}
					// CurveTo
					case R.Canvas.Functions.CurveTo:
					{
						float x1 = crb.ReadFloat();
						float y1 = crb.ReadFloat();
						float x2 = crb.ReadFloat();
						float y2 = crb.ReadFloat();
						float x3 = crb.ReadFloat();
						float y3 = crb.ReadFloat();
						graphics.CurveTo(x1, y1, x2, y2, x3, y3);
						break;
					}
					// ClosePath
					case R.Canvas.Functions.ClosePath:
					{
						graphics.ClosePath();
						break;
					}
					// EndShape
					case R.Canvas.Functions.EndShape:
					{
						graphics.EndShape();
						break;
					}
					// Image
					case R.Canvas.Functions.DrawImage:
					{
						// The image index is read before the rectangle, matching the write order.
						Obmevel.Graphics.Image image = report.Images[crb.ReadInt()];
						float x = crb.ReadFloat();
						float y = crb.ReadFloat();
						float width = crb.ReadFloat();
						float height = crb.ReadFloat();
						graphics.DrawImage(image, x, y, width, height);
						break;
					}
				}
			}
		}
	}
}
