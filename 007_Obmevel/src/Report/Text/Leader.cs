using System;

namespace Obmevel.Report.Text
{
  #region Leader
  /// <summary>
  /// Ведущий.
  /// </summary>
  public class Leader
  {
    /// <summary>
    /// Форматирующая строка.
    /// </summary>
    private string _format;
    /// <summary>
    /// Стиль.
    /// </summary>
    private Style _style;
    /// <summary>
    /// Гиперссылка.
    /// </summary>
    private Hyperlink _hyperlink;

    /// <summary>
    /// Конструктор.
    /// </summary>
    public Leader() : this(".", null, null)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="format">Форматирующая строка.</param>
    public Leader(string format) : this(format, null, null)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="format">Форматирующая строка.</param>
    /// <param name="style">Стиль выделения.</param>
    public Leader(string format, Style style) : this(format, style, null)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="format">Форматирующая строка.</param>
    /// <param name="hyperlink">Гиперссылка.</param>
    public Leader(string format, Hyperlink hyperlink)
      : this(format, null, hyperlink)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="format">Форматирующая строка.</param>
    /// <param name="style">Стиль выделения.</param>
    /// <param name="hyperlink">Гиперссылка.</param>
    public Leader(string format, Style style, Hyperlink hyperlink)
    {
      // An empty format is rejected because there would be nothing to repeat as the fill.
      if (String.IsNullOrEmpty(format))
        throw new ArgumentException("format");

      _format = format;
      _style = style;
      _hyperlink = hyperlink;
    }

    /// <summary>
    /// Форматирующая строка.
    /// </summary>
    public string Format
    {
      get { return _format; }
      set
      {
        // This keeps the same rule as the constructor: Format is never null or empty.
        if (String.IsNullOrEmpty(value))
          throw new ArgumentException();
        _format = value;
      }
    }
    /// <summary>
    /// Стиль выделения.
    /// </summary>
    public Style Style
    {
      get
      {
        return _style;
      }
      set
      {
        _style = value;
      }
    }
    /// <summary>
    /// Гиперссылка.
    /// </summary>
    public Hyperlink Hyperlink
    {
      get
      {
        return _hyperlink;
      }
      set
      {
        _hyperlink = value;
      }
    }
  }
  #endregion
}
