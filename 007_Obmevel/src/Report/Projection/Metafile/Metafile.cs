/*
 * Draws an embedded metafile at the scene origin, scaled so its width fills the scene width, and
 * skips empty areas and missing or zero-sized metafiles.
 */
using Obmevel.Graphics;
using Obmevel.Report;


namespace Obmevel.Report.Projection.Metafile
{
	internal class Metafile : Area
	{
		private Obmevel.Graphics.Metafile _metafile;
		private FontManager _fm;


		public Metafile(Obmevel.Graphics.Metafile metafile, FontManager fm)
		{
			_metafile = metafile;
			_fm = fm;
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) return;
			if (_metafile == null || _metafile.Width <= 0 || _metafile.Height <= 0) return;

			Point pt = ClientToView(0, 0);
			float x = pt.X + _scene.Left;
			float y = pt.Y + _scene.Top;
			// Scale is a percentage: scene width 200 over metafile width 400 gives 50.
			float scale = _scene.Width / _metafile.Width * 100;

			_metafile.Playback(graphics, x, y, scale, _fm);
		}
	}
}
