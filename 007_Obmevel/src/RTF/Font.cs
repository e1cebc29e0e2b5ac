/*
 * Holds one font entry: a family, a name and a byte charset, defaulting to FontFamily.Default, an
 * empty name buffer created with 35 and charset 238. The name can be set whole or built one
 * character at a time through ProcessName.
 */
namespace Obmevel.RTF
{
  public class Font
  {
    private FontFamily _family;
    private Obmevel.Utils.CharBuffer _name;
    private byte _charset;

    public Font()
    {
      _family = FontFamily.Default;
      _name = new Obmevel.Utils.CharBuffer(35);
      _charset = 238;
    }

    public FontFamily Family
    {      
      get { return _family; }
      set { _family = value; }
    }

    public string Name
    {
      get { return _name.ToString(); }
      set
      {
        _name.Clear();
        _name.Add(value);
      }
    }

    public byte Charset
    {
      get { return _charset; }
      set { _charset = value; }
    }

    public void ProcessName(char ch)
    {
      // Semicolons are dropped, so a name terminator is never stored in the name.
      if (ch != ';') _name.Add(ch);
    }
  }
}
