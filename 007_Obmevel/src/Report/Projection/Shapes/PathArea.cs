/*
 * Replays a path shape's command list onto the graphics object as one filled and stroked shape.
 * Every coordinate is translated by the scene's top-left position.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Graphics.Path;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class PathArea : Area
    {
        private global::Obmevel.Report.Shapes.Path _path;


        public PathArea(global::Obmevel.Report.Shapes.Path path)
        {
            _path = path;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _path.Pen;
            graphics.Brush = _path.Brush;

            // The commands must come between StartShape and EndShape. The paint mode passed here
            // is the one given for the whole shape, so individual commands carry no paint mode of
            // their own.
            graphics.StartShape(PaintMode.FillStroke);

            foreach(ICommand cmd in _path.Data.Commands)
            {
                // Each command is cast to the class that matches its Type tag. A command whose
                // type is not listed is skipped without error.
                switch(cmd.Type)
                {
                    case CommandType.MoveTo:
                        {
                            MoveToCommand c = (MoveToCommand)cmd;
                            graphics.MoveTo(x + c.X, y + c.Y);
                            break;
                        }

                    case CommandType.LineTo:
                        {
                            LineToCommand c = (LineToCommand)cmd;
                            graphics.LineTo(x + c.X, y + c.Y);
                            break;
                        }

                    case CommandType.CurveTo:
                        {
                            CurveToCommand c = (CurveToCommand)cmd;
                            // CurveTo passes three points, and each gets the same scene offset as
                            // MoveTo and LineTo.
                            graphics.CurveTo(x + c.X1, y + c.Y1, x + c.X2, y + c.Y2, x + c.X3, y + c.Y3);
                            break;
                        }

                    case CommandType.ClosePath:
                        {
                            // ClosePath takes no coordinates, so no offset applies.
                            graphics.ClosePath();
                            break;
                        }
                }
            }

            graphics.EndShape();
        }
    }
}
