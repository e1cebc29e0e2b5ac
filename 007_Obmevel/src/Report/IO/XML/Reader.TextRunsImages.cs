/*
 * Turns report XML into rich-text runs, images, metafiles, rules, gaps and nested groups by
 * walking the shared `_reader` forward and calling add methods on the `IText`, `IImage` or group
 * object it is given. Each text-run loader takes the style and hyperlink it inherits, derives its
 * own style, then reads nodes until its closing tag. Along the way it adds text and hands nested
 * elements to other loaders through name-to-number symbol tables, where the value 1 marks the
 * element's own end tag. Box-like loaders collect borders, spacings, paddings, background and
 * similar settings into a `PropertyCollection`, first from shorthand attributes and then from
 * child elements, and assign the non-null results at the end. Images and metafiles are cached so
 * that repeated references share one object. Every loader reads attributes before moving the
 * reader, so it must be called while `_reader` still sits on the element's start tag.
 */
using System;
using System.IO;
using System.Xml;
using System.Data;
using System.Linq;
using System.Reflection.Emit;
using System.ComponentModel;
using Obmevel;
using Obmevel.Utils;
using Obmevel.Reflection.IL;
using Obmevel.Data;
using Obmevel.Data.Sql;
using Obmevel.Graphics;
using ImageConverters = Obmevel.Graphics.Image.Converters;
using ImageCompressors = Obmevel.Graphics.Image.Compressors;
using Obmevel.Report.Merge;
using Obmevel.Report.Page;
using Obmevel.Report.Text;
using Obmevel.Security.Cryptography;

namespace Obmevel.Report.IO.XML
{
  internal partial class Reader
  {
    /// <summary>
    /// Reads a link element. The one `Hyperlink` built from its `Reference` attribute is passed to
    /// every nested run, so all content inside the link shares the same link target.
    /// </summary>
    private void LoadTextLink(IText text, Style style)
    {
      Hyperlink hyperlink = new Hyperlink(GetAttribute("Reference"));
      // Attributes are read here and on the line above, before the first `Read` below moves the
      // reader off the start tag where they live.
      style = LoadStyle(style);
      // A self-closing element has no end tag, so looping would eat the parent's following nodes;
      // it contributes nothing and returns at once.
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        // On truncated input the loop ends quietly at end of file instead of spinning forever or
        // throwing.
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          // Whitespace nodes are added like text, so spaces between nested runs such as "a
          // <Bold>b</Bold>" survive.
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value, style, hyperlink);
            break;
          case XmlNodeType.Element:
            // An element name missing from the table is passed over, but the loop keeps reading,
            // so text inside it is still added with this link's style and hyperlink.
            if (_textLinkSymbols.ContainsKey(_reader.Name))
            {
              switch (_textLinkSymbols[_reader.Name])
              {
                // Table values start at 2 because 1 is reserved for this element's own end tag.
                // The target branch passes neither style nor hyperlink, and the image branch
                // passes only the hyperlink.
                case 2: LoadTextBlock(text, style, hyperlink); break;
                case 3: LoadTextMergeCode(text, style, hyperlink); break;
                case 4: LoadTextDateTime(text, style, hyperlink); break;
                case 5: LoadTextPageNumber(text, style, hyperlink); break;
                case 6: LoadTextLeader(text, style, hyperlink); break;
                case 7: LoadTextTarget(text); break;
                case 8: LoadTextImage(text, hyperlink); break;
                case 9: LoadBoldText(text, style, hyperlink); break;
                case 10: LoadItalicText(text, style, hyperlink); break;
                case 11: LoadUnderlinedText(text, style, hyperlink); break;
                case 12: LoadAllCapsText(text, style, hyperlink); break;
                case 13: LoadSmallCapsText(text, style, hyperlink); break;
                case 14: LoadTextInjector(text, style, hyperlink); break;
              }
            }
            break;
          case XmlNodeType.EndElement:
            // Nested loaders consume their own end tags, so the value-1 end tag seen here closes
            // this element. End tags of unknown children fall through and the loop goes on.
            if (_textLinkSymbols.ContainsKey(_reader.Name) && _textLinkSymbols[_reader.Name] == 1) return;
            break;
        }
      }
    }

    /// <summary>
    /// Reads a styled span. The inherited style goes through `LoadStyle`, and then optional `Font`
    /// and `Brush` attributes override parts of it. Text and nested elements are handled like in a
    /// link, but with the hyperlink passed in from the parent.
    /// </summary>
    private void LoadTextBlock(IText text, Style style, Hyperlink hyperlink)
    {
      style = LoadStyle(style);
      // With neither attribute present, the style returned by `LoadStyle` is used as is. With only
      // `Brush` present, the font stays `style.Font` and only the brush is replaced.
      if (ContainsAttribute("Font") || ContainsAttribute("Brush"))
      {
        Font font = style.Font;
        Brush brush = style.Brush;
        // A scratch collection lets the shorthand attribute strings go through the same
        // parse-and-build path as other properties, stored under the keys "Font" and "Brush" and
        // read straight back.
        PropertyCollection properties = new PropertyCollection();
        if (ContainsAttribute("Font"))
        {
          LoadFont("Font", properties, Converter.Split(GetAttribute("Font")));
          font = GetFont("Font", properties);
        }
        if (ContainsAttribute("Brush"))
        {
          LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush")));
          brush = GetBrush("Brush", properties);
        }
        style = GetStyle(font, brush);
      }
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value, style, hyperlink);
            break;
          case XmlNodeType.Element:
            if (_textBlockSymbols.ContainsKey(_reader.Name))
            {
              switch (_textBlockSymbols[_reader.Name])
              {
                case 2: LoadTextMergeCode(text, style, hyperlink); break;
                case 3: LoadTextDateTime(text, style, hyperlink); break;
                case 4: LoadTextPageNumber(text, style, hyperlink); break;
                case 5: LoadTextLeader(text, style, hyperlink); break;
                case 6: LoadTextTarget(text); break;
                case 7: LoadTextImage(text, hyperlink); break;
                // A nested link gets no hyperlink argument: `LoadTextLink` builds its own from its
                // `Reference` attribute, so inside that subtree the inner link replaces the outer
                // one.
                case 8: LoadTextLink(text, style); break;
                case 9: LoadBoldText(text, style, hyperlink); break;
                case 10: LoadItalicText(text, style, hyperlink); break;
                case 11: LoadUnderlinedText(text, style, hyperlink); break;
                case 12: LoadAllCapsText(text, style, hyperlink); break;
                case 13: LoadSmallCapsText(text, style, hyperlink); break;
                case 14: LoadTextInjector(text, style, hyperlink); break;
              }
            }
            break;
          case XmlNodeType.EndElement:
            if (_textBlockSymbols.ContainsKey(_reader.Name) && _textBlockSymbols[_reader.Name] == 1) return;
            break;
        }
      }
    }

    /// <summary>
    /// Adds a named merge-code placeholder without reading any child nodes. If the element has
    /// content, the caller's loop reads that content as ordinary text.
    /// </summary>
    private void LoadTextMergeCode(IText text, Style style, Hyperlink hyperlink)
    {
      String name = GetAttribute("Name");
      style = LoadStyle(style);
      text.AddMergeCode(name, style, hyperlink);
    }

    private void LoadTextDateTime(IText text, Style style, Hyperlink hyperlink)
    {
      // The `Format` string is handed over unparsed; it may be null when the attribute is absent.
      String format = GetAttribute("Format");
      style = LoadStyle(style);
      text.AddDateTime(format, style, hyperlink);
    }

    private void LoadTextPageNumber(IText text, Style style, Hyperlink hyperlink)
    {
      // `Format` defaults to "Decimal". `Enum.Parse` here is case-sensitive and throws
      // `ArgumentException` for a name that is not a `PageNumberFormat` member.
      PageNumberFormat format = (PageNumberFormat)Enum.Parse(typeof(PageNumberFormat), GetAttribute("Format", "Decimal"));
      style = LoadStyle(style);
      text.AddPageNumber(format, style, hyperlink);
    }

    private void LoadTextLeader(IText text, Style style, Hyperlink hyperlink)
    {
      // `Format` defaults to "Dots", and is parsed with the same case-sensitive `Enum.Parse` rules
      // as page numbers.
      LeaderFormat format = (LeaderFormat)Enum.Parse(typeof(LeaderFormat), GetAttribute("Format", "Dots"));
      style = LoadStyle(style);
      text.AddLeader(format, style, hyperlink);
    }

    /// <summary>
    /// Registers a named target with its caption. No style or hyperlink is involved, and child
    /// nodes are left for the caller's loop.
    /// </summary>
    private void LoadTextTarget(IText text)
    {
      String name = GetAttribute("Name");
      String caption = GetAttribute("Caption");
      text.AddTarget(name, caption);
    }

    /// <summary>
    /// Reads an inline image. The bitmap comes from the shared cache, and `Width` and `Height`
    /// default to the image's pixel size converted to points. Indents and vertical alignment, which
    /// defaults to "Bottom", are read before the image is added to the text.
    /// </summary>
    private void LoadTextImage(IText text, Hyperlink hyperlink)
    {
      String source = GetAttribute("Source");
      ImageConverters.Converter converter = LoadImageConverter(Converter.Split(GetAttribute("Converter")));
      ImageCompressors.Compressor compressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor")));
      // The image has to be loaded before the size attributes, because its pixel dimensions supply
      // their defaults.
      Image image = GetImage(source, converter, compressor);
      Single width = GetAttribute("Width", Converter.PixelsToPoints(image.Width));
      Single height = GetAttribute("Height", Converter.PixelsToPoints(image.Height));
      PropertyCollection properties = new PropertyCollection();
      // Both indent loads write into the same collection under "Indents", and `GetIndents` then
      // builds the value from whatever was gathered.
      LoadIndents("Indents", properties, Converter.Split(GetAttribute("Indents")));
      LoadIndents("Indents", "Indents", properties);
      Indents indents = GetIndents("Indents", properties);
      ImageAlignment alignment = (ImageAlignment)Enum.Parse(typeof(ImageAlignment), GetAttribute("Alignment", "Bottom"));
      text.AddContent(image, new Size(width, height), indents, alignment, hyperlink);
    }

    /// <summary>
    /// Reads bold text without looking at any attributes. The new font keeps the parent's name,
    /// size and flags and ORs in `Bold`, so an italic parent yields Bold|Italic, and the parent's
    /// brush is kept.
    /// </summary>
    private void LoadBoldText(IText text, Style style, Hyperlink hyperlink)
    {
      Font font1 = style.Font;
      Brush brush = style.Brush;
      Font font2 = GetFont(font1.Name, font1.Size, font1.Style | FontStyle.Bold);
      style = GetStyle(font2, brush);
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value, style, hyperlink);
            break;
          case XmlNodeType.Element:
            // Only italic, underline, all-caps, small-caps and injector elements are dispatched
            // here; any other child element is passed over while its text is still added in bold.
            if (_boldTextSymbols.ContainsKey(_reader.Name))
            {
              switch (_boldTextSymbols[_reader.Name])
              {
                case 2: LoadItalicText(text, style, hyperlink); break;
                case 3: LoadUnderlinedText(text, style, hyperlink); break;
                case 4: LoadAllCapsText(text, style, hyperlink); break;
                case 5: LoadSmallCapsText(text, style, hyperlink); break;
                case 6: LoadTextInjector(text, style, hyperlink); break;
              }
            }
            break;
          case XmlNodeType.EndElement:
            if (_boldTextSymbols.ContainsKey(_reader.Name) && _boldTextSymbols[_reader.Name] == 1) return;
            break;
        }
      }
    }

    /// <summary>
    /// Same pattern as bold, adding the `Italic` flag to the parent's font and dispatching bold,
    /// underline, caps and injector children.
    /// </summary>
    private void LoadItalicText(IText text, Style style, Hyperlink hyperlink)
    {
      Font font1 = style.Font;
      Brush brush = style.Brush;
      Font font2 = GetFont(font1.Name, font1.Size, font1.Style | FontStyle.Italic);
      style = GetStyle(font2, brush);
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value, style, hyperlink);
            break;
          case XmlNodeType.Element:
            if (_italicTextSymbols.ContainsKey(_reader.Name))
            {
              switch (_italicTextSymbols[_reader.Name])
              {
                case 2: LoadBoldText(text, style, hyperlink); break;
                case 3: LoadUnderlinedText(text, style, hyperlink); break;
                case 4: LoadAllCapsText(text, style, hyperlink); break;
                case 5: LoadSmallCapsText(text, style, hyperlink); break;
                case 6: LoadTextInjector(text, style, hyperlink); break;
              }
            }
            break;
          case XmlNodeType.EndElement:
            if (_italicTextSymbols.ContainsKey(_reader.Name) && _italicTextSymbols[_reader.Name] == 1) return;
            break;
        }
      }
    }

    /// <summary>
    /// Same pattern as bold, adding the `Underline` flag to the parent's font and dispatching bold,
    /// italic, caps and injector children.
    /// </summary>
    private void LoadUnderlinedText(IText text, Style style, Hyperlink hyperlink)
    {
      Font font1 = style.Font;
      Brush brush = style.Brush;
      Font font2 = GetFont(font1.Name, font1.Size, font1.Style | FontStyle.Underline);
      style = GetStyle(font2, brush);
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value, style, hyperlink);
            break;
          case XmlNodeType.Element:
            if (_underlinedTextSymbols.ContainsKey(_reader.Name))
            {
              switch (_underlinedTextSymbols[_reader.Name])
              {
                case 2: LoadBoldText(text, style, hyperlink); break;
                case 3: LoadItalicText(text, style, hyperlink); break;
                case 4: LoadAllCapsText(text, style, hyperlink); break;
                case 5: LoadSmallCapsText(text, style, hyperlink); break;
                case 6: LoadTextInjector(text, style, hyperlink); break;
              }
            }
            break;
          case XmlNodeType.EndElement:
            if (_underlinedTextSymbols.ContainsKey(_reader.Name) && _underlinedTextSymbols[_reader.Name] == 1) return;
            break;
        }
      }
    }

    /// <summary>
    /// Keeps the parent style unchanged and uppercases every text and whitespace node with
    /// `ToUpper`, which follows the current culture.
    /// </summary>
    private void LoadAllCapsText(IText text, Style style, Hyperlink hyperlink)
    {
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        // No element branch exists, so text inside any nested element is uppercased and added too,
        // with this element's style.
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            text.AddContent(_reader.Value.ToUpper(), style, hyperlink);
            break;
          case XmlNodeType.EndElement:
            // The loop ends at the first end tag literally named "AllCaps" rather than through a
            // symbol table.
            if (_reader.Name == "AllCaps") return;
            break;
        }
      }
    }

    /// <summary>
    /// Simulates small capitals character by character. Lowercase letters are uppercased and drawn
    /// with a font at 0.75 times the parent size, while all other characters keep the parent style.
    /// For example, "Ab" under a 12-point font gives 'A' at 12 points and 'B' at 9 points.
    /// </summary>
    private void LoadSmallCapsText(IText text, Style style, Hyperlink hyperlink)
    {
      Font font1 = style.Font;
      Brush brush = style.Brush;
      Font font2 = GetFont(font1.Name, font1.Size * 0.75f, font1.Style);
      Style style2 = GetStyle(font2, brush);
      if (_reader.IsEmptyElement) return;
      for (;;)
      {
        if (_reader.EOF) return;
        _reader.Read();
        switch (_reader.NodeType)
        {
          case XmlNodeType.Text:
          case XmlNodeType.Whitespace:
            String s = _reader.Value;
            for (var i = 0; i < s.Length; i++)
            {
              var ch = s[i];
              // `Char.IsLower` is false for digits, punctuation and spaces, so those keep the
              // full-size style.
              if (Char.IsLower(ch)) text.AddContent(Char.ToUpper(ch), style2, hyperlink);
              else text.AddContent(ch, style, hyperlink);
            }
            break;
          case XmlNodeType.EndElement:
            // Like all-caps, the loop ends only at an end tag named exactly "SmallCaps", and
            // nested elements are not dispatched.
            if (_reader.Name == "SmallCaps") return;
            break;
        }
      }
    }

    /// <summary>
    /// Passes the name together with the current text, style and hyperlink to the report callback,
    /// so outside code can add content at this point. With no callback set, the element adds
    /// nothing.
    /// </summary>
    private void LoadTextInjector(IText text, Style style, Hyperlink hyperlink)
    {
      String name = GetAttribute("Name");
      if (_report.Callback != null) _report.Callback.OnInjector(name, text, style, hyperlink);
    }

    /// <summary>
    /// Builds line-numbering settings from a fresh default object, passing each current value as
    /// the attribute fallback so that absent attributes leave the defaults in place.
    /// </summary>
    private LineNumbering LoadTextLineNumbering()
    {
      LineNumbering lineNumbering = new LineNumbering();
      lineNumbering.Style = LoadStyle(lineNumbering.Style);
      lineNumbering.First = GetAttribute("First", lineNumbering.First);
      lineNumbering.OffsetX = GetAttribute("OffsetX", lineNumbering.OffsetX);
      lineNumbering.OffsetY = GetAttribute("OffsetY", lineNumbering.OffsetY);
      return lineNumbering;
    }

    /// <summary>
    /// Reads first-letter settings. The style comes from attributes, and indents are gathered from
    /// the shorthand attribute and from any child indents element before they are applied.
    /// </summary>
    private FirstLetter LoadTextFirstLetter()
    {
      FirstLetter firstLetter = new FirstLetter();
      firstLetter.Style = LoadStyle(firstLetter.Style);
      PropertyCollection properties = new PropertyCollection();
      LoadIndents("Indents", properties, Converter.Split(GetAttribute("Indents")));
      LoadIndents("Indents", "Indents", properties);
      if (!_reader.IsEmptyElement)
      {
        Boolean go = true;
        while (go)
        {
          // If the input ends before the closing tag, the object is returned early and the indents
          // collected so far are never applied.
          if (!Next()) return firstLetter;
          if (_textFirstLetterSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                // Value 2 marks a child indents element, read into the same "Indents" entry; value
                // 1 marks this element's own end tag.
                if (_textFirstLetterSymbols[_reader.Name] == 2) LoadIndents("Indents", "", properties);
                break;
              case XmlNodeType.EndElement:
                if (_textFirstLetterSymbols[_reader.Name] == 1) go = false;
                break;
            }
          }
        }
      }
      Indents indents = GetIndents("Indents", properties);
      // Only a non-null result replaces the default indents of the new `FirstLetter`.
      if (indents != null) firstLetter.Indents = indents;
      return firstLetter;
    }

    /// <summary>
    /// Applies attributes and decoration to an image already added to its parent. Scalar attributes
    /// fall back to the image's current values. Borders, spacings, paddings and background are each
    /// gathered from a shorthand attribute, from a second load, and from child elements into one
    /// collection, then assigned once at the end.
    /// </summary>
    private void LoadImage(IImage image)
    {
      String trsp = GetAttribute("TransparentColor");
      // The transparent colour is handed over as the raw attribute string and is set only when the
      // attribute exists.
      if (trsp != null) image.SetTransparentColor(trsp);
      image.Alpha = GetAttribute("Alpha", image.Alpha);
      image.KeepRatio = GetAttribute("KeepRatio", image.KeepRatio);
      image.Width = LoadWidth(image.Width);
      image.Height = LoadHeight(image.Height);
      PropertyCollection properties = new PropertyCollection();
      LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders")));
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", properties, Converter.Split(GetAttribute("Background")));
      LoadBackground("Background", "Background", properties);
      if (!_reader.IsEmptyElement)
      {
        Boolean go = true;
        while (go)
        {
          // `Next` returning false means the input ended inside the element; the method then
          // returns before any collected decoration is applied.
          if (!Next()) return;
          // Names outside the table are skipped, and no text node is read here, so stray text
          // inside an image element is ignored.
          if (_imageSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (_imageSymbols[_reader.Name])
                {
                  // Child elements pass an empty second argument but write under the same keys as
                  // the attribute loads above, so all sources end up in one entry per property.
                  case 2: LoadBorders("Borders", "", properties); break;
                  case 3: LoadSpacings("Spacings", "", properties); break;
                  case 4: LoadPaddings("Paddings", "", properties); break;
                  case 5: LoadBackground("Background", "", properties); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (_imageSymbols[_reader.Name] == 1) go = false;
                break;
            }
          }
        }
      }
      Borders borders = GetBorders("Borders", properties);
      Spacings spacings = GetSpacings("Spacings", properties);
      Paddings paddings = GetPaddings("Paddings", properties);
      Background background = GetBackground("Background", properties);
      // A null result means nothing was given for that property, so the image keeps its existing
      // value.
      if (borders != null) image.Borders = borders;
      if (spacings != null) image.Spacings = spacings;
      if (paddings != null) image.Paddings = paddings;
      if (background != null) image.Background = background;
    }

    /// <summary>
    /// Maps split attribute values to an image converter. Missing or empty values give the shared
    /// RGB converter. The first value must name a `ConverterType` member, or `Enum.Parse` throws.
    /// For BW, one value gives the shared BW instance, and two or three values build a new
    /// `BWConverter` from `Convert.ToInt32` of the second value and, if present,
    /// `Convert.ToBoolean` of the third.
    /// </summary>
    private ImageConverters.Converter LoadImageConverter(String[] values)
    {
      if (values == null || values.Length == 0) return ImageConverters.RGB;
      ImageConverters.ConverterType type = (ImageConverters.ConverterType)Enum.Parse(typeof(ImageConverters.ConverterType), values[0]);
      switch (type)
      {
        case ImageConverters.ConverterType.RGB  : return ImageConverters.RGB;
        case ImageConverters.ConverterType.Grey : return ImageConverters.Grey;
        case ImageConverters.ConverterType.BW   :
          switch (values.Length)
          {
            case 1: return ImageConverters.BW;
            case 2: return new ImageConverters.BWConverter(Convert.ToInt32(values[1]));
            case 3: return new ImageConverters.BWConverter(Convert.ToInt32(values[1]), Convert.ToBoolean(values[2]));
          }
          // With four or more values the BW branch matches no case, breaks out, and RGB is
          // returned.
          break;
      }
      return ImageConverters.RGB;
    }
    /// <summary>
    /// Maps split attribute values to a compressor, with JPEG when nothing is given. "JPEG" with a
    /// second value builds a new `JPEGCompressor` from that value as an integer, and any values
    /// after it are ignored. Flate and CCITT always return their shared instances and ignore extra
    /// values.
    /// </summary>
    private ImageCompressors.Compressor LoadImageCompressor(String[] values)
    {
      if (values == null || values.Length == 0) return ImageCompressors.JPEG;
      ImageCompressors.CompressorType type = (ImageCompressors.CompressorType)Enum.Parse(typeof(ImageCompressors.CompressorType), values[0]);
      switch (type)
      {
        case ImageCompressors.CompressorType.JPEG  : 
          if (values.Length == 1) return ImageCompressors.JPEG; 
          else return new ImageCompressors.JPEGCompressor(Convert.ToInt32(values[1]));
        case ImageCompressors.CompressorType.Flate : return ImageCompressors.Flate;
        case ImageCompressors.CompressorType.CCITT : return ImageCompressors.CCITT;
      }
      return ImageCompressors.JPEG;
    }

    /// <summary>
    /// Returns a cached `Image` for the combination of source, converter and compressor, so the
    /// same file requested with a different converter becomes a separate cached image. A null
    /// source throws `NullReferenceException` and an empty one throws `IndexOutOfRangeException` at
    /// `source[0]`.
    /// </summary>
    private Image GetImage(String source, ImageConverters.Converter converter, ImageCompressors.Compressor compressor)
    {
      Image.HashKey key = new Image.HashKey(source, converter, compressor);
      if (_images.ContainsKey(key))
      {
        return _images[key];
      }
      else
      {
        Image im;
        // A leading '#' names an embedded resource: the rest of the string is the key into
        // `_resources`, and its bytes are read from memory.
        if (source[0] == '#')
        {
          im = new Image(new MemoryStream(_resources[source.Substring(1)]));
        }
        else
        {
          // The "Loader:" prefix is 7 characters, so `Substring(7)` hands over only what follows
          // it. When `ImageLoader` is null, such a source falls through and is treated as a path.
          if (_report.ImageLoader != null && source.StartsWith("Loader:"))
          {
            im = _report.ImageLoader.Load(source.Substring(7));
          }
          else
          {
            // Plain sources are file paths, passed through `PathResolver` when one is set.
            if (_report.PathResolver != null) im = new Image(_report.PathResolver.Resolve(source));
            else im = new Image(source);
          }
        }
        // Preferences are set on every newly created image, including loader-supplied ones, before
        // caching. Later hits with the same key return this object with these settings.
        im.Preferences.Converter = converter;
        im.Preferences.Compressor = compressor;
        _images.Add(key, im);
        return im;
      }
    }

    /// <summary>
    /// Works like `LoadImage` but sets only `Width` among the size and scalar settings, then
    /// gathers and applies borders, spacings, paddings and background the same way.
    /// </summary>
    private void LoadMetafile(IMetafile metafile)
    {
      metafile.Width = LoadWidth(metafile.Width);
      PropertyCollection properties = new PropertyCollection();
      LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders")));
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", properties, Converter.Split(GetAttribute("Background")));
      LoadBackground("Background", "Background", properties);
      if (!_reader.IsEmptyElement)
      {
        Boolean go = true;
        while (go)
        {
          // If the input ends before the closing tag, the method returns and none of the collected
          // decoration is applied.
          if (!Next()) return;
          if (_metafileSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (_metafileSymbols[_reader.Name])
                {
                  case 2: LoadBorders("Borders", "", properties); break;
                  case 3: LoadSpacings("Spacings", "", properties); break;
                  case 4: LoadPaddings("Paddings", "", properties); break;
                  case 5: LoadBackground("Background", "", properties); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (_metafileSymbols[_reader.Name] == 1) go = false;
                break;
            }
          }
        }
      }
      Borders borders = GetBorders("Borders", properties);
      Spacings spacings = GetSpacings("Spacings", properties);
      Paddings paddings = GetPaddings("Paddings", properties);
      Background background = GetBackground("Background", properties);
      if (borders != null) metafile.Borders = borders;
      if (spacings != null) metafile.Spacings = spacings;
      if (paddings != null) metafile.Paddings = paddings;
      if (background != null) metafile.Background = background;
    }

    /// <summary>
    /// Caches metafiles by source string alone. It resolves '#' resources, "Loader:" sources
    /// through `MetafileLoader`, and paths through `PathResolver` with the same rules as
    /// `GetImage`, including the exceptions for a null or empty source.
    /// </summary>
    private Metafile GetMetafile(String source)
    {
      if (_metafiles.ContainsKey(source))
      {
        return _metafiles[source];
      }
      else
      {
        Metafile mf;
        if (source[0] == '#')
        {
          mf = new Metafile(new MemoryStream(_resources[source.Substring(1)]));
        }
        else
        {
          if (_report.MetafileLoader != null && source.StartsWith("Loader:"))
          {
            mf = _report.MetafileLoader.Load(source.Substring(7));
          }
          else
          {
            if (_report.PathResolver != null) mf = new Metafile(_report.PathResolver.Resolve(source));
            else mf = new Metafile(source);
          }
        }
        _metafiles.Add(source, mf);
        return mf;
      }
    }

    /// <summary>
    /// Reads a horizontal rule. The pen is loaded once from the element, and vertical spacings come
    /// from the shorthand attribute, a second load and any child spacings element. The pen and
    /// spacings are assigned only when non-null.
    /// </summary>
    private void LoadRule(IRule rule)
    {
      PropertyCollection properties = new PropertyCollection();
      LoadPen("Pen", "", properties);
      LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
      LoadVerticalSpacings("Spacings", "Spacings", properties);
      if (!_reader.IsEmptyElement)
      {
        Boolean go = true;
        while (go)
        {
          // Running out of input inside the rule returns before the pen and spacings are applied.
          if (!Next()) return;
          if (_ruleSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                if (_ruleSymbols[_reader.Name] == 2) LoadVerticalSpacings("Spacings", "", properties);
                break;
              case XmlNodeType.EndElement:
                if (_ruleSymbols[_reader.Name] == 1) go = false;
                break;
            }
          }
        }
      }
      Pen pen = GetPen("Pen", properties);
      VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
      if (pen != null) rule.Pen = pen;
      if (spacings != null) rule.Spacings = spacings;
    }

    /// <summary>
    /// A gap carries only a height, with its current height used as the fallback.
    /// </summary>
    private void LoadGap(IGap gap)
    {
      gap.Height = LoadHeight(gap.Height);
    }

    /// <summary>
    /// Reads a group and, recursively, everything inside it. `Layout` defaults to "Vertical" and is
    /// parsed case-sensitively. Size, `KeepSolid` and decoration are gathered first, and then each
    /// child element is dispatched to add and load the matching content object in document order.
    /// </summary>
    private void LoadGroup(IGroup group)
    {
      group.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
      group.Width = LoadWidth(group.Width);
      group.Height = LoadHeight(group.Height);
      group.KeepSolid = GetAttribute("KeepSolid", group.KeepSolid);
      PropertyCollection properties = new PropertyCollection();
      LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment")));
      LoadAlignment("Alignment", "Alignment", properties);
      LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders")));
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", properties, Converter.Split(GetAttribute("Background")));
      LoadBackground("Background", "Background", properties);
      if (!_reader.IsEmptyElement)
      {
        Boolean go = true;
        while (go)
        {
          // If the input ends inside the group, the method returns without applying alignment,
          // borders, spacings, paddings or background.
          if (!Next()) return;
          if (_groupSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (_groupSymbols[_reader.Name])
                {
                  // Value 1 plays two roles. As a start tag it adds and loads a nested group,
                  // which consumes its own end tag. As an end tag it closes this group.
                  case 1: LoadGroup(group.AddGroup()); break;
                  case 2: LoadAlignment("Alignment", "", properties); break;
                  case 3: LoadBorders("Borders", "", properties); break;
                  case 4: LoadSpacings("Spacings", "", properties); break;
                  case 5: LoadPaddings("Paddings", "", properties); break;
                  case 6: LoadBackground("Background", "", properties); break;
                  // `Content` defaults to an empty string, so a quick text without it is still
                  // added.
                  case 7: LoadQuickText(group.AddQuickText(GetAttribute("Content", String.Empty))); break;
                  case 8:
                    // The converter and compressor attributes are read from the child element
                    // itself before the cached image is fetched and added.
                    String quickSource = GetAttribute("Source");
                    ImageConverters.Converter quickConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter")));
                    ImageCompressors.Compressor quickCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor")));
                    Image quickImage = GetImage(quickSource, quickConverter, quickCompressor);
                    LoadQuickImage(group.AddQuickImage(quickImage));
                    break;
                  case 9: LoadQuickList(group.AddQuickList()); break;
                  case 10: LoadQuickTable(group.AddQuickTable()); break;
                  case 11: LoadText(group.AddText()); break;
                  case 12:
                    String imageSource = GetAttribute("Source");
                    ImageConverters.Converter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter")));
                    ImageCompressors.Compressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor")));
                    Image image = GetImage(imageSource, imageConverter, imageCompressor);
                    LoadImage(group.AddImage(image));
                    break;
                  case 13: LoadMetafile(group.AddMetafile(GetMetafile(GetAttribute("Source")))); break;
                  case 14: LoadRule(group.AddRule()); break;
                  case 15: LoadGap(group.AddGap()); break;
                  case 16: LoadChain(group.AddChain()); break;
                  case 17: LoadBand(group.AddBand()); break;
                  case 18: LoadTable(group.AddTable()); break;
                  case 19: LoadGrid(group.AddGrid()); break;
                  case 20: LoadFlow(group.AddFlow()); break;
                  case 21: LoadList(group.AddList()); break;
                  case 22: LoadTree(group.AddTree()); break;
                  case 23: LoadSite(group.AddSite()); break;
                  case 24: LoadCanvas(group.AddCanvas()); break;
                  case 25: LoadRotator(group.AddRotator()); break;
                  case 26: LoadContainer(group.AddContainer(GetAttribute("Name"))); break;
                  case 27:
                    // The `Container` attribute is looked up in `_containers` at the moment the
                    // condition element is read, so the named container has to be present there by
                    // then.
                    IContainer container = _containers[GetAttribute("Container")];
                    Boolean fit = GetAttribute("Fit", false);
                    LoadCondition(group.AddCondition(container, fit));
                    break;
                  case 28: LoadStretcher(group.AddStretcher()); break;
                  // Dummy and page-break children read no attributes and have nothing further to
                  // load.
                  case 29: group.AddDummy(); break;
                  case 30: group.AddPageBreak(); break;
                  case 31: LoadTOC(group.AddTOC()); break;
                  case 32: LoadIndex(group.AddIndex()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (_groupSymbols[_reader.Name] == 1) go = false;
                break;
            }
          }
        }
      }
      // Decoration gathered from the group's attributes and child elements is applied once all
      // children are loaded; null results leave the group's defaults untouched.
      ContentAlignment alignment = GetContentAlignment("Alignment", properties);
      Borders borders = GetBorders("Borders", properties);
      Spacings spacings = GetSpacings("Spacings", properties);
      Paddings paddings = GetPaddings("Paddings", properties);
      Background background = GetBackground("Background", properties);
      if (alignment != null) group.Alignment = alignment;
      if (borders != null) group.Borders = borders;
      if (spacings != null) group.Spacings = spacings;
      if (paddings != null) group.Paddings = paddings;
      if (background != null) group.Background = background;
    }
  }
}
