using System.Drawing.Text;
using Obmevel.Utils;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Projection
{
#region RotationSpot

/// <summary>
/// Представляет координаты и размеры целевой области для поворота
/// Represents coordinates and size of rotation spot
/// </summary>
public class RotationSpot : IRotationSpot
{


#region Fields

				/// <summary>
				/// Values are stored as given with no validation, so a negative width or height is
				/// kept as is.
				/// </summary>
				private float _left;
				private float _top;
				private float _width;
				private float _height;
#endregion


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public RotationSpot() : this(0, 0, 0, 0)
				{
				}

				/// <summary>
				/// Конструктор 
				/// Constructor.
				/// </summary>
				public RotationSpot(float left, float top, float width, float height)
				{
								// Callers such as Arc.Measure pass scene-absolute coordinates
								// here: the scene offset plus the element's location.
								_left = left;
								_top = top;
								_width = width;
								_height = height;
				}
#endregion


#region Public properties

				/// <summary>
				/// Отступ от левого края.
				/// Distance from left margin.
				/// </summary>
				public float Left
    {
        get {
            return _left;
        }
        set {
            _left = value;
        }
    }

				/// <summary>
				/// Отступ от верхнего края.
				/// Distance from top margin.
				/// </summary>
				public float Top
    {
        get {
            return _top;
        }
        set {
            _top = value;
        }
    }

				/// <summary>
				/// Ширина области.
				/// Spot width.
				/// </summary>
				public float Width
    {
        get {
            return _width;
        }
        set {
            _width = value;
        }
    }

				/// <summary>
				/// Высота области.
				/// Spot height.
				/// </summary>
				public float Height
    {
        get {
            return _height;
        }
        set {
            _height = value;
        }
    }
#endregion
}
#endregion
}
