using System.Drawing;
using Obmevel.Utils;

namespace Obmevel.Report.Resources
{
#region Color

/// <summary>
/// Определяет цвет.
/// Determines color.
/// </summary>
public class Color : IColor
{
				/// <summary>
				/// Key used by ResourceManager.UpdateColors; a null name keeps this colour out of
				/// the name index.
				/// </summary>
				private string _name;
				private System.Drawing.Color _value;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public Color() : this("", System.Drawing.Color.Transparent)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public Color(string name, System.Drawing.Color value)
				{
								_name = name;
								_value = value;
				}
#endregion


#region Public properties

				/// <summary>
				/// Определяет имя цвета.
				/// Determines color name.
				/// </summary>
				public string Name
    {
        get {
            return _name;
        }
        // Changing the name is not seen by GetColor until UpdateColors runs again.
        set {
            _name = value;
        }
    }

    /// <summary>
				/// Значение цвета .
				/// Specifies color value.
				/// </summary>
				public System.Drawing.Color Value
    {
        get {
            return _value;
        }
        set {
            _value = value;
        }
    }
#endregion
}
#endregion
}
