/*
 * Reads and writes report XML attributes, with one GetAttribute and one SetAttribute overload per
 * value type. A missing attribute gives the caller's default, while present text is parsed with
 * Convert and throws if malformed. The writers produce the forms the readers accept: shared
 * Converter formats for numbers and dates, a "%" suffix and "#" hex colours.
 */
namespace Obmevel.Report.IO.XML
{
  using System;
  using System.Drawing;
  using System.Xml;
  using System.Collections;
  using Obmevel.Report;  
  using Obmevel.Report.Style;
  using Obmevel.Utils;

  public class Utils
  {
    /// <summary>
    /// Reads before it tests, so the node the reader is on when called is always passed over. Text,
    /// whitespace and other nodes are skipped until a start or end tag; it returns false once EOF
    /// is reached.
    /// </summary>
    public static bool NextElement(XmlTextReader reader)
    {
      while (!reader.EOF)
      {
        reader.Read();
        if ((reader.NodeType == XmlNodeType.Element) || (reader.NodeType == XmlNodeType.EndElement))
        {
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Only null means absent, so an attribute written with an empty value still counts as present.
    /// </summary>
    public static bool HasAttribute(XmlTextReader reader, string name)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return true;
      }
      else
      {
        return false;
      }
    }

    public static string GetAttribute(XmlTextReader reader, string name, string defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return s;
      }
      else
      {
        return defaultValue;
      }
    }

    /// <summary>
    /// Convert.ToInt32 throws on non-numeric or out-of-range text instead of returning the default.
    /// </summary>
    public static int GetAttribute(XmlTextReader reader, string name, int defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return Convert.ToInt32(s);
      }
      else
      {
        return defaultValue;
      }
    }

    /// <summary>
    /// A trailing "%" sends the number to percentage and returns 0. For example, "25%" returns 0
    /// and sets percentage to 25, while "12" returns 12 and sets percentage to 0. When the
    /// attribute is absent, percentage keeps the caller's value.
    /// </summary>
    public static int GetAttribute(XmlTextReader reader, string name, int defaultValue, ref int percentage)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        if (s.Trim().EndsWith("%"))
        {
          s = s.Substring(0, s.Length - 1);
          percentage = Convert.ToInt32(s);
          return 0;
        }
        else
        {
          percentage = 0;
          return Convert.ToInt32(s);
        }
      }
      else
      {
        return defaultValue;
      }
    }

    /// <summary>
    /// Parses with Converter.NumberFormatInfo, the same format SetAttribute uses for floats, so a
    /// written float reads back the same way.
    /// </summary>
    public static float GetAttribute(XmlTextReader reader, string name, float defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return (float) Convert.ToDouble(s, Converter.NumberFormatInfo);
      }
      else
      {
        return defaultValue;
      }
    }

    public static float GetAttribute(XmlTextReader reader, string name, float defaultValue, ref float percentage)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        if (s.Trim().EndsWith("%"))
        {
          s = s.Substring(0, s.Length - 1);
          percentage = (float) Convert.ToDouble(s, Converter.NumberFormatInfo);
          return 0;
        }
        else
        {
          percentage = 0;
          return (float) Convert.ToDouble(s, Converter.NumberFormatInfo);
        }
      }
      else
      {
        return defaultValue;
      }
    }

    /// <summary>
    /// Convert.ToBoolean accepts "true" or "false" in any letter case, which covers what
    /// SetAttribute writes; any other text throws FormatException.
    /// </summary>
    public static bool GetAttribute(XmlTextReader reader, string name, bool defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return Convert.ToBoolean(s);
      }
      else
      {
        return defaultValue;
      }
    }

    public static DateTime GetAttribute(XmlTextReader reader, string name, DateTime defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        return Convert.ToDateTime(s, Converter.DateTimeFormatInfo);
      }
      else
      {
        return defaultValue;
      }
    }

    /// <summary>
    /// Accepts "#RRGGBB" (7 characters) or "#AARRGGBB" (9); the first character is not checked. For
    /// example, "#FF8000" gives red 255, green 128 and blue 0 at full alpha. Any other length, such
    /// as a colour name, returns the default.
    /// </summary>
    public static Color GetAttribute(XmlTextReader reader, string name, Color defaultValue)
    {
      string s = reader.GetAttribute(name);
      if (s != null)
      {
        if (s.Length == 7)
        {
          int r, g, b;
          r = Convert.ToInt32(s.Substring(1, 2), 16);
          g = Convert.ToInt32(s.Substring(3, 2), 16);
          b = Convert.ToInt32(s.Substring(5, 2), 16);
          return Color.FromArgb(r, g, b);
        }
        else if (s.Length == 9)
        {
          int a, r, g, b;
          a = Convert.ToInt32(s.Substring(1, 2), 16);
          r = Convert.ToInt32(s.Substring(3, 2), 16);
          g = Convert.ToInt32(s.Substring(5, 2), 16);
          b = Convert.ToInt32(s.Substring(7, 2), 16);
          return Color.FromArgb(a, r, g, b);
        }
      }
      return defaultValue;
    }

    /// <summary>
    /// Tries three sources in order: "#" hex text, then a name in Obmevel.Utils.Defs.Colors, then a
    /// colour resource of the report. An empty, absent or unknown value gives the default.
    /// </summary>
    public static Color GetAttribute(XmlTextReader reader, string name, IReport report, Color defaultValue)
    {
      string s = GetAttribute(reader, name, "");
      if (s.Length > 0)
      {
        if (s.StartsWith("#"))
        {
          return GetAttribute(reader, name, defaultValue);
        }
        else
        {
          if (Obmevel.Utils.Defs.Colors.Contains(s))
          {
            return (Color) Obmevel.Utils.Defs.Colors[s];
          }
          else
          {
            Obmevel.Report.Resources.IColor c = report.ResourceManager.GetColor(s);
            if (c != null)
            {
              return c.Value;
            }
          }
        }
      }
      return defaultValue;
    }

    /// <summary>
    /// Looks up the "style" attribute in the report's StyleManager. A missing attribute passes null
    /// to GetStyle, and a null result returns defaultValue.
    /// </summary>
    public static IStyle GetAttribute(XmlTextReader reader, IReport report, IStyle defaultValue)
    {
      string s = GetAttribute(reader, "style", (string) null);
      IStyle r = report.StyleManager.GetStyle(s);
      if (r != null)
      {
        return r;
      }
      return defaultValue;
    }

    /// <summary>
    /// A null or empty string writes nothing, so reading it back yields the reader's default.
    /// </summary>
    public static void SetAttribute(XmlTextWriter writer, string name, string value)
    {
      if ((value != null) && (value.Length > 0))
      {
        writer.WriteAttributeString(name, value);
      }
    }

    public static void SetAttribute(XmlTextWriter writer, string name, int value)
    {
      writer.WriteAttributeString(name, value.ToString());
    }

    /// <summary>
    /// Mirrors the percentage reader: 25 with percentage set to true is written as "25%".
    /// </summary>
    public static void SetAttribute(XmlTextWriter writer, string name, int value, bool percentage)
    {
      if (percentage)
      {
        writer.WriteAttributeString(name, value.ToString() + "%");
      }
      else
      {
        writer.WriteAttributeString(name, value.ToString());
      }
    }

    public static void SetAttribute(XmlTextWriter writer, string name, float value)
    {
      writer.WriteAttributeString(name, value.ToString(Converter.NumberFormatInfo));
    }

    public static void SetAttribute(XmlTextWriter writer, string name, float value, bool percentage)
    {
      if (percentage)
      {
        writer.WriteAttributeString(name, value.ToString(Converter.NumberFormatInfo) + "%");
      }
      else
      {
        writer.WriteAttributeString(name, value.ToString(Converter.NumberFormatInfo));
      }
    }

    public static void SetAttribute(XmlTextWriter writer, string name, bool value)
    {
      if (value)
      {
        writer.WriteAttributeString(name, "true");
      }
      else
      {
        writer.WriteAttributeString(name, "false");
      }
    }

    public static void SetAttribute(XmlTextWriter writer, string name, DateTime value)
    {
      writer.WriteAttributeString(name, Convert.ToString(value, Converter.DateTimeFormatInfo));
    }

    /// <summary>
    /// Transparent writes no attribute at all. An opaque colour is written by name when
    /// Obmevel.Utils.Defs.ColorNames has its RGB value, and otherwise as "#RRGGBB"; any other alpha
    /// gives "#AARRGGBB". Only the IReport overload reads names back.
    /// </summary>
    public static void SetAttribute(XmlTextWriter writer, string name, Color value)
    {
      if (value != Color.Transparent)
      {
        if (value.A == 255)
        {
          string colorName = Obmevel.Utils.Defs.ColorNames.Value(Converter.ToRGB(value));
          if (colorName != null)
          {
            writer.WriteAttributeString(name, colorName);            
          }
          else
          {
            string r = Obmevel.Utils.Converter.ToHex(value.R);
            string g = Obmevel.Utils.Converter.ToHex(value.G);
            string b = Obmevel.Utils.Converter.ToHex(value.B);
            writer.WriteAttributeString(name, "#" + r + g + b);
          }
        }
        else
        {
          string a = Obmevel.Utils.Converter.ToHex(value.A);
          string r = Obmevel.Utils.Converter.ToHex(value.R);
          string g = Obmevel.Utils.Converter.ToHex(value.G);
          string b = Obmevel.Utils.Converter.ToHex(value.B);
          writer.WriteAttributeString(name, "#" + a + r + g + b);
        }
      }
    }

    /// <summary>
    /// names maps each style to its written id. A null style, or one missing from the table, writes
    /// no attribute.
    /// </summary>
    public static void SetAttribute(XmlTextWriter writer, Hashtable names, IStyle value)
    {
      if ((value != null) && (names.Contains(value)))
      {
        string id = (string) names[value];
        writer.WriteAttributeString("style", id);
      }
    }
  }
}
