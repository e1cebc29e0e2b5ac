using Obmevel.Utils;

namespace Obmevel.Report.Shape.Commands
{
#region CurveTo

/// <summary>
/// Представляет команду построения кривой Безье третьей степени, использующую
/// две контрольные точки.
/// Represents command for building of third order bezier curve with
/// two control points.
/// </summary>
public class CurveTo : Command, ICurveTo
{
				/// <summary>
				/// The curve starts at the current point left by the previous command, so the first
				/// and second points are control points and the third is the end point.
				/// </summary>
				private float _x1; //!< Первая координата первой контрольной точки. First coordinate of first control point.
				private float _y1; //!< Вторая координата первой контрольной точки. Second coordinate of first control point.
				private float _x2; //!< Первая координата второй контрольной точки. First coordinate of second control point.
				private float _y2; //!< Вторая координата второй контрольной точки. Second coordinate of second control point.
				private float _x3; //!< Первая координата конечной точки. First coordinate of end point.
				private float _y3; //!< Вторая координата конечной точки. Second coordinate of end point.


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public CurveTo() : this(0, 0, 0, 0, 0, 0)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
				{
								// The type is fixed here, so consumers can tell the command apart
								// by Type without casting.
								_type = CommandType.CurveTo;
								_x1 = x1;
								_y1 = y1;
								_x2 = x2;
								_y2 = y2;
								_x3 = x3;
								_y3 = y3;
				}
#endregion


#region Public properties

				/// <summary>
				/// Первая координата первой контрольной точки.
				/// First coordinate of first control point.
				/// </summary>
				public float X1
    {
        get {
            return _x1;
        }
        set {
            _x1 = value;
        }
    }

				/// <summary>
				/// Вторая координата первой контрольной точки.
				/// Second coordinate of first control point.
				/// </summary>
				public float Y1
    {
        get {
            return _y1;
        }
        set {
            _y1 = value;
        }
    }

				/// <summary>
				/// Первая координата второй контрольной точки.
				/// First coordinate of second control point.
				/// </summary>
				public float X2
    {
        get {
            return _x2;
        }
        set {
            _x2 = value;
        }
    }

				/// <summary>
				/// Вторая координата второй контрольной точки.
				/// Second coordinate of second control point.
				/// </summary>
				public float Y2
    {
        get {
            return _y2;
        }
        set {
            _y2 = value;
        }
    }

				/// <summary>
				/// Первая координата конечной точки.
				/// First coordinate of end point.
				/// </summary>
				public float X3
    {
        get {
            return _x3;
        }
        set {
            _x3 = value;
        }
    }

				/// <summary>
				/// Вторая координата конечной точки.
				/// Second coordinate of end point.
				/// </summary>
				public float Y3
    {
        get {
            return _y3;
        }
        set {
            _y3 = value;
        }
    }
#endregion
}
#endregion
}
