using System;
using System.Drawing;
using System.Drawing.Text;
using Obmevel.Utils;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Projection.Text
{
#region CharArea

/// <summary>
/// Представляет символ в пространстве виртуальной графической облости 
/// Represents character in surrounding viewport.
/// </summary>
public class CharArea : Area
{


#region Fields

				/// <summary>
				/// Character position relative to the area; Draw adds the view origin and the scene
				/// offset to it.
				/// </summary>
				private float _x;
				private float _y;
				private char _ch;
				private Report.Style.IStyle _style;
#endregion


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public CharArea()
				{
								_x = 0;
								_y = 0;
								_ch = ' ';
								// A null style means Report.Text.Text.DefaultStyle is used at draw
								// time.
								_style= null;
				}
#endregion


#region Public properties

				/// <summary>
				/// Первая координата символа.
				/// First coordinate of character.
				/// </summary>
				public float X
				{
								get {
												return _x;
								}
								set {
												_x = value;
								}
				}
    public float Y
				{
								get {
												return _y;
								}
								set {
												_y = value;
								}
				}
				public char Char
				{
								get {
												return _ch;
								}
								set {
												_ch = value;
								}
				}
				public Report.Style.IStyle Style
				{
								get {
												return _style;
								}
								set {
												_style = value;
								}
				}
#endregion


#region Public methods

				/// <summary>
				/// Выполняет отрисовку символа в графическом устройстве.
				/// Performs character drawing in graphics device
				/// </summary>
				/// <param name="graphics">Графическое устройства. Graphics device</param>
				public override void Draw(IGraphics graphics)
    {
										// A zero-sized area draws nothing and returns before the
										// graphics state is captured.
										if (_width == 0 || _height == 0) {
												return;
										}
										// Saved so the font and brush changes below do not leak
										// into later drawing.
										GraphicsState graphicsState = graphics.State;
        PointF origin = ClientToView(0, 0);
        float dx = origin.X + _scene.Left;
        float dy = origin.Y + _scene.Top;
        Report.Style.IStyle style = _style;
        if (style == null) {
            style = Report.Text.Text.DefaultStyle;
        }
        // A local font takes precedence; the system font is used only when the style has no local
        // font.
        Drawing.LocalFont localFont = style.LocalFont;
        Font font = style.Font;
        if (localFont != null) {
            graphics.LocalFont = localFont;
        }
        else {
            graphics.Font = font;
        }
        graphics.Brush = style.Brush;
        // The single character is wrapped in a one-element array for DrawString.
        graphics.DrawString(_x + dx, _y + dy, new char[] {_ch});
        
								// Restores the font and brush that were in effect before this
								// character was drawn.
								graphics.State = graphicsState;
    }
#endregion
}
#endregion
}
