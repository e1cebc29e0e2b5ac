using Obmevel.Utils;

namespace Obmevel.Report.Shape.Commands
{
#region MoveTo

/// <summary>
/// Представляет команду установки начальной точки построения линии для набора.
/// Represents command which sets initial point for building line in composition.
/// </summary>
public class MoveTo : Command, IMoveTo
{
				/// <summary>
				/// Starts a new subpath at this point without drawing anything.
				/// </summary>
				private float _x; //!< Первая координата начальной точки. First coordinate of initial point.
				private float _y; //!< Вторая координата начальной точки. Second coordinate of initial point.


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public MoveTo() : this(0, 0)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public MoveTo(float x, float y)
				{
								// The type is fixed here so consumers can dispatch on Type.
								_type = CommandType.MoveTo;
								_x = x;
								_y = y;
				}
#endregion


#region Public properties

				/// <summary>
				/// Первая координата начальной точки.
				/// First coordinate of initial point.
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
				/// Вторая координата начальной точки.
				/// Second coordinate of initial point.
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
