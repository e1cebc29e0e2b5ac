/*
 * Models a rectangular, optionally rotated box placed in its parent composition's coordinates, and
 * paints it through an IGraphics as a clip, a background, a foreground and borders. Position is
 * relative: LeftOffset and TopOffset add up the Left and Top of every ancestor, and ClientToView
 * and ViewToClient add or remove that sum to move between local and page-level coordinates.
 * ResetScene derives the inner Scene box from Width, Height, half of each border pen and the
 * paddings. Subclasses draw into that box, and ResidualHeight measures how much of it is left
 * below ActiveHeight. The static helpers are shared with Composition, which calls them in a
 * different order around its children.
 */
using System;

namespace Obmevel.Report.Projection
{
	internal class Area
	{
		public const int MaxWidth = 65535;
		public const int MaxHeight = 65535;

		/// <summary>
		/// _page only matters on a root area; once Parent is set, the Page getter asks the parent
		/// instead.
		/// </summary>
		protected Page _page;
		/// <summary>
		/// The inner content box is created once here and changed in place by ResetScene; the Scene
		/// property returns this same instance.
		/// </summary>
		protected Scene _scene;

		/// <summary>
		/// Left and Top are in the parent's client space; the parent's own position is added only
		/// when converting to view coordinates.
		/// </summary>
		public float Left { get; set; }
		public float Top { get; set; }

		public float Width { get; set; }
		public float Height { get; set; }

		/// <summary>
		/// ActiveHeight is the height already used inside the scene; ResidualHeight subtracts it,
		/// and Composition.Mark and Rollback save and restore it.
		/// </summary>
		public float ActiveHeight { get; set; }
		/// <summary>
		/// GetBounds rotates about (Left, Top) by this angle, and Composition.Draw rotates the
		/// graphics about the child's top-left before drawing it; Draw here applies no rotation
		/// itself.
		/// </summary>
		public float Angle { get; set; }

		public Borders Borders { get; set; }
		public Spacings Spacings { get; set; }
		public Paddings Paddings { get; set; }

		public Background Background { get; set; }
		public Foreground Foreground { get; set; }

		/// <summary>
		/// Nesting goes through Parent: offsets and Page are both resolved along this chain.
		/// </summary>
		public Composition Parent { get; set; }

		/// <summary>
		/// The Scene starts all zero, so call ResetScene after setting size and style for it to
		/// reflect Width, Height, borders and paddings.
		/// </summary>
		public Area()
		{
			_scene = new Scene();

			Borders = Element.DefaultBorders;
			Spacings = Element.DefaultSpacings;
			Paddings = Element.DefaultPaddings;
			Background = Element.DefaultBackground;
			Foreground = Element.DefaultForeground;
		}

		/// <summary>
		/// Page resolves recursively to the root of the Parent chain, so every area in a tree
		/// reports the page set on its outermost composition; Page.AddComposition sets it there.
		/// </summary>
		public Page Page
		{
			get
			{
				if (Parent != null) {
					return Parent.Page;
				}
				return _page;
			}
			set
			{
				_page = value;
			}
		}

		public Scene Scene
		{
			get { return _scene; }
		}

		/// <summary>
		/// ResidualHeight is the vertical room left in the scene, and it turns negative once
		/// ActiveHeight exceeds Scene.Height; it is meaningful only after ResetScene has sized the
		/// scene.
		/// </summary>
		public float ResidualHeight
		{
			get { return _scene.Height - ActiveHeight; }
		}

		/// <summary>
		/// LeftOffset is the sum of every ancestor's Left, excluding this area's own Left. Example:
		/// a parent with Left 10 inside a root with Left 20 gives 10 + (20 + 0) = 30.
		/// </summary>
		public float LeftOffset
		{
			get
			{
				if (Parent != null) {
					return Parent.Left + Parent.LeftOffset;
				}
				return 0;
			}
		}

		/// <summary>
		/// TopOffset follows the same recursion over the Top values, and a root area returns 0.
		/// </summary>
		public float TopOffset
		{
			get
			{
				if (Parent != null) {
					return Parent.Top + Parent.TopOffset;
				}
				return 0;
			}
		}

		/// <summary>
		/// Converts local coordinates to page coordinates by adding the ancestors' offset and this
		/// area's own Left and Top. With LeftOffset 30 and Left 5, client x 2 maps to view x 37.
		/// </summary>
		public Obmevel.Graphics.Point ClientToView(float x, float y)
		{
			return new Obmevel.Graphics.Point(x + LeftOffset + Left, y + TopOffset + Top);
		}

		public Obmevel.Graphics.Point ClientToView(Obmevel.Graphics.Point position)
		{
			return new Obmevel.Graphics.Point(position.X + LeftOffset + Left, position.Y + TopOffset + Top);
		}

		/// <summary>
		/// Inverse of ClientToView: it subtracts the same sums, so converting a point there and
		/// back returns it up to float rounding.
		/// </summary>
		public Obmevel.Graphics.Point ViewToClient(float x, float y)
		{
			return new Obmevel.Graphics.Point(x - LeftOffset - Left, y - TopOffset - Top);
		}

		public Obmevel.Graphics.Point ViewToClient(Obmevel.Graphics.Point position)
		{
			return new Obmevel.Graphics.Point(position.X - LeftOffset - Left, position.Y - TopOffset - Top);
		}

		/// <summary>
		/// Rebuilds the scene from scratch, so repeated calls do not pile up insets. Half of each
		/// border pen width is inset, matching a stroke centred on the area's edge; the right and
		/// bottom pens shrink the size without moving the origin. Example: Width 100, left and
		/// right pens 2 wide, and paddings 5 and 5 give Scene.Left 1 + 5 = 6 and Scene.Width 100 -
		/// 1 - 1 - 10 = 88.
		/// </summary>
		public virtual void ResetScene()
		{
			_scene.Left = 0;
			_scene.Top = 0;
			_scene.Width = Width;
			_scene.Height = Height;

			// A side whose Pen is null adds no inset.
			var left = Borders.GetLeft();
			var right = Borders.GetRight();
			var top = Borders.GetTop();
			var bottom = Borders.GetBottom();

			if (left.Pen != null) {
				_scene.Left += left.Pen.Width / 2.0f;
				_scene.Width -= left.Pen.Width / 2.0f;
			}
			if (top.Pen != null) {
				_scene.Top += top.Pen.Width / 2.0f;
				_scene.Height -= top.Pen.Width / 2.0f;
			}
			if (right.Pen != null) {
				_scene.Width -= right.Pen.Width / 2.0f;
			}
			if (bottom.Pen != null) {
				_scene.Height -= bottom.Pen.Width / 2.0f;
			}

			// Paddings are applied after the border insets, so they are measured from the inner
			// half of the border.
			_scene.Left += Paddings.Left;
			_scene.Top += Paddings.Top;
			_scene.Width -= Paddings.Left + Paddings.Right;
			_scene.Height -= Paddings.Top + Paddings.Bottom;
		}

		/// <summary>
		/// Returns an axis-aligned box around the area, grown by its spacings and rotated by Angle
		/// about (Left, Top). The four corners are transformed and unioned, starting from a
		/// zero-size rectangle at the first corner. The result is in the parent's client
		/// coordinates, since no offsets are added.
		/// </summary>
		public virtual Obmevel.Graphics.Rectangle GetBounds(Obmevel.Graphics.IGraphics graphics)
		{
			var matrix = new Obmevel.Graphics.Matrix();
			matrix.RotateAt(Angle, new Obmevel.Graphics.Point(Left, Top));

			var p = matrix.TransformPoint(Left - Spacings.Left, Top - Spacings.Top);
			var r = new Obmevel.Graphics.Rectangle(p.X, p.Y, 0, 0);
			p = matrix.TransformPoint(Left + Width + Spacings.Right, Top - Spacings.Top);
			r = r.Union(p.X, p.Y);
			p = matrix.TransformPoint(Left + Width + Spacings.Right, Top + Height + Spacings.Bottom);
			r = r.Union(p.X, p.Y);
			p = matrix.TransformPoint(Left - Spacings.Left, Top + Height + Spacings.Bottom);
			return r.Union(p.X, p.Y);
		}

		/// <summary>
		/// Paints the full Width by Height box, not just the scene, at its view position; an empty
		/// or negative size draws nothing.
		/// </summary>
		public virtual void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) {
				return;
			}

			// SaveState and RestoreState bracket the clip and all paint calls, so the two must
			// stay paired.
			graphics.SaveState();

			var p = ClientToView(0, 0);

			var left = p.X;
			var top = p.Y;

			// Clip regions
			ClipBounds(graphics, left, top, Width, Height, Borders);

			// Background
			DrawBackground(graphics, left, top, Width, Height, Background);

			// Foreground
			DrawForeground(graphics, left, top, Width, Height, Foreground);

			// Borders
			DrawBorders(graphics, left, top, Width, Height, Borders);

			graphics.RestoreState();
		}

		// Helpers
		public static void ClipBounds(Obmevel.Graphics.IGraphics graphics, float left, float top, float width, float height, Borders borders)
		{
			// Builds a clip path of the box, with each corner rounded by its radius. When all four
			// radii are zero the path is a plain rectangle. Otherwise the outline runs clockwise
			// from the end of the top-left arc: straight edges join the tangent points, and each
			// corner with a positive radius gets a cubic curve. A corner with radius 0 adds only
			// its sharp point, because the two neighbouring edge endpoints meet there.
			var corners = borders.GetCorners();
			var topLeft = corners.GetTopLeft();
			var topRight = corners.GetTopRight();
			var bottomLeft = corners.GetBottomLeft();
			var bottomRight = corners.GetBottomRight();

			var tlr = topLeft.Radius;
			var trr = topRight.Radius;
			var brr = bottomRight.Radius;
			var blr = bottomLeft.Radius;

			// Everything between StartShape and EndShape forms one clip shape.
			graphics.StartShape(Obmevel.Graphics.PaintMode.Clip);

			if (tlr == 0 && trr == 0 && brr == 0 && blr == 0) {
				var l = left;
				var t = top;
				var r = l + width;
				var b = t + height;

				graphics.MoveTo(l, t);
				graphics.LineTo(r, t);
				graphics.LineTo(r, b);
				graphics.LineTo(l, b);
				graphics.ClosePath();
			} else {
				var l = left;
				var t = top;

				// These are the tangent points where each straight edge meets a corner arc, named
				// by edge: t for top, x/y for right, b for bottom, l for left.
				var tx1 = l + tlr;
				var ty1 = t;

				var tx2 = l + width - trr;
				var ty2 = t;

				var x1 = l + width;
				var y1 = t + trr;

				var x2 = l + width;
				var y2 = t + height - brr;

				var bx1 = l + width - brr;
				var by1 = t + height;

				var bx2 = l + blr;
				var by2 = t + height;

				var lx1 = l;
				var ly1 = t + height - blr;

				var lx2 = l;
				var ly2 = t + tlr;

				// These are the curve control points: c for top-right, q for bottom-right, r for
				// bottom-left, s for top-left. They stay 0 for a corner without a radius and are
				// then not used.
				var cx1 = 0f;
				var cy1 = 0f;
				var cx2 = 0f;
				var cy2 = 0f;

				var qx1 = 0f;
				var qy1 = 0f;
				var qx2 = 0f;
				var qy2 = 0f;

				var rx1 = 0f;
				var ry1 = 0f;
				var rx2 = 0f;
				var ry2 = 0f;

				var sx1 = 0f;
				var sy1 = 0f;
				var sx2 = 0f;
				var sy2 = 0f;

				if (trr > 0) {
					// Each corner is a quarter circle from angle a1 to a2, with sine as x and
					// cosine as y, scaled by the radius and shifted to the corner's centre, here
					// (tx2, y1).
					var a1 = 0 * (float)Math.PI / 2.0f;
					var a2 = 1 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					// d2 is the standard cubic Bezier handle length for a circular arc, 4/3 *
					// tan(angle/4), about 0.5523 for a quarter turn. Example with trr 10: the
					// control points land at (tx2 + 5.52, t) and (l + width, t + 4.48), and the
					// curve ends at (x1, y1).
					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					cx1 = trr * (ya2 + d2 * xa2);
					cy1 = -trr * (xa2 - d2 * ya2);

					cx2 = trr * (ya1 - d2 * xa1);
					cy2 = -trr * (xa1 + d2 * ya1);

					cx1 += tx2;
					cy1 += y1;

					cx2 += tx2;
					cy2 += y1;
				}

				if (brr > 0) {
					// The bottom-right arc runs from (x2, y2) to (bx1, by1) around the centre
					// (bx1, y2).
					var a1 = 3 * (float)Math.PI / 2.0f;
					var a2 = 2 * (float)Math.PI;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					qx1 = brr * (ya2 + d2 * xa2);
					qy1 = -brr * (xa2 - d2 * ya2);

					qx2 = brr * (ya1 - d2 * xa1);
					qy2 = -brr * (xa1 + d2 * ya1);

					qx1 += bx1;
					qy1 += y2;

					qx2 += bx1;
					qy2 += y2;
				}

				if (blr > 0) {
					// The bottom-left arc runs from (bx2, by2) to (lx1, ly1) around the centre
					// (bx2, ly1).
					var a1 = (float)Math.PI;
					var a2 = 3 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					rx1 = blr * (ya2 + d2 * xa2);
					ry1 = -blr * (xa2 - d2 * ya2);

					rx2 = blr * (ya1 - d2 * xa1);
					ry2 = -blr * (xa1 + d2 * ya1);

					rx1 += bx2;
					ry1 += ly1;

					rx2 += bx2;
					ry2 += ly1;
				}

				if (tlr > 0) {
					// The top-left arc runs from (lx2, ly2) back to the start point (tx1, ty1)
					// around the centre (tx1, ly2).
					var a1 = 1 * (float)Math.PI / 2.0f;
					var a2 = 2 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					sx1 = tlr * (ya2 + d2 * xa2);
					sy1 = -tlr * (xa2 - d2 * ya2);

					sx2 = tlr * (ya1 - d2 * xa1);
					sy2 = -tlr * (xa1 + d2 * ya1);

					sx1 += tx1;
					sy1 += ly2;

					sx2 += tx1;
					sy2 += ly2;
				}

				// Path order is top edge, top-right, right edge, bottom-right, bottom edge,
				// bottom-left, left edge, top-left; curves are added only for positive radii.
				graphics.MoveTo(tx1, ty1);
				graphics.LineTo(tx2, ty2);

				if (trr > 0) {
					graphics.CurveTo(cx1, cy1, cx2, cy2, x1, y1);
				}

				graphics.LineTo(x2, y2);

				if (brr > 0) {
					graphics.CurveTo(qx1, qy1, qx2, qy2, bx1, by1);
				}

				graphics.LineTo(bx2, by2);

				if (blr > 0) {
					graphics.CurveTo(rx1, ry1, rx2, ry2, lx1, ly1);
				}

				graphics.LineTo(lx2, ly2);

				if (tlr > 0) {
					graphics.CurveTo(sx1, sy1, sx2, sy2, tx1, ty1);
				}

				graphics.ClosePath();
			}

			graphics.EndShape();
		}

		public static void DrawBackground(Obmevel.Graphics.IGraphics graphics, float left, float top, float width, float height, Background background)
		{
			// The brush fill is painted first, so a custom Drawing run next in the same box
			// appears on top; each part is skipped when null.
			if (background.Brush != null) {
				graphics.Brush = background.Brush;
				Obmevel.Graphics.Extensions.FillRectangle(graphics, left, top, width, height);
			}
			if (background.Drawing != null) {
				background.Drawing.OnDraw(graphics, left, top, width, height);
			}
		}

		public static void DrawForeground(Obmevel.Graphics.IGraphics graphics, float left, float top, float width, float height, Foreground foreground)
		{
			// Draw calls this after the background, so the foreground Drawing covers it.
			if (foreground.Drawing != null) {
				foreground.Drawing.OnDraw(graphics, left, top, width, height);
			}
		}

		public static void DrawBorders(Obmevel.Graphics.IGraphics graphics, float left, float top, float width, float height, Borders borders)
		{
			// Strokes the border outline. Each side and each rounded corner may have its own pen,
			// and a null pen leaves that part undrawn.
			var borderLeft = borders.GetLeft();
			var borderRight = borders.GetRight();
			var borderTop = borders.GetTop();
			var borderBottom = borders.GetBottom();

			var penLeft = borderLeft.Pen;
			var penRight = borderRight.Pen;
			var penTop = borderTop.Pen;
			var penBottom = borderBottom.Pen;

			var corners = borders.GetCorners();
			var cornerTopLeft = corners.GetTopLeft();
			var cornerTopRight = corners.GetTopRight();
			var cornerBottomLeft = corners.GetBottomLeft();
			var cornerBottomRight = corners.GetBottomRight();

			var penCornerTopLeft = cornerTopLeft.Pen;
			var penCornerTopRight = cornerTopRight.Pen;
			var penCornerBottomLeft = cornerBottomLeft.Pen;
			var penCornerBottomRight = cornerBottomRight.Pen;

			var tlr = cornerTopLeft.Radius;
			var trr = cornerTopRight.Radius;
			var brr = cornerBottomRight.Radius;
			var blr = cornerBottomLeft.Radius;

			float l, t, r, b;

			// Fast path: with no rounded corners and one pen on all four sides, the outline is a
			// single closed rectangle. The pens are compared by reference through the object
			// casts, so two distinct but equal pens take the slower branch.
			if (tlr == 0 && trr == 0 && brr == 0 && blr == 0 && penTop != null && (object)penTop == (object)penRight && (object)penTop == (object)penBottom && (object)penTop == (object)penLeft) {
				l = left;
				t = top;
				r = l + width;
				b = t + height;

				graphics.Pen = penTop;

				graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
				graphics.MoveTo(l, t);
				graphics.LineTo(r, t);
				graphics.LineTo(r, b);
				graphics.LineTo(l, b);
				graphics.ClosePath();
				graphics.EndShape();
			} else {
				l = left;
				t = top;

				// These are the same tangent points and control points as in ClipBounds, so the
				// borders follow the clip outline exactly.
				var tx1 = l + tlr;
				var ty1 = t;

				var tx2 = l + width - trr;
				var ty2 = t;

				var x1 = l + width;
				var y1 = t + trr;

				var x2 = l + width;
				var y2 = t + height - brr;

				var bx1 = l + width - brr;
				var by1 = t + height;

				var bx2 = l + blr;
				var by2 = t + height;

				var lx1 = l;
				var ly1 = t + height - blr;

				var lx2 = l;
				var ly2 = t + tlr;

				var cx1 = 0f;
				var cy1 = 0f;
				var cx2 = 0f;
				var cy2 = 0f;

				var qx1 = 0f;
				var qy1 = 0f;
				var qx2 = 0f;
				var qy2 = 0f;

				var rx1 = 0f;
				var ry1 = 0f;
				var rx2 = 0f;
				var ry2 = 0f;

				var sx1 = 0f;
				var sy1 = 0f;
				var sx2 = 0f;
				var sy2 = 0f;

				if (trr > 0) {
					var a1 = 0 * (float)Math.PI / 2.0f;
					var a2 = 1 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					cx1 = trr * (ya2 + d2 * xa2);
					cy1 = -trr * (xa2 - d2 * ya2);

					cx2 = trr * (ya1 - d2 * xa1);
					cy2 = -trr * (xa1 + d2 * ya1);

					cx1 += tx2;
					cy1 += y1;

					cx2 += tx2;
					cy2 += y1;
				}

				if (brr > 0) {
					var a1 = 3 * (float)Math.PI / 2.0f;
					var a2 = 2 * (float)Math.PI;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					qx1 = brr * (ya2 + d2 * xa2);
					qy1 = -brr * (xa2 - d2 * ya2);

					qx2 = brr * (ya1 - d2 * xa1);
					qy2 = -brr * (xa1 + d2 * ya1);

					qx1 += bx1;
					qy1 += y2;

					qx2 += bx1;
					qy2 += y2;
				}

				if (blr > 0) {

					var a1 = (float)Math.PI;
					var a2 = 3 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					rx1 = blr * (ya2 + d2 * xa2);
					ry1 = -blr * (xa2 - d2 * ya2);

					rx2 = blr * (ya1 - d2 * xa1);
					ry2 = -blr * (xa1 + d2 * ya1);

					rx1 += bx2;
					ry1 += ly1;

					rx2 += bx2;
					ry2 += ly1;
				}

				if (tlr > 0) {
					var a1 = 1 * (float)Math.PI / 2.0f;
					var a2 = 2 * (float)Math.PI / 2.0f;

					var xa1 = (float)Math.Sin(a1);
					var ya1 = (float)Math.Cos(a1);

					var xa2 = (float)Math.Sin(a2);
					var ya2 = (float)Math.Cos(a2);

					var d2 = 4.0f * (float)(1.0f - Math.Cos((a2 - a1) / 2.0f)) / (float)Math.Sin((a2 - a1) / 2.0f) / 3.0f;

					sx1 = tlr * (ya2 + d2 * xa2);
					sy1 = -tlr * (xa2 - d2 * ya2);

					sx2 = tlr * (ya1 - d2 * xa1);
					sy2 = -tlr * (xa1 + d2 * ya1);

					sx1 += tx1;
					sy1 += ly2;

					sx2 += tx1;
					sy2 += ly2;
				}

				// pathOpen: a stroke path is open; outlineBroken: the outline was broken somewhere, so it
				// must not be closed at the end.
				var pathOpen = false;
				var outlineBroken = false;

				// The outline is walked clockwise. Consecutive parts using the same pen object
				// extend one path, while a pen change or a null pen ends it, and the next part
				// starts a new path with MoveTo at its own start point. Example: with no radii,
				// top and right on pen A, bottom on pen B and left on pen A, three paths result
				// (top plus right, bottom, left), and none is closed.
				if (penTop != null) {
					graphics.Pen = penTop;
					graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
					pathOpen = true;

					graphics.MoveTo(tx1, ty1);
					graphics.LineTo(tx2, ty2);
				}
				else {
					outlineBroken = true;
				}

				// A corner stays on the open path only if its pen is the same object as the top
				// edge's, and a corner without a pen ends the path.
				if (trr > 0) {
					var pen = penCornerTopRight;
					if (pen != null) {
						if (pathOpen && (object)pen != (object)penTop) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}

						if (!pathOpen) {
							graphics.Pen = pen;
							graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
							pathOpen = true;

							graphics.MoveTo(tx2, ty2);
						}

						graphics.CurveTo(cx1, cy1, cx2, cy2, x1, y1);
					}
					else if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;

						outlineBroken = true;
					}
				}

				if (penRight != null) {
					if (pathOpen) {
						// The pen to match is the previous drawn part's: the top-right corner's
						// when that corner is rounded, otherwise the top edge's. Because && binds
						// tighter than ||, each radius test pairs with its own comparison.
						if (trr > 0 && (object)penRight != (object)penCornerTopRight || trr == 0 && (object)penRight != (object)penTop) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}
					}
					if (!pathOpen) {
						graphics.Pen = penRight;
						graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
						pathOpen = true;

						graphics.MoveTo(x1, y1);
					}

					graphics.LineTo(x2, y2);
				}
				else {
					// A side without a pen ends any open path and marks the outline broken, so no
					// later path is closed.
					if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;
					}
					outlineBroken = true;
				}

				if (brr > 0) {

					var pen = penCornerBottomRight;
					if (pen != null) {
						if (pathOpen && (object)pen != (object)penRight) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}

						if (!pathOpen) {
							graphics.Pen = pen;
							graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
							pathOpen = true;

							graphics.MoveTo(x2, y2);
						}

						graphics.CurveTo(qx1, qy1, qx2, qy2, bx1, by1);
					}
					else if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;

						outlineBroken = true;
					}
				}

				if (penBottom != null) {
					if (pathOpen) {
						// The bottom edge uses the same join rule as the right edge, one step
						// further round.
						if (brr > 0 && (object)penBottom != (object)penCornerBottomRight || brr == 0 && (object)penBottom != (object)penRight) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}
					}
					if (!pathOpen) {
						graphics.Pen = penBottom;
						graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
						pathOpen = true;

						graphics.MoveTo(bx1, by1);
					}

					graphics.LineTo(bx2, by2);
				}
				else {
					if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;
					}
					outlineBroken = true;
				}

				if (blr > 0) {
					var pen = penCornerBottomLeft;
					if (pen != null) {
						if (pathOpen && (object)pen != (object)penBottom) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}

						if (!pathOpen) {
							graphics.Pen = pen;
							graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
							pathOpen = true;

							graphics.MoveTo(bx2, by2);
						}

						graphics.CurveTo(rx1, ry1, rx2, ry2, lx1, ly1);
					}
					else if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;

						outlineBroken = true;
					}
				}

				if (penLeft != null) {
					if (pathOpen) {
						if (blr > 0 && (object)penLeft != (object)penCornerBottomLeft || blr == 0 && (object)penLeft != (object)penBottom) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}
					}
					if (!pathOpen) {
						graphics.Pen = penLeft;
						graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
						pathOpen = true;

						graphics.MoveTo(lx1, ly1);
					}

					graphics.LineTo(lx2, ly2);
				}
				else {
					if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;
					}
					outlineBroken = true;
				}

				if (tlr > 0) {
					var pen = penCornerTopLeft;
					if (pen != null) {
						if (pathOpen && (object)pen != (object)penLeft) {
							graphics.EndShape();
							pathOpen = false;

							outlineBroken = true;
						}

						if (!pathOpen) {
							graphics.Pen = pen;
							graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
							pathOpen = true;

							graphics.MoveTo(lx2, ly2);
						}

						graphics.CurveTo(sx1, sy1, sx2, sy2, tx1, ty1);
					}
					else if (pathOpen) {
						graphics.EndShape();
						pathOpen = false;

						outlineBroken = true;
					}
				}

				// A path is closed, joining its end back to the top-left start, only when the
				// whole outline was drawn as one unbroken path with one pen; otherwise the last
				// path is ended open.
				if (pathOpen) {
					if (!outlineBroken) {
						graphics.ClosePath();
					}

					graphics.EndShape();
				}
			}
		}
	}
}
