using System.Drawing;
using System.Drawing.Text;
using Obmevel.Utils;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Projection.Shape
{
#region RectangleArea

/// <summary>
/// Представляет прямоугольник в пространстве виртуальной графической облости 
/// Represents rectangle in surrounding viewport.
/// </summary>
public class RectangleArea : Area
{

				/// <summary>
				/// Source shape for this area; Draw reads it without a null check, so it must be
				/// set before drawing.
				/// </summary>
				private Report.Shape.IRectangle _rectangle;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public RectangleArea()
				{
								_rectangle = null;
				}
#endregion


#region Public properties

				/// <summary>
				/// Представляет источник прямоугольника.
				/// Represents rectangle source.
				/// </summary>
				public Report.Shape.IRectangle Rectangle
				{
								get {
												return _rectangle;
								}
								set {
												_rectangle = value;
								}
				}
#endregion


#region Public methods

				/// <summary>
				/// Выполняет отрисовку прямоугольника в графическом устройстве.
				/// Performs rectangle drawing in graphics device
				/// </summary>
				/// <param name="graphics">Графическое устройства. Graphics device</param>
				public override void Draw(IGraphics graphics)
    {
										// A zero-sized area draws nothing and returns before the
										// graphics state is captured, so there is nothing to
										// restore.
										if (_width == 0 || _height == 0) {
												return;
										}
										// Saved so the pen and brush set below do not leak into
										// later drawing; it is restored at the end of the method.
										GraphicsState graphicsState = graphics.State;
        // The shape's own X and Y are relative to the area, so the area's view origin and the
        // scene offset are added to them. For example, an origin X of 5, a scene Left of 20 and a
        // rectangle X of 3 draw at 28.
        PointF origin = ClientToView(0, 0);
        float dx = origin.X + _scene.Left;
        float dy = origin.Y + _scene.Top;
        Report.Style.IStyle style = _rectangle.Style;
        // A rectangle without its own style falls back to the shared default text style.
        if (style == null) {
            style = Report.Text.Text.DefaultStyle;
        }
        // Fill and stroke are done in one call with PaintMode.FillStroke, so both the pen and the
        // brush must be set first.
        if (_rectangle.Fill && _rectangle.Stroke) {
            graphics.Pen = style.Pen;
            graphics.Brush = style.Brush;
            graphics.DrawRectangle(_rectangle.X + dx, _rectangle.Y + dy, _rectangle.Width, _rectangle.Height, PaintMode.FillStroke);
        }
        else if (_rectangle.Fill) {
            graphics.Brush = style.Brush;
            graphics.FillRectangle(_rectangle.X + dx, _rectangle.Y + dy, _rectangle.Width, _rectangle.Height);
        }
        else if (_rectangle.Stroke) {
            graphics.Pen = style.Pen;
            graphics.DrawRectangle(_rectangle.X + dx, _rectangle.Y + dy, _rectangle.Width, _rectangle.Height);
        }
        graphics.State = graphicsState;
    }
#endregion
}
#endregion
}
