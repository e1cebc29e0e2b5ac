/*
 * Draws a bitmap stretched to fill the area's current Scene box at its view position. It paints no
 * background or borders, and it skips empty areas and empty images.
 */
namespace Obmevel.Report.Projection.Image
{
	internal class Image : Area
	{
		private Obmevel.Graphics.Image _image;

		public Image(Obmevel.Graphics.Image image)
		{
			_image = image;
		}

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) {
				return;
			}

			if (_image == null || _image.Width <= 0 || _image.Height <= 0) {
				return;
			}

			var p = ClientToView(0, 0);

			float l = p.X + _scene.Left;
			float t = p.Y + _scene.Top;
			float w = _scene.Width;
			float h = _scene.Height;

			graphics.DrawImage(_image, l, t, w, h);
		}
	}
}
