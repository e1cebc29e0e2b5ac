using System.Drawing;
using Obmevel.Utils;

namespace Obmevel.Report.Resources
{
#region Font

/// <summary>
/// Определяет шрифт.
/// Determines font.
/// </summary>
public class Font : IFont
{
				/// <summary>
				/// Font file path; FontStyle.Regular is used when no style is given.
				/// </summary>
				private string _fileName;
    /// <summary>
    /// Key used by ResourceManager.UpdateFonts; a null name keeps the font out of the name index.
    /// </summary>
    private string _name;
    private FontStyle _style;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public Font() : this((string)null, (string)null, FontStyle.Regular)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public Font(string fileName, string name) : this(fileName, name, FontStyle.Regular)
				{
				}

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public Font(string fileName, string name, FontStyle style)
				{
								_fileName = fileName;
        _name = name;
        _style = style;
				}
#endregion


#region Public properties

				/// <summary>
				/// Определяет имя файла, содержащего описание шрифта.
				/// Determines name of file which contents font description. 
				/// </summary>
				public string FileName
    {
        get {
            return _fileName;
        }
        set {
            _fileName = value;
        }
    }

				/// <summary>
				/// Определяет имя шрифта.
				/// Determines font name.
				/// </summary>
				public string Name
    {
        get {
            return _name;
        }
        // A renamed font is not found by the new name until UpdateFonts runs again.
        set {
            _name = value;
        }
    }

				/// <summary>
				/// Определяет стиль шрифта.
				/// Determines font style.
				/// </summary>
				public FontStyle Style
    {
        get {
            return _style;
        }
        set {
            _style = value;
        }
    }
#endregion
}
#endregion
}
