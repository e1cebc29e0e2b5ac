/*
 * Paints a block of text whose lines have already been broken into measured units: words,
 * compounds, spacing, leaders, images, metafiles and plots, each with a precomputed width, height
 * and ascent. Align must run after the lines are built and before Draw, because it sets each
 * line's Indent and the Extra width of spacing units, and Draw adds both to x. Draw walks the
 * lines twice using the same x and y arithmetic: the first pass paints highlight backgrounds, and
 * the second draws the content, strikeouts, underlines and hyperlink areas on top of them.
 * DrawCompound places combining marks over a base glyph, and UpdateHyperlink turns a Hyperlink
 * reference into a started graphics hyperlink.
 */
using Obmevel.Graphics;
using Obmevel.Report.Text;
using Obmevel.Utils;
using System;
using System.Collections.Generic;
using Unicode = Obmevel.Utils.Unicode;

namespace Obmevel.Report.Projection.Text
{
  internal class Text : Area
  {
    /// <summary>
    /// The source text model. It supplies the flow direction, alignment, default style and
    /// hyperlink, line interval, leader format, and the report used for fonts and ids.
    /// </summary>
    private readonly Obmevel.Report.Text.Text _text;

    public Text(Obmevel.Report.Text.Text text)
      : base()
    {
      _text = text;
      this.Lines = new LineCollection();
    }

    public LineCollection Lines { get; private set; }
    /// <summary>
    /// Optional large initial character drawn before the lines; its Width and Height are the box it
    /// occupies, including its spacings.
    /// </summary>
    public DropCap DropCap { get; set; }

    public override void Draw(IGraphics graphics)
    {
      // Nothing is drawn for an area with a zero or negative size.
      if ((this.Width <= 0) || (this.Height <= 0))
        return;
      // The start point is the view position of the client origin shifted by the scene's left and
      // top; every line restarts from rd.X.
      var coord = ClientToView(0, 0);
      var vx = coord.X;
      var vy = coord.Y;
      // color and hyperlink hold the last style and link applied, compared by reference, so
      // graphics state changes only when a unit carries a different object from the previous one.
      var color = (Style)null;
      var hyperlink = (Hyperlink)null;
      var rd = new Point(vx + _scene.Left, vy + _scene.Top);
      var x = rd.X;
      var y = rd.Y;
      if (this.DropCap != null)
      {
        #region DropCap
        var sd = this.DropCap.Value;
        var sp = sd.GetSpacings();
        var sx = x;
        var sy = y;
        // In right-to-left flow the drop cap sits at the right edge of the scene instead of the
        // left.
        if ((_text.Flow == TextFlow.RTL))
          sx = rd.X + _scene.Width - this.DropCap.Width;
        sx += sp.Left;
        sy += sp.Top;
        // Inner box after removing spacings; for example, a drop cap 40 wide with left spacing 4
        // and right spacing 6 gives sw = 30, which bounds the highlight and the decoration lines.
        var sw = this.DropCap.Width - sp.Left - sp.Right;
        var sh = this.DropCap.Height - sp.Top - sp.Bottom;
        var sc = sd.Style;
        // Falls back to the text's own style when the drop cap has none.
        if (sc == null)
          sc = _text.GetStyle();
        if (sc.FontVariant != FontVariant.Normal)
        {
          graphics.Font = sc.GetFont();
          // A subscript is moved down so that the font height ends at the bottom of the inner box.
          if (sc.FontVariant == FontVariant.Subscript)
          {
            sy += sh - graphics.FontMetrics.Height;
          }
        }
        else
          graphics.Font = sc.Font;
        if (sc.Highlight != null)
        {
          graphics.Brush = sc.Highlight;
          graphics.FillRectangle(sx, sy, sw, graphics.FontMetrics.Height);
        }
        var link = sd.Hyperlink;
        // The drop cap's link falls back to the text-wide link, and starting a new link first ends
        // any link still open.
        if (link == null) link = _text.Hyperlink;
        if (!ReferenceEquals(hyperlink, link))
        {
          hyperlink = link;
          if (graphics.HyperlinkStarted) graphics.EndHyperlink();
          UpdateHyperlink(hyperlink, graphics);
        }
        graphics.Brush = sc.Brush;
        graphics.DrawString(sx, sy, sd.Char.ToString());
        if (sc.Strikeout != null)
        {
          graphics.Pen = sc.Strikeout;
          // The strikeout sits a quarter of the font height above the ascent line drawn from the
          // glyph top.
          var strikeoutY = sy + graphics.FontMetrics.Ascent - (graphics.FontMetrics.Height / 4);
          graphics.DrawLine(sx, strikeoutY, sx + sw, strikeoutY);
        }
        if (sc.Underline != null)
        {
          graphics.Pen = sc.Underline;
          // The underline sits a tenth of the font height below the ascent, plus half the pen
          // width so the whole stroke stays below.
          var underlineY = sy + graphics.FontMetrics.Ascent + (graphics.FontMetrics.Height / 10) + (sc.Underline.Width / 2);
          graphics.DrawLine(sx, underlineY, sx + sw, underlineY);
        }
        #endregion
      }
      // i and ix let the line interval be added between lines but not after the last one.
      var i = 0;
      var ix = this.Lines.Count - 1;
      var u = default(Spacing);
      float indent, ascent, ax, ay, aw, ah;
      Rectangle rect;
      int uidx;
      // First pass, highlights only: a rectangle opens with zero width at the first highlighted
      // unit of a style run and is filled up to the current x when the style changes, when an
      // inactive spacing is reached, or when the line ends.
      foreach (var line in this.Lines)
      {
        ascent = line.Ascent;
        // LTR lines shift right by their Offset, while RTL lines shift left by the unused part of
        // the line, Width minus ActiveWidth.
        x += line.Indent;
        if ((int)_text.Flow == (int)TextFlow.LTR) x += line.Offset;
        else x -= line.Width - line.ActiveWidth;
        rect = null;
        uidx = 0;
        foreach (var u1 in line.Units)
        {
          // A style change closes the pending highlight with the old style's brush before the new
          // style is recorded.
          if (!ReferenceEquals(color, u1.Style))
          {
            if (rect != null)
            {
              if (color != null)
              {
                graphics.Brush = color.Highlight;
                graphics.FillRectangle(rect.X, rect.Y, x - rect.X, rect.Height);
              }
              rect = null;
            }
            color = u1.Style;
          }
          switch (u1.Type)
          {
            case UnitType.Word:
            case UnitType.Compound:
              var w = (Word)u1;
              // Non-normal font variants use the variant font's height, while normal text uses the
              // word's measured height; the top is placed so the word's ascent meets the line's
              // ascent.
              if ((rect == null) && (color.Highlight != null))
              {
                if (color.FontVariant != FontVariant.Normal)
                {
                  graphics.Font = color.GetFont();
                  rect = new Rectangle(x, y + ascent - w.Ascent, 0, graphics.FontMetrics.Height);
                }
                else
                  rect = new Rectangle(x, y + ascent - w.Ascent, 0, w.Height);
              }
              break;
            case UnitType.Space:
            case UnitType.Spacer:
            case UnitType.Tab:
              u = (Spacing)u1;
              // Only spacing inside ActiveStart..ActiveEnd is highlighted, and spacing outside
              // that range ends the current run.
              if ((uidx >= line.ActiveStart) && (uidx <= line.ActiveEnd))
              {
                if ((rect == null) && (color.Highlight != null))
                {
                  if (u1.Type == UnitType.Spacer)
                  {
                    graphics.Font = color.GetFont();
                    rect = new Rectangle(x, y + ascent - graphics.FontMetrics.Ascent, 0, graphics.FontMetrics.Height);
                  }
                  else
                    rect = new Rectangle(x, y + ascent - u.Ascent, 0, u.Height);
                }
              }
              else
                if (rect != null)
                {
                  graphics.Brush = color.Highlight;
                  graphics.FillRectangle(rect.X, rect.Y, x - rect.X, rect.Height);
                  rect = null;
                }
              // The justification extra from Align widens the spacing; the unit's own Width is
              // added after the switch.
              x += u.Extra;
              break;
            case UnitType.Leader:
              // A leader fills the rest of the line: in LTR it runs from x to the scene's right
              // edge, and in RTL from rd.X up to x, which moves x back by that width. For example,
              // in LTR with rd.X 0, x 120 and scene width 200, lw = 80.
              var l = (Leader)u1;
              var lx = x;
              var lw = x - rd.X;
              if (_text.Flow == TextFlow.RTL)
              {
                lx = rd.X;
                x -= lw;
              }
              else
                lw = _scene.Width - lw;
              // With no room left, nothing is stored or highlighted for the leader.
              if (lw > 0)
              {
                // The computed width is stored on the leader, so the x advance below and the
                // second pass both use it.
                l.Width = lw;
                if ((rect == null) && (color.Highlight != null))
                {
                  if (color.FontVariant != FontVariant.Normal)
                  {
                    graphics.Font = color.GetFont();
                    rect = new Rectangle(lx, y + ascent - l.Ascent, 0, graphics.FontMetrics.Height);
                  }
                  else
                    rect = new Rectangle(lx, y + ascent - l.Ascent, 0, l.Height);
                }
              }
              break;
            default:
              break;
          }
          x += u1.Width;
          uidx++;
        }
        // Fills a highlight still open at the end of the line.
        if (rect != null)
        {
          graphics.Brush = color.Highlight;
          graphics.FillRectangle(rect.X, rect.Y, x - rect.X, rect.Height);
          rect = null;
        }
        x = rd.X;
        y += line.Height;
        if (i < ix) y += _text.Interval;
        i++;
      }
      // The second pass repeats the position arithmetic and resets style tracking so fonts and
      // brushes are applied again; the hyperlink tracker carries over from the drop cap.
      color = null;
      x = rd.X;
      y = rd.Y;
      i = 0;
      foreach (var line in this.Lines)
      {
        ascent = line.Ascent;
        x += line.Indent;
        if ((int)_text.Flow == (int)TextFlow.LTR) x += line.Offset;
        else x -= line.Width - line.ActiveWidth;
        // strikeout and underline hold the start point of the current decoration run; each run is
        // drawn as one line up to x when the style changes, at inactive spacing, or at the end of
        // the line.
        var strikeout = default(Point);
        var underline = default(Point);
        uidx = 0;
        foreach (var u1 in line.Units)
        {
          #region HYPERLINK
          // A unit's link, or the text's link when the unit has none, starts a new hyperlink only
          // when it differs by reference from the current one.
          var link = u1.Hyperlink;
          if (link == null) link = _text.Hyperlink;
          if (!ReferenceEquals(hyperlink, link))
          {
            hyperlink = link;
            if (graphics.HyperlinkStarted) graphics.EndHyperlink();
            UpdateHyperlink(hyperlink, graphics);
          }
          #endregion
          #region STYLE
          if (!ReferenceEquals(color, u1.Style))
          {
            // Before switching styles, the previous style's decoration runs are drawn up to the
            // current x with that style's pens.
            if (strikeout != null)
            {
              if (color != null)
              {
                graphics.Pen = color.Strikeout;
                graphics.DrawLine(strikeout.X, strikeout.Y, x, strikeout.Y);
              }
              strikeout = null;
            }
            if (underline != null)
            {
              if (color != null)
              {
                graphics.Pen = color.Underline;
                graphics.DrawLine(underline.X, underline.Y, x, underline.Y);
              }
              underline = null;
            }
            color = u1.Style;
            // A new style sets the font, brush and character spacing used by every draw call until
            // the next style change.
            if (color != null)
            {
              graphics.Font = color.GetFont();
              graphics.Brush = color.Brush;
              graphics.CharSpacing = color.CharSpacing;
            }
          }
          #endregion
          switch (u1.Type)
          {
            case UnitType.Word:
              var w = (Word)u1;
              var wx = x;
              var wy = y + ascent;
              // Each word's top is placed at the line ascent minus the word's own ascent, so units
              // of different sizes share one baseline.
              graphics.DrawString(wx, wy - w.Ascent, w.Text);
              if ((strikeout == null) && (color.Strikeout != null))
                strikeout = new Point(x, y + ascent - w.Ascent + graphics.FontMetrics.Ascent - (graphics.FontMetrics.Height / 4));
              if ((underline == null) && (color.Underline != null))
                underline = new Point(x, y + ascent - w.Ascent + graphics.FontMetrics.Ascent + (graphics.FontMetrics.Height / 10) + (color.Underline.Width / 2));
              break;
            case UnitType.Compound:
              var cp = (Compound)u1;
              var cx = x;
              var cy = y + ascent - cp.Ascent;
              // Compounds go through DrawCompound, which positions each combining mark on its base
              // glyph.
              DrawCompound(graphics, cx, cy, cp.Text, cp.Marks);
              if ((strikeout == null) && (color.Strikeout != null))
                strikeout = new Point(x, y + ascent - cp.Ascent + graphics.FontMetrics.Ascent - (graphics.FontMetrics.Height / 4));
              if ((underline == null) && (color.Underline != null))
                underline = new Point(x, y + ascent - cp.Ascent + graphics.FontMetrics.Ascent + (graphics.FontMetrics.Height / 10) + (color.Underline.Width / 2));
              break;
            case UnitType.Space:
            case UnitType.Spacer:
            case UnitType.Tab:
              u = (Spacing)u1;
              if ((uidx >= line.ActiveStart) && (uidx <= line.ActiveEnd))
              {
                indent = u.Ascent;
                // A spacer takes its vertical position from the current font's ascent instead of
                // its stored ascent.
                if (u1.Type == UnitType.Spacer) indent = graphics.FontMetrics.Ascent;
                ax = x;
                ay = y + ascent - indent;
                // Spacing inside an open hyperlink extends the clickable area, including any
                // justification extra.
                if (graphics.HyperlinkStarted) graphics.HyperlinkArea(ax, ay, u.Width + u.Extra, u.Height);
                if ((strikeout == null) && (color.Strikeout != null))
                  strikeout = new Point(x, y + ascent - indent + graphics.FontMetrics.Ascent - (graphics.FontMetrics.Height / 4));
                if ((underline == null) && (color.Underline != null))
                  underline = new Point(x, y + ascent - indent + graphics.FontMetrics.Ascent + (graphics.FontMetrics.Height / 10) + (color.Underline.Width / 2));
              }
              else
              {
                if (strikeout != null)
                {
                  graphics.Pen = color.Strikeout;
                  graphics.DrawLine(strikeout.X, strikeout.Y, x, strikeout.Y);
                  strikeout = null;
                }
                if (underline != null)
                {
                  graphics.Pen = color.Underline;
                  graphics.DrawLine(underline.X, underline.Y, x, underline.Y);
                  underline = null;
                }
              }
              x += u.Extra;
              break;
            case UnitType.Image:
              var i1 = (Image)u1;
              var b1 = i1.Value;
              var v1 = b1.GetValue();
              // Images and metafiles without a value, and plots without a drawing, are not drawn,
              // but x still advances by their width.
              if (v1 == null) break;
              var p1 = b1.GetSpacings();
              ax = x + p1.Left;
              // Media are placed from the line top plus the unit's ascent and its spacings.
              ay = y + i1.Ascent + p1.Top;
              aw = b1.GetWidth();
              ah = b1.GetHeight();
              graphics.DrawImage(v1, ax, ay, aw, ah);
              if (!graphics.HyperlinkStarted) break;
              graphics.HyperlinkArea(ax, ay, aw, ah);
              break;
            case UnitType.Metafile:
              var m1 = (Metafile)u1;
              var b2 = m1.Value;
              var v2 = b2.GetValue();
              if (v2 == null) break;
              var p2 = b2.GetSpacings();
              ax = x + p2.Left;
              ay = y + m1.Ascent + p2.Top;
              aw = b2.GetWidth();
              ah = b2.GetHeight();
              // The playback scale is the target width divided by the metafile's own width, times
              // 100; for example, a box 50 wide for a metafile 200 wide gives 25.
              var sc1 = aw / v2.Width * 100;
              v2.Playback(graphics, ax, ay, sc1, _text.Report.FontManager);
              if (!graphics.HyperlinkStarted) break;
              graphics.HyperlinkArea(ax, ay, aw, ah);
              break;
            case UnitType.Plot:
              var pl = (Plot)u1;
              var b3 = pl.Value;
              var v3 = b3.Drawing;
              if (v3 == null) break;
              var p3 = b3.GetSpacings();
              ax = x + p3.Left;
              ay = y + pl.Ascent + p3.Top;
              aw = b3.Width;
              ah = b3.Height;
              v3.OnDraw(graphics, ax, ay, aw, ah);
              if (!graphics.HyperlinkStarted) break;
              graphics.HyperlinkArea(ax, ay, aw, ah);
              break;
            case UnitType.Leader:
              var l1 = (Leader)u1;
              // Uses the width that the first pass stored on the leader.
              var lw1 = l1.Width;
              if (lw1 > 0)
              {
                var lx1 = x;
                if (_text.Flow == TextFlow.RTL)
                {
                  lx1 = rd.X;
                  x -= lw1;
                }
                var y1 = y + ascent;
                var lw2 = lw1;
                // RepeatString builds the leader format repeated to fit lw2 and passes a width
                // back through lw2; in RTL the difference lw1 - lw2 moves the string so it ends at
                // the leader's right edge.
                var tl = Converter.RepeatString(_text.Leader.Format, graphics, ref lw2);
                var idnt = 0F;
                if (_text.Flow == TextFlow.RTL)
                  idnt = lw1 - lw2;
                graphics.DrawString(lx1 + idnt, y1 - l1.Ascent, tl);
                if ((strikeout == null) && (color.Strikeout != null))
                  strikeout = new Point(lx1, y + ascent - l1.Ascent + graphics.FontMetrics.Ascent - (graphics.FontMetrics.Height / 4));
                if ((underline == null) && (color.Underline != null))
                  underline = new Point(lx1, y + ascent - l1.Ascent + graphics.FontMetrics.Ascent + (graphics.FontMetrics.Height / 10) + (color.Underline.Width / 2));
              }
              break;
          }
          // Every unit, including skipped media, advances x by its Width.
          x += u1.Width;
          uidx++;
        }
        if (strikeout != null)
        {
          graphics.Pen = color.Strikeout;
          graphics.DrawLine(strikeout.X, strikeout.Y, x, strikeout.Y);
          strikeout = null;
        }
        if (underline != null)
        {
          graphics.Pen = color.Underline;
          graphics.DrawLine(underline.X, underline.Y, x, underline.Y);
          underline = null;
        }
        x = rd.X;
        y += line.Height;
        if (i < ix) y += _text.Interval;
        i++;
      }
      // Closes any hyperlink still open after the last unit.
      if (graphics.HyperlinkStarted)
        graphics.EndHyperlink();
    }

    /// <summary>
    /// marks holds ascending indices of combining characters within text; with no marks or no
    /// TrueType font, the text is drawn as one plain string. Otherwise each run of base characters
    /// is drawn and measured to advance x, and each group of consecutive marks is centered on the
    /// glyph just before it. For example, text of length 4 with marks [1, 2] draws text[0], places
    /// text[1] and text[2] on it, then draws text[3].
    /// </summary>
    private static void DrawCompound(IGraphics graphics, float x, float y, string text, int[] marks)
    {
      var ttf = graphics.Font.TTFont;
      if ((marks.IsNullOrEmpty()) || (ttf == null))
      {
        graphics.DrawString(x, y, text);
        return;
      }
      var size = graphics.Font.Size;
      var sb = new CharBuffer();
      var cb = new CharBuffer();
      var mx = 0;
      for (int i = 0, l = text.Length; i < l; i++)
      {
        // The next mark index, or the text length once no marks remain, ends the current run of
        // base characters.
        var mi = l;
        if (mx < marks.Length)
          mi = marks[mx];
        for (; i < mi; i++)
          sb.Add(text[i]);
        var ss = sb.ToString();
        graphics.DrawString(x, y, ss);
        x += graphics.StringWidth(ss);
        sb.Clear();
        // Reaching the end of the text means no mark follows, so the outer loop stops.
        if (i >= l) continue;
        #region FONT COMBINING
        var ch = text[i - 1];
        var baseBox = ttf.GlyphBox(ch);
        if (baseBox == null) continue;
        var adv = ttf.GlyphWidth(ch);
        var lsb = ttf.GlyphLsb(ch);
        // mv is the distance from the glyph box center to the end of the advance, scaled from
        // 1000-unit metrics to the font size. For example, advance 600, lsb 50, box width 500 and
        // size 10 give (600 - 50 - 250) / 1000 * 10 = 3, so ox = x - CharSpacing - 3 is the base's
        // center.
        var mv = (adv - lsb - ((baseBox.MaxX - baseBox.MinX) / 2)) / 1000F * size;
        var ox = x - graphics.CharSpacing - mv;
        var oy = y;
        cb.Add(text[i]);
        mx++;
        // Gathers marks at consecutive positions after the first; at the first gap i steps back so
        // that the outer loop's increment resumes right after the last mark.
        for (; mx < marks.Length; mx++)
        {
          i++;
          if (i != marks[mx])
          {
            i--;
            break;
          }
          cb.Add(text[i]);
        }
        foreach (var c in cb)
        {
          var markBox = ttf.GlyphBox(c);
          if (markBox == null) continue;
          var madv = ttf.GlyphWidth(c) / 1000F * size;
          var mlsb = ttf.GlyphLsb(c) / 1000F * size;
          // Each mark is centered on ox by subtracting half its advance.
          var mx1 = madv / 2;
          var my1 = 0F;
          var canon = Unicode.Defs.GetCanonicalClass(c);
          // The vertical offset depends on the mark's canonical group. Above and script marks
          // shift by the scaled difference between the mark box bottom and the base box top, less
          // a fraction of the font height, and script marks also shift sideways by mv plus their
          // left bearing. Below marks shift by a fourteenth of the font height, and other groups
          // stay level with the base.
          switch ((Unicode.CanonicalGroup)Unicode.Defs.CanonicalGroupMap[(byte)canon])
          {
            case Unicode.CanonicalGroup.Above:
              my1 = (((float)markBox.MinY - baseBox.MaxY) / 1000 * size) - (graphics.FontMetrics.Height / 14);
              break;
            case Unicode.CanonicalGroup.Below:
              my1 = graphics.FontMetrics.Height / 14;
              break;
            case Unicode.CanonicalGroup.Script:
              my1 = (((float)markBox.MinY - baseBox.MaxY) / 1000 * size) - (graphics.FontMetrics.Height / 16);
              mx1 += mv + mlsb;
              break;
          }
          graphics.DrawString(ox - mx1, oy + my1, c.ToString());
          #endregion
        }
        // Empties the mark buffer for the next group.
        cb.Clear();
      }
    }

    private void UpdateHyperlink(Hyperlink hyperlink, IGraphics graphics)
    {
      if (hyperlink == null) return;
      // Page references name a 1-based page and optional coordinates: one value gives the page,
      // two give page and y, and three give page, x and y. For example, Page:3 starts a link to
      // page index 2 at 0, 0.
      if (hyperlink.Reference.StartsWith("Page:"))
      {
        var page = 1;
        var x = 0F;
        var y = 0F;
        var values = Converter.Split(hyperlink.Reference.Substring(5));
        switch (values.Length)
        {
          case 1:
            page = Converter.ToInt(values[0]);
            break;
          case 2:
            page = Converter.ToInt(values[0]);
            y = Converter.ToPoints(values[1]);
            break;
          case 3:
            page = Converter.ToInt(values[0]);
            x = Converter.ToPoints(values[1]);
            y = Converter.ToPoints(values[2]);
            break;
        }
        graphics.StartHyperlink(page - 1, x, y);
      }
      else
      {
        // Other references are looked up among the report's ids; a known id without a destination
        // starts nothing, and an unknown reference is passed on as it is.
        if (_text.Report.Ids.ContainsKey(hyperlink.Reference))
        {
          var dst = _text.Report.Ids[hyperlink.Reference].GetDestination();
          if (dst != null)
            graphics.StartHyperlink(dst.Page.AbsoluteIndex, dst.X, dst.Y);
        }
        else
          graphics.StartHyperlink(hyperlink.Reference);
      }
    }

    /// <summary>
    /// Must run before Draw. It first resets every line's indent and every Space's extra, so
    /// repeated calls do not add to earlier results, then derives indents from the scene width,
    /// each line's Offset and its ActiveWidth.
    /// </summary>
    public void Align(float indent)
    {
      if (this.Lines.Count == 0)
        return;
      foreach (var l in this.Lines)
      {
        l.Indent = 0;
        foreach (var u in l.Units)
          if (u.Type == UnitType.Space)
            ((Space)u).Extra = 0;
      }
      var width = _scene.Width;
      switch (_text.Alignment)
      {
        case TextAlignment.Center:
          // Free space is split evenly on both sides; for example, width 200, offset 10 and active
          // width 150 give an indent of 20.
          foreach (var l in this.Lines)
            l.Indent = (width - l.Offset - l.ActiveWidth) / 2;
          break;
        case TextAlignment.Right:
          // All free space goes before the line.
          foreach (var l in this.Lines)
            l.Indent = width - l.Offset - l.ActiveWidth;
          break;
        case TextAlignment.Justify:
          foreach (var l in this.Lines)
            if (l.Terminal)
            {
              if (_text.Flow == TextFlow.RTL)
                l.Indent = width - l.Offset - l.ActiveWidth;
            }
            else if (l.ActiveEnd != -1)
            {
              var units = l.Units;
              var count = 0;
              for (int i = l.ActiveStart, e = l.ActiveEnd; i <= e; i++)
              {
                var u = units[i];
                // Counts the active units whose type is marked in _spacingMap.
                if (_spacingMap[(byte)u.Type]) count++;
              }
              if (count > 0)
              {
                // Free space is split evenly among counted units; for example, width 200, offset
                // 0, active width 170 and 3 units give 10 each.
                var extra = (width - l.Offset - l.ActiveWidth) / count;
                for (int i = l.ActiveStart, e = l.ActiveEnd; i <= e; i++)
                {
                  var u = units[i];
                  if (_spacingMap[(byte)u.Type])
                    ((Spacing)u).Extra = extra;
                }
              }
            }
          break;
        default: //TextAlignment.Left:
          break;
      }
      // The first-line indent is added on top of the alignment, in LTR flow only.
      if (_text.Flow == TextFlow.LTR)
        this.Lines[0].Indent += indent;
    }

#pragma warning disable
    /// <summary>
    /// Indexed by a UnitType's byte value; units whose entry is true are cast to Spacing when
    /// justifying.
    /// </summary>
    private static readonly bool[] _spacingMap = new bool[] { 
      false,
      true,
      true,
      true,
      false,
      false,
      false,
      false,
      false,
    };
#pragma warning restore
  }

  /// <summary>
  /// One line: Units in drawing order, Indent and Offset as horizontal shifts, ActiveWidth as the
  /// width used for alignment, Ascent as the shared baseline distance, and Height plus the text
  /// interval as the step to the next line.
  /// </summary>
  internal class Line
  {
    public Line()
    {
      this.Units = new UnitCollection();
      // An ActiveEnd of -1 marks a line with no active units, which Justify skips.
      this.ActiveEnd = -1;
    }

    public UnitCollection Units { get; private set; }
    public float Indent { get; set; }
    public float Offset { get; set; }
    public float Width { get; set; }
    public float Height { get; set; }
    public float Ascent { get; set; }
    public float ActiveWidth { get; set; }
    public int ActiveStart { get; set; }
    public int ActiveEnd { get; set; }
    /// <summary>
    /// Set on lines that Justify must not stretch.
    /// </summary>
    public bool Terminal { get; set; }
  }

  internal class LineCollection : List<Line>
  {
    public LineCollection()
    {
    }
  }

  internal class Space : Spacing
  {
    public Space(Style style, Hyperlink hyperlink)
      : base(style, hyperlink)
    {
    }

    public override UnitType Type
    {
      get { return UnitType.Space; }
    }
  }

  /// <summary>
  /// Base of every line element; its style and link are fixed at construction, while Width, Height
  /// and Ascent are set later, and Draw rewrites a leader's Width.
  /// </summary>
  internal abstract class Unit
  {
    protected Style _style;
    protected Hyperlink _hyperlink;
    protected float _width;
    protected float _height;
    protected float _ascent;

    public Unit(Style style, Hyperlink hyperlink)
    {
      _style = style;
      _hyperlink = hyperlink;
    }

    public abstract UnitType Type { get; }

    public Style Style
    {
      get { return _style; }
    }

    public Hyperlink Hyperlink
    {
      get { return _hyperlink; }
    }

    public float Width
    {
      get { return _width; }
      set { _width = value; }
    }

    public float Height
    {
      get { return _height; }
      set { _height = value; }
    }

    public float Ascent
    {
      get { return _ascent; }
      set { _ascent = value; }
    }
  }

  internal class UnitCollection : List<Unit>
  {
    public UnitCollection()
    {
    }
  }

  /// <summary>
  /// A run of text drawn with one DrawString call and positioned by its own ascent.
  /// </summary>
  internal class Word : Unit
  {
    protected string _text;

    public Word(Style style, Hyperlink hyperlink)
      : base(style, hyperlink)
    {
    }

    public override UnitType Type
    {
      get { return UnitType.Word; }
    }

    public string Text
    {
      get { return _text; }
      set { _text = value; }
    }
  }
}
