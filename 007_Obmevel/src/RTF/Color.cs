/*
 * Holds one colour as red, green and blue byte channels, each limited by its type to 0 to 255,
 * with no other logic.
 */
namespace Obmevel.RTF
{
  public class Color
  {
    private byte _r;
    private byte _g;
    private byte _b;

    public byte R
    {
      get { return _r; }
      set { _r = value; }
    }

    public byte G
    {    
      get { return _g; }
      set { _g = value; }
    }

    public byte B
    {
      get { return _b; }
      set { _b = value; }
    }
  }
}
