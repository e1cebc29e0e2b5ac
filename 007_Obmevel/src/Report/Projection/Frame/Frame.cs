/*
 * Draws a frame area by turning its client origin into view coordinates, offsetting by the scene
 * rectangle, and passing that box to the optional extension's OnDraw.
 */
using Obmevel.Graphics;
using Obmevel.Report;


namespace Obmevel.Report.Projection.Frame
{
	internal class Frame : Area
	{
		private IExtension _extension;


		public Frame(IExtension extension)
		{
			_extension = extension;
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) return;

			Point pt = ClientToView(0, 0);

			float x = pt.X + _scene.Left;
			float y = pt.Y + _scene.Top;
			float w = _scene.Width;
			float h = _scene.Height;

			if (_extension != null)
			{
				_extension.OnDraw(graphics, x, y, w, h);
			}
		}
	}
}
