/*
 * An area that owns an ordered list of child areas and draws them between its own frame layers.
 * When framed, it clips to its box and paints its background before the children, then its
 * foreground and borders after them. When unframed, only the children are drawn, with no clip and
 * no saved state. The static helpers snapshot and roll back added children and position the
 * children inside the scene.
 */
using System;

namespace Obmevel.Report.Projection
{
	internal class Composition : Area
	{
		public AreaCollection Content { get; protected set; }

		protected bool _framed;

		public Composition()
			: this(true)
		{
		}

		public Composition(bool framed)
		{
			_framed = framed;
			this.Content = new AreaCollection();
		}

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) {
				return;
			}

			var p = ClientToView(0, 0);

			var left = p.X;
			var top = p.Y;

			if (_framed) {
				graphics.SaveState();

				// Clip regions
				ClipBounds(graphics, left, top, Width, Height, Borders);

				// Background
				DrawBackground(graphics, left, top, Width, Height, Background);
			}

			// Nodes
			foreach (var node in Content) {
				// A rotated child is drawn with the graphics rotated about the child's top-left in
				// view coordinates, inside its own save and restore so the rotation does not reach
				// later siblings.
				if (node.Angle == 0) {
					node.Draw(graphics);
				}
				else {
					graphics.SaveState();
					graphics.Rotate(left + node.Left, top + node.Top, node.Angle);
					node.Draw(graphics);
					graphics.RestoreState();
				}
			}

			if (_framed) {
				// Foreground
				DrawForeground(graphics, left, top, Width, Height, Foreground);

				// Borders
				DrawBorders(graphics, left, top, Width, Height, Borders);

				graphics.RestoreState();
			}
		}

		/// <summary>
		/// A marker records the child count and ActiveHeight; Rollback removes every child added
		/// since and restores the height. Example: Mark at 3 children, add 2, and Rollback removes
		/// indices 3 and 4. A marker index above the current count makes RemoveRange throw.
		/// </summary>
		public static Marker Mark(Composition composition)
		{
			return new Marker(composition.Content.Count, composition.ActiveHeight);
		}

		public static void Rollback(Composition composition, Marker marker)
		{
			composition.Content.RemoveRange(marker.Index, composition.Content.Count - marker.Index);
			composition.ActiveHeight = marker.ActiveHeight;
		}

		public static void Align(Composition composition, HorizontalAlignment alignment)
		{
			if (composition.Content.Count == 0) {
				return;
			}

			// Each child is placed independently at Scene.Left plus its left spacing, then shifted
			// by all of the free width (Right) or half of it (Center). Example: a scene 200 wide
			// and a child 50 wide with spacings 5 and 5 leave 140, so Center adds 70.
			float left = composition.Scene.Left;

			foreach (var node in composition.Content) {
				node.Left = left + node.Spacings.Left;
			}

			foreach (var node in composition.Content) {
				switch (alignment) {
					case HorizontalAlignment.Center:
						node.Left += (composition.Scene.Width - node.Spacings.Left - node.Spacings.Right - node.Width) / 2.0f;
						break;
					case HorizontalAlignment.Right:
						node.Left += composition.Scene.Width - node.Spacings.Left - node.Spacings.Right - node.Width;
						break;
				}
			}
		}

		public static void Align(Composition composition, VerticalAlignment alignment)
		{

			if (composition.Content.Count == 0) {
				return;
			}

			// Children are stacked top to bottom with their spacings while height counts down the
			// unused room; Middle then shifts all of them by half of it and Bottom by all of it.
			// Example: scene height 300 and two children 100 high leave 100, so Middle moves both
			// down by 50.
			float height = composition.Scene.Height;

			float top = composition.Scene.Top;
			foreach (var node in composition.Content) {
				top += node.Spacings.Top;
				node.Top = top;
				top += node.Height + node.Spacings.Bottom;
				height -= node.Height + node.Spacings.Top + node.Spacings.Bottom;
			}

			foreach (var node in composition.Content) {
				switch (alignment) {
					case VerticalAlignment.Middle:
						node.Top += height / 2.0f;
						break;
					case VerticalAlignment.Bottom:
						node.Top += height;
						break;
				}
			}
		}

		public class Marker
		{
			public Marker(int index, float activeHeight)
			{
				Index = index;
				ActiveHeight = activeHeight;
			}

			public int Index { get; private set; }
			public float ActiveHeight { get; private set; }
		}
	}
}
