/*
 * Plays back an embedded metafile inside a clipped box. The clip and background cover the full
 * area, while playback starts at the scene's top-left using the metafile's active scale and the
 * report's font mapper. Borders are drawn last, over the content. SaveState and RestoreState
 * bracket the sequence so the clip does not reach later drawing.
 */
using Obmevel.Graphics;
using Obmevel.Report.Metafiles;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Metafile
{
    class MetafileArea : Area
    {
        private Obmevel.Report.Metafile _metafile;


        public MetafileArea(Obmevel.Report.Metafile metafile)
        {
            _metafile = metafile;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            graphics.SaveState();

            float x = ClientToView(0, 0).X;
            float y = ClientToView(0, 0).Y;

            ClipBounds(graphics, x, y, _width, _height, _borders);
            DrawBackground(graphics, x, y, _width, _height, _background);

            float xc = x + _scene.Left;
            float yc = y + _scene.Top;

            _metafile.Value.Playback(graphics, xc, yc, _metafile.ActiveScale, _metafile.Report.FontMapper);

            DrawBorders(graphics, x, y, _width, _height, _borders);

            graphics.RestoreState();
        }
    }
}
