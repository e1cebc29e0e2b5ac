using System.Drawing;
using System.Drawing.Text;
using Obmevel.Utils;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Projection.Shape
{
#region RoundRectArea

/// <summary>
/// Представляет прямоугольник c округленными углами в пространстве виртуальной графической облости 
/// Represents rectangle with rounded corners in surrounding viewport.
/// </summary>
public class RoundRectArea : Area
{

				/// <summary>
				/// Source shape for this area; Draw reads it without a null check, so it must be
				/// set before drawing.
				/// </summary>
				private Report.Shape.IRoundRect _roundRect;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public RoundRectArea()
				{
								_roundRect = null;
				}
#endregion


#region Public properties

				/// <summary>
				/// Представляет источник прямоугольника с округленными углами.
				/// Represents rectangle with rounded corners source.
				/// </summary>
				public Report.Shape.IRoundRect RoundRect
				{
								get {
												return _roundRect;
								}
								set {
												_roundRect = value;
								}
				}
#endregion


#region Public methods

				/// <summary>
				/// Выполняет отрисовку прямоугольника с округленными углами в графическом устройстве.
				/// Performs rounded rectangle drawing in graphics device
				/// </summary>
				/// <param name="graphics">Графическое устройства. Graphics device</param>
				public override void Draw(IGraphics graphics)
    {
										// A zero-sized area draws nothing and returns before the
										// graphics state is captured.
										if (_width == 0 || _height == 0) {
												return;
										}
										// Saved so the pen and brush set below do not leak into
										// later drawing.
										GraphicsState graphicsState = graphics.State;
        // Shape coordinates are relative to the area, so the view origin plus the scene offset
        // moves them into device space. For example, an origin Y of 4, a scene Top of 30 and a Y
        // of 6 draw at 40.
        PointF origin = ClientToView(0, 0);
        float dx = origin.X + _scene.Left;
        float dy = origin.Y + _scene.Top;
        Report.Style.IStyle style = _roundRect.Style;
        // Falls back to the shared default text style when the shape has none.
        if (style == null) {
            style = Report.Text.Text.DefaultStyle;
        }
        // Ew and Eh are passed through unchanged as the corner ellipse size in every branch.
        if (_roundRect.Fill && _roundRect.Stroke) {
            graphics.Pen = style.Pen;
            graphics.Brush = style.Brush;
            graphics.DrawRoundRect(_roundRect.X + dx, _roundRect.Y + dy, _roundRect.Width, _roundRect.Height, _roundRect.Ew, _roundRect.Eh, PaintMode.FillStroke);
        }
        else if (_roundRect.Fill) {
            graphics.Brush = style.Brush;
            graphics.FillRoundRect(_roundRect.X + dx, _roundRect.Y + dy, _roundRect.Width, _roundRect.Height, _roundRect.Ew, _roundRect.Eh);
        }
        else if (_roundRect.Stroke) {
            graphics.Pen = style.Pen;
            graphics.DrawRoundRect(_roundRect.X + dx, _roundRect.Y + dy, _roundRect.Width, _roundRect.Height, _roundRect.Ew, _roundRect.Eh);
        }
        graphics.State = graphicsState;
    }
#endregion
}
#endregion
}
