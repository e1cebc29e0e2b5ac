using Obmevel.Utils;

namespace Obmevel.Report.Shape.Commands
{
#region LineTo

/// <summary>
/// Представляет команду добавления лини в набор.
/// Represents command which adds line to composition.
/// </summary>
public class LineTo : Command, ILineTo
{
				/// <summary>
				/// The end point of a straight segment from the current point; it becomes the new
				/// current point.
				/// </summary>
				private float _x; //!< Первая координата конечной точки. First coordinate of end point.
				private float _y; //!< Вторая координата конечной точки. Second coordinate of end point.


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public LineTo() : this(0, 0)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public LineTo(float x, float y)
				{
								// The type is fixed here so consumers can dispatch on Type.
								_type = CommandType.LineTo;
								_x = x;
								_y = y;
				}
#endregion


#region Public properties

				/// <summary>
				/// Первая координата конечной точки.
				/// First coordinate of end point.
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

				/// <summary>
				/// Вторая координата конечной точки.
				/// Second coordinate of end point.
				/// </summary>
				public float Y
				{
								get {
												return _y;
								}
								set {
												_y = value;
								}
				}
#endregion
}
#endregion
}
