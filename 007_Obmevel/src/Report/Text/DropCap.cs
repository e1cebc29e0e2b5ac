using System;

using Obmevel.Report.Projection;

namespace Obmevel.Report.Text
{
  #region DropCap
  /// <summary>
  /// Буквица.
  /// </summary>
  public class DropCap
  {
    /// <summary>
    /// Символ.
    /// </summary>
    private char _ch;
    /// <summary>
    /// Стиль.
    /// </summary>
    private Style _style;
    /// <summary>
    /// Гиперссылка.
    /// </summary>
    private Hyperlink _hyperlink;

    /// <summary>
    /// Интервалы.
    /// </summary>
    private Spacings _spacings;

    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="ch">Символ.</param>
    public DropCap(char ch) : this(ch, null, null)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="ch">Символ.</param>
    /// <param name="style">Стиль выделения.</param>
    public DropCap(char ch, Style style) : this(ch, style, null)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="ch">Символ.</param>
    /// <param name="hyperlink">Гиперссылка.</param>
    public DropCap(char ch, Hyperlink hyperlink)
      : this(ch, null, hyperlink)
    { ;}
    /// <summary>
    /// Конструктор.
    /// </summary>
    /// <param name="ch">Символ.</param>
    /// <param name="style">Стиль.</param>
    /// <param name="hyperlink">Гиперссылка.</param>
    public DropCap(char ch, Style style, Hyperlink hyperlink)
    {
      // Style and hyperlink may be null. Spacings start as the shared default and are copied only
      // when they are first read through Spacings.
      _ch = ch;
      _style = style;
      _hyperlink = hyperlink;
      _spacings = Element.DefaultSpacings;
    }

    /// <summary>
    /// Символ.
    /// </summary>
    public char Char
    {
      get { return _ch; }
      set { _ch = value; }
    }
    /// <summary>
    /// Стиль.
    /// </summary>
    public Style Style
    {
      get { return _style; }
      set { _style = value; }
    }
    /// <summary>
    /// Гиперссылка.
    /// </summary>
    public Hyperlink Hyperlink
    {
      get { return _hyperlink; }
      set { _hyperlink = value; }
    }
    /// <summary>
    /// Интервалы.
    /// </summary>
    public Spacings Spacings
    {
      get
      {
        // The shared default is replaced by a private instance the first time it is read, so edits
        // do not leak into other elements.
        if (_spacings == Element.DefaultSpacings)
          _spacings = new Spacings();
        return _spacings;
      }
      set
      {
        // Null goes back to the shared default, so _spacings is never null.
        if (value != null)
          _spacings = value;
        else
          _spacings = Element.DefaultSpacings;
      }
    }

    /// <summary>
    /// Получить интервалы.
    /// </summary>
    /// <returns>Интервалы.</returns>
    internal Spacings GetSpacings()
    {
      // This returns the raw field, which may be the shared default. Treat it as read-only.
      return _spacings;
    }
  }
  #endregion
}
