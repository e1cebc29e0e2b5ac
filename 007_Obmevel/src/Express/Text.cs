/*
 * Lays out styled text in a column of fixed width on a report page and draws it there. AddContent
 * and AddLineBreak turn text into a flat list of word, space and line-break units, and each unit
 * carries its style and an optional hyperlink. Measure gets the metrics of each unit and breaks
 * the units into lines that fit the column, splitting a word that cannot fit even on an empty
 * line. Align then sets each line's indent or its justify spacing, and Measure returns the column
 * width and total height. Draw runs Measure again on its own graphics, paints highlights in a
 * first pass, then draws text, links, strikeout, underline and an optional leader in a second
 * pass. Splitting changes the stored unit list itself, and the line layout is discarded at the end
 * of Draw.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;

namespace Obmevel.Express
{
    using FontVariant = Obmevel.Report.FontVariant;
    using TextAlignment = Obmevel.Report.TextAlignment;

    //--------------------------------------------------------------------------------------------------------------------
    internal class Text : Element, IText
    {
        /// <summary>
        /// One style shared by every Text instance; each new instance starts with it until Style is
        /// assigned.
        /// </summary>
        static Style _defaultStyle;
        Style _style;
        /// <summary>
        /// Origin of the block in page coordinates; Draw also rotates around this point when Angle
        /// is non-zero.
        /// </summary>
        float _left;
        float _top;
        float _angle;
        /// <summary>
        /// Column width used for wrapping, alignment and the leader fill; it defaults to 0 and the
        /// setter rejects negative values.
        /// </summary>
        float _width;
        TextAlignment _alignment;
        /// <summary>
        /// Extra offset for the first line only: Measure starts that line's width at this value and
        /// Align adds it to the first line's indent.
        /// </summary>
        float _indent;
        /// <summary>
        /// Vertical gap added between lines, never after the last one, in both Measure and Draw.
        /// </summary>
        float _interval;
        /// <summary>
        /// String repeated after the end of the last line toward the right edge of the column; null
        /// or empty turns the fill off.
        /// </summary>
        string _leader;
        /// <summary>
        /// Flat token list built by AddContent; Measure may replace a Word in it with its split
        /// halves.
        /// </summary>
        UnitCollection _units;
        /// <summary>
        /// Line layout built by Measure and consumed by Align and Draw; Draw sets it back to null
        /// when it finishes.
        /// </summary>
        LineCollection _lines;

        static Text()
        {
            // Runs once per type, before any instance or the DefaultStyle getter is used.
            _defaultStyle = new Style(new Graphics.Fonts.Arial(12), new Graphics.SolidColorBrush(Graphics.Colors.Black));
        }

        //----------------------------------------------------------------------------------------------------------------
        public static Style DefaultStyle
        {
            get { return _defaultStyle; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public Text(Page page)
            : base(page)
        {
            // New blocks are left-aligned with the shared default style and no content; Width
            // stays 0 until set.
            _style = _defaultStyle;
            _alignment = TextAlignment.Left;
            _units = new UnitCollection();
        }

        //----------------------------------------------------------------------------------------------------------------
        public Style Style
        {
            get { return _style; }
            set
            {
                // Null is rejected because AddContent and the measuring code read members of the
                // style without checking it.
                if (value == null) { throw new ArgumentNullException(); }
                _style = value;
            }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Left
        {
            get { return _left; }
            set { _left = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Top
        {
            get { return _top; }
            set { _top = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Angle
        {
            get { return _angle; }
            set { _angle = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Width
        {
            get { return _width; }
            set
            {
                // Zero is allowed; a negative width would make every wrapping comparison in
                // Measure meaningless.
                if (value < 0) { throw new ArgumentOutOfRangeException("value", "[0.0, ...]"); }
                _width = value;
            }
        }

        //----------------------------------------------------------------------------------------------------------------
        public TextAlignment Alignment
        {
            get { return _alignment; }
            set { _alignment = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Indent
        {
            get { return _indent; }
            set { _indent = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public float Interval
        {
            get { return _interval; }
            set { _interval = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public String Leader
        {
            get { return _leader; }
            set { _leader = value; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public UnitCollection Units
        {
            get { return _units; }
        }

        //----------------------------------------------------------------------------------------------------------------
        public void AddLineBreak()
        {
            // The break takes the block's current style, so its height is that style's line
            // height; it never carries a hyperlink.
            _units.Add(new EOL(_style, null));
        }

        //----------------------------------------------------------------------------------------------------------------
        public void AddContent(string text)
        {
            AddContent(text, _style, null);
        }

        //----------------------------------------------------------------------------------------------------------------
        public void AddContent(string text, Style style)
        {
            AddContent(text, style, null);
        }

        //----------------------------------------------------------------------------------------------------------------
        public void AddContent(string text, Hyperlink hyperlink)
        {
            AddContent(text, _style, hyperlink);
        }

        //----------------------------------------------------------------------------------------------------------------
        public void AddContent(string text, Style style, Hyperlink hyperlink)
        {
            // Both arguments are required; hyperlink may be null, which means the text links
            // nowhere.
            if (text == null) { throw new ArgumentNullException("text"); }
            if (style == null) { throw new ArgumentNullException("style"); }

            // Collapses CRLF into a single CR so a Windows line ending produces one EOL unit
            // instead of two.
            text = text.Replace("\r\n", "\r");
            Word word = null;

            // Builds units in order, for example "Hi you\r\n!" becomes Word(Hi), Space, Word(you),
            // EOL, Word(!). A word still being built is always flushed before a separator unit.
            foreach (char symbol in text)
            {
                switch (symbol)
                {
                    // Each space becomes its own Space unit, so two spaces in a row give two units
                    // and two widths.
                    case ' ':
                        if (word != null)
                        {
                            _units.Add(word);
                            word = null;
                        }
                        _units.Add(new Space(style, hyperlink));
                        break;
                    case '\n':
                    case '\r':
                        if (word != null)
                        {
                            _units.Add(word);
                            word = null;
                        }
                        _units.Add(new EOL(style, hyperlink));
                        break;
                    // Tabs are dropped without acting as separators, so "a\tb" becomes the single
                    // word "ab".
                    case '\t':
                        break;
                    default:
                        // A word is opened lazily on its first non-separator character and gathers
                        // characters until the next separator.
                        if (word == null)
                        {
                            word = new Word(style, hyperlink);
                        }
                        word.Text.Add(symbol);
                        break;
                }
            }
            // Flushes a trailing word that no separator closed. Words from separate calls stay
            // separate units but sit next to each other, and Measure treats such neighbours as one
            // unbreakable run.
            if (word != null)
            {
                _units.Add(word);
            }
            // New units have no metrics yet, so the next Measure must run MeasureUnits over the
            // whole list.
            _units.Measured = false;
        }

        //----------------------------------------------------------------------------------------------------------------
        public override Destination GetDestination()
        {
            // Link target for other elements pointing at this block: its page, x 0 and the block's
            // top.
            return new Destination(_page, 0, _top);
        }

        //----------------------------------------------------------------------------------------------------------------
        public Obmevel.Graphics.Size Measure()
        {
            // Measures with a fresh graphics object built from the report's TrueType fonts, for
            // callers that have no drawing surface.
            return Measure(new Graphics.Graphics(_page.Report.TTFonts));
        }

        //----------------------------------------------------------------------------------------------------------------
        Graphics.Size Measure(Graphics.IGraphics graphics)
        {
            // Unit metrics are recomputed only when the collection is flagged as unmeasured.
            if (!_units.Measured)
            {
                MeasureUnits(graphics);
            }

            float height = 0;
            _lines = new LineCollection();
            // The first line starts with its width already holding the indent, so wrapping on that
            // line leaves room for it.
            Line line = new Line();
            line.Width += _indent;
            line.ActiveWidth = line.Width;
            // Counts spaces placed since the last word on the current line. They are credited to
            // ActiveCount only when another word follows on the same line, which leaves trailing
            // spaces outside the active part.
            int spaces = 0;

            int i = 0;
            int count = _units.Count;

            // The index is controlled by hand. A case can set it back by one or skip the trailing
            // increment with continue so that the same unit is looked at again on a fresh line;
            // splitting changes count as units are inserted.
            while (i < count)
            {
                Unit unit = _units[i];
                switch (unit.Type)
                {
                    case UnitType.Word:
                        // Если ширина слова превышает ширину колонки, ...
                        float length = unit.Width;
                        // After this loop j is the index just past the run of adjacent Word units
                        // starting at i, and length is their combined width. The run is treated as
                        // one word because no break point lies between them.
                        int j = i + 1;
                        for (; j < count; j++)
                        {
                            unit = _units[j];
                            if (unit.Type != UnitType.Word)
                            {
                                break;
                            }
                            length += unit.Width;
                        }
                        // A run longer than the whole column cannot fit even on an empty line, so
                        // it has to be broken inside a word.
                        if (length > _width)
                        {
                            // ... то разбиваем его на (обычно) две части
                            unit = _units[i];
                            // First moves whole Word units of the run onto the current line while
                            // each still fits; this stops inside the run because the run as a
                            // whole is wider than the column.
                            while (line.Width + unit.Width < _width)
                            {
                                if (line.Height < unit.Height) { line.Height = unit.Height; }
                                if (line.Ascent < unit.Ascent) { line.Ascent = unit.Ascent; }
                                line.Units.Add(unit);
                                line.Width += unit.Width;
                                line.ActiveCount++;
                                line.ActiveCount += spaces;
                                spaces = 0;
                                i++;
                                unit = _units[i];
                            }
                            line.ActiveWidth = line.Width;

                            // Both halves inherit the style and link of the word being split. When
                            // the line holds no word yet, SplitWord is told to force at least one
                            // character into the first half so layout always moves forward.
                            Word start = new Word(unit.Style, unit.Hyperlink);
                            Word end = new Word(unit.Style, unit.Hyperlink);
                            SplitWord(graphics, (Word)unit, start, end, _width - line.Width, line.ActiveCount == 0);

                            // The original word is taken out of the unit list, and its halves, or
                            // the untouched remainder, are put back in its place.
                            _units.RemoveAt(i);
                            // Part of the word fit: it closes out the current line and is stored
                            // at i, and the rest, if any, goes to i+1, where the next iteration
                            // places it on a new line. count rises by one because one unit became
                            // two.
                            if (start.Width > 0)
                            {
                                // SplitWord only computes widths, so the vertical metrics are
                                // copied from the original unit.
                                start.Height = unit.Height;
                                start.Ascent = unit.Ascent;

                                if (line.Height < start.Height) { line.Height = start.Height; }
                                if (line.Ascent < start.Ascent) { line.Ascent = start.Ascent; }
                                line.Units.Add(start);
                                line.Width += start.Width;
                                line.ActiveWidth = line.Width;
                                line.ActiveCount++;
                                line.ActiveCount += spaces;
                                spaces = 0;
                                _units.Insert(i, start);

                                if (end.Width > 0)
                                {
                                    end.Height = unit.Height;
                                    end.Ascent = unit.Ascent;

                                    _units.Insert(i + 1, end);
                                    count++;
                                }
                            }
                            else
                            {
                                // Nothing fit on the current line, so end holds the whole word. It
                                // is put back at i, and i-- cancels the increment below so that
                                // the same word is tried again on the new line.
                                end.Height = unit.Height;
                                end.Ascent = unit.Ascent;

                                _units.Insert(i, end);
                                i--;
                            }

                            // A line closed by wrapping always adds the interval after itself. The
                            // new line starts without the indent, which applies only to the first
                            // line.
                            height += line.Height + _interval;
                            _lines.Add(line);
                            line = new Line();
                            spaces = 0;
                        }
                        else if (line.Width + length > _width)
                        {
                            // The run fits the column but not the rest of this line: close the
                            // line, even if it holds only spaces, and continue without
                            // incrementing so the run is retried on the empty line.
                            height += line.Height + _interval;
                            _lines.Add(line);
                            line = new Line();
                            spaces = 0;
                            continue;
                        }
                        else
                        {
                            // The run fits, so its words are appended in order, and any pending
                            // spaces are credited to ActiveCount with the first of them.
                            for (; i < j; i++)
                            {
                                unit = _units[i];
                                if (line.Height < unit.Height) { line.Height = unit.Height; }
                                if (line.Ascent < unit.Ascent) { line.Ascent = unit.Ascent; }
                                line.Units.Add(unit);
                                line.ActiveCount++;
                                line.ActiveCount += spaces;
                                spaces = 0;
                            }
                            // Leaves i on the last word of the run so the shared increment below
                            // moves to the unit after the run.
                            i--;
                            line.Width += length;
                            line.ActiveWidth = line.Width;
                        }
                        break;
                    // A space widens the line but not ActiveWidth; it becomes active only if a
                    // word follows on this line.
                    case UnitType.Space:
                        if (line.Height < unit.Height) { line.Height = unit.Height; }
                        if (line.Ascent < unit.Ascent) { line.Ascent = unit.Ascent; }
                        line.Units.Add(unit);
                        line.Width += unit.Width;
                        spaces++;
                        break;
                    // A line-break unit ends the line explicitly, and Wrapped marks this so
                    // Justify leaves the line ragged. Its 10-point width counts toward Width but
                    // not ActiveWidth.
                    case UnitType.EOL:
                        if (line.Height < unit.Height) { line.Height = unit.Height; }
                        if (line.Ascent < unit.Ascent) { line.Ascent = unit.Ascent; }
                        line.Units.Add(unit);
                        line.Width += unit.Width;
                        line.Wrapped = true;
                        height += line.Height;

                        // The interval is skipped after a break that is the very last unit, so the
                        // total height has no trailing gap.
                        if (i < count - 1)
                        {
                            height += _interval;
                        }

                        _lines.Add(line);
                        line = new Line();
                        spaces = 0;
                        break;
                }
                i++;
            }

            if (line.Units.Count > 0)
            {
                height += line.Height;
                line.ActiveCount += spaces;
                _lines.Add(line);
            }

            // Align is run only after every line is complete, because Center, Right and Justify
            // need each line's final ActiveWidth.
            Align();
            return new Graphics.Size(_width, height);
        }

        //----------------------------------------------------------------------------------------------------------------
        void MeasureUnits(Graphics.IGraphics graphics)
        {
            // The style starts as null so the first unit always loads font metrics; they are then
            // reloaded only when a unit's Style differs from the previous one.
            Style currentStyle = null;
            float ascent = 0;
            float descent = 0;
            float height = 0;

            foreach (Unit unit in _units)
            {
                if (currentStyle != unit.Style)
                {
                    currentStyle = unit.Style;
                    // Height, ascent and descent come from the style's base font, so variant text
                    // keeps the line height of its base font.
                    graphics.Font = currentStyle.Font;
                    graphics.CharSpacing = currentStyle.CharSpacing;

                    Graphics.FontMetrics metrix = graphics.FontMetrics;
                    ascent = metrix.Ascent;
                    descent = metrix.Descent;
                    height = metrix.Height;

                    // For a non-normal variant, widths are then measured with the variant font
                    // from GetFont. For Subscript the ascent becomes the variant font's height
                    // minus the base descent, which moves the glyphs down relative to the line's
                    // baseline.
                    if (currentStyle.FontVariant != FontVariant.Normal)
                    {
                        graphics.Font = currentStyle.GetFont();

                        if (currentStyle.FontVariant == FontVariant.Subscript)
                        {
                            ascent = graphics.FontMetrics.Height - descent;
                        }
                    }
                }

                // Every unit, whatever its type, gets the vertical metrics of its style; Measure
                // uses them to find each line's tallest unit and largest ascent.
                unit.Ascent = ascent;
                unit.Height = height;
                switch (unit.Type)
                {
                    case UnitType.EOL:
                        // A line break has a fixed nominal width of 10.
                        unit.Width = 10;
                        break;
                    case UnitType.Space:
                        // A non-zero WordSpacing in the style replaces the font's own space width.
                        if (currentStyle.WordSpacing != 0)
                        {
                            unit.Width = currentStyle.WordSpacing;
                        }
                        else
                        {
                            unit.Width = graphics.CharWidth(' ');
                        }
                        break;
                    case UnitType.Word:
                        // Width is reset before summing so measuring again does not add to an old
                        // value; a word's width is the sum of its character widths in the font
                        // that is currently set.
                        unit.Width = 0;
                        foreach (char symbol in ((Word)unit).Text)
                        {
                            unit.Width += graphics.CharWidth(symbol);
                        }
                        break;
                }
            }
        }

        //----------------------------------------------------------------------------------------------------------------
        void SplitWord(Obmevel.Graphics.IGraphics graphics, Word word, Word start, Word end, float width, bool first)
        {
            // Measures with the same variant font that MeasureUnits used for widths, so split
            // widths agree with whole-word widths.
            graphics.Font = word.Style.GetFont();
            graphics.CharSpacing = word.Style.CharSpacing;

            // pos is the running width of the characters placed in start; once follow is false,
            // every remaining character goes to end.
            float pos = 0;
            bool follow = true;

            foreach (char symbol in word.Text)
            {
                float symbolWidth = graphics.CharWidth(symbol);

                if (follow)
                {
                    pos += symbolWidth;
                    // A character stays in start while the cumulative width is within the limit.
                    // first forces exactly one character in and is then cleared. For example, with
                    // 5-wide characters and a limit of 12, "ab" goes to start (width 10) and "c"
                    // onward goes to end; with a limit of 3 and first set, only "a" is forced.
                    if (pos <= width || first)
                    {
                        start.Text.Add(symbol);
                        start.Width = pos;
                        first = false;
                    }
                    else
                    {
                        // The character that overflowed falls through to the block below, so it is
                        // the first character of end.
                        follow = false;
                    }
                }
                if (!follow)
                {
                    end.Text.Add(symbol);
                    end.Width += symbolWidth;
                }
            }
        }

        //----------------------------------------------------------------------------------------------------------------
        void Align()
        {
            // An empty layout has no first line to take the indent, so it returns before the final
            // step.
            if (_lines.Count == 0) { return; }

            // Clears the results of any earlier Align on these lines so offsets and extra spacing
            // never add up across calls.
            foreach (Line line in _lines)
            {
                line.Indent = 0;
                foreach (Unit unit in line.Units)
                {
                    if (unit.Type == UnitType.Space)
                    {
                        ((Space)unit).Extra = 0;
                    }
                }
            }

            switch (_alignment)
            {
                // Centres the active part of the line, which leaves out trailing spaces. For
                // example, a width of 100 and an ActiveWidth of 60 give an indent of 20.
                case TextAlignment.Center:
                    foreach (Line line in _lines)
                    {
                        line.Indent = (_width - line.ActiveWidth) / 2;
                    }
                    break;
                // Right alignment pushes the last word to the right edge; with the same numbers
                // the indent is 40.
                case TextAlignment.Right:
                    foreach (Line line in _lines)
                    {
                        line.Indent = _width - line.ActiveWidth;
                    }
                    break;
                case TextAlignment.Justify:
                    // Counts down so that index reaches 0 on the last line, which is left ragged
                    // along with lines ended by an explicit break.
                    int index = _lines.Count;
                    foreach (Line line in _lines)
                    {
                        index--;
                        if (line.Wrapped || index == 0) { continue; }

                        UnitCollection units = line.Units;
                        int spaces = 0;
                        // Only spaces before the last word are considered, so trailing spaces
                        // never take extra width.
                        int count = line.ActiveCount;
                        for (int i = 0; i < count; i++)
                        {
                            Unit unit = units[i];
                            if (unit.Type == UnitType.Space)
                            {
                                spaces++;
                            }
                        }
                        // A line with no space between words, such as a single word, cannot be
                        // stretched and is left as it is.
                        if (spaces <= 0) { continue; }

                        // The free room is shared equally among the gaps. For example, a width of
                        // 100, an ActiveWidth of 80 and 4 spaces give each space 5 extra.
                        float extra = (_width - line.ActiveWidth) / spaces;
                        for (int i = 0; i < count; i++)
                        {
                            Unit unit = units[i];
                            if (unit.Type == UnitType.Space)
                            {
                                ((Space)unit).Extra = extra;
                            }
                        }
                    }
                    break;
                case TextAlignment.Left:
                default:
                    break;
            }
            // The first line gets the indent on top of any alignment offset; its ActiveWidth
            // already included the indent, so Center and Right account for it too.
            _lines[0].Indent += _indent;
        }

        //----------------------------------------------------------------------------------------------------------------
        public override void Draw(Graphics.IGraphics graphics)
        {
            // Lays out again on the drawing surface actually used, which also rebuilds _lines for
            // the passes below.
            Measure(graphics);

            // Saving state here and restoring it at the end keeps the rotation and the pen, brush
            // and font changes from leaking to later elements.
            graphics.SaveState();
            if (_angle != 0)
            {
                graphics.Rotate(_left, _top, _angle);
            }

            Hyperlink hyperlink = null;
            Style style = null;

            // left and top stay fixed while x and y walk through the lines. x returns to left at
            // the start of every line, and y grows by the line height plus the interval.
            float left = _left;
            float top = _top;
            float x = left;
            float y = top;
            int j = 0;
            // Index of the last line, used to skip the interval after it and to find where the
            // leader goes.
            int lineCount = _lines.Count - 1;

            // The first pass paints only highlight backgrounds, so that every text pass drawn
            // afterwards sits on top of them, including where units or lines overlap.
            foreach (Line line in _lines)
            {
                float ascent = line.Ascent;
                // Each unit's top is the line's ascent minus its own ascent below the line top, so
                // units of mixed sizes share one baseline.
                x += line.Indent;

                int i = 0;
                foreach (Unit unit in line.Units)
                {
                    switch (unit.Type)
                    {
                        case UnitType.Word:
                            Word word = (Word)unit;
                            if (word.Style.Highlight != null)
                            {
                                float left2 = x;
                                float top2 = y + ascent - word.Ascent;
                                graphics.Brush = word.Style.Highlight;
                                graphics.FillRectangle(left2, top2, word.Width, word.Height);
                            }
                            break;
                        case UnitType.Space:
                            Space space = (Space)unit;
                            // Only active spaces, those before the line's last word, get a
                            // highlight, and it includes the extra width from Justify; trailing
                            // spaces still advance x.
                            if (i < line.ActiveCount)
                            {
                                if (space.Style.Highlight != null)
                                {
                                    float left2 = x;
                                    float top2 = y + ascent - space.Ascent;
                                    graphics.Brush = space.Style.Highlight;
                                    graphics.FillRectangle(left2, top2, space.Width + space.Extra, space.Height);
                                }
                            }
                            x += space.Extra;
                            break;
                    }
                    x += unit.Width;
                    i++;
                }

                // Последняя строка - выравнивание слева для заполнения символом лидера
                if (!string.IsNullOrEmpty(_leader) && j == lineCount)
                {
                    // The highlight for the leader fill uses the style of the line's last unit.
                    Unit unit = line.Units[line.Units.Count - 1];

                    if (unit.Style.Highlight != null)
                    {
                        float left2 = x;
                        float top2 = y + ascent - unit.Ascent;
                        // The room left between the end of the text and the right edge of the
                        // column.
                        float width = _width - (x - left);
                        graphics.Font = unit.Style.Font;
                        graphics.CharSpacing = unit.Style.CharSpacing;
                        float width2 = graphics.StringWidth(_leader);
                        float width3 = width2;
                        // Fits whole copies of the leader: the loop overshoots by one copy and the
                        // line after it takes that copy back. For example, a room of 25 and a
                        // leader 10 wide give 20, which is two copies and matches what the second
                        // pass draws.
                        while (width3 < width)
                        {
                            width3 += width2;
                        }
                        width3 -= width2;

                        graphics.Brush = unit.Style.Highlight;
                        graphics.FillRectangle(left2, top2, width3, unit.Height);
                    }
                }

                // Следующая строка
                x = left;
                // Vertical advance is the same as in Measure: the line height, plus the interval
                // except after the last line.
                y += line.Height;
                if (j < lineCount)
                {
                    y += _interval;
                }
                j++;
            }

            // Clears the style so the first unit of the second pass always sets font, brush and
            // char spacing on the graphics.
            style = null;

            x = left;
            y = top;
            j = 0;

            // The second pass draws text and decorations. The hyperlink and style state carry over
            // from line to line, while the strikeout and underline segments are reset for every
            // line.
            foreach (Line line in _lines)
            {
                float ascent = line.Ascent;
                x += line.Indent;

                // start is the left point of a strikeout segment still open and end that of an
                // underline segment; each is drawn from its point up to the current x when closed.
                Graphics.Point start = null;
                Graphics.Point end = null;

                int i = 0;
                foreach (Unit unit in line.Units)
                {
                    // A link opens or changes only when the unit's hyperlink object differs from
                    // the previous unit's, so a link can cover many units and lines. An open link
                    // is always ended before the next one starts.
                    if (hyperlink != unit.Hyperlink)
                    {
                        hyperlink = unit.Hyperlink;
                        if (graphics.HyperlinkStarted)
                        {
                            graphics.EndHyperlink();
                        }
                        if (hyperlink != null)
                        {
                            if (hyperlink.Reference.StartsWith("Page:"))
                            {
                                // The "Page:" prefix is five characters long, so the rest is the
                                // address. One part gives a page; two give a page and a top; three
                                // give a page, a left and a top.
                                string[] parts = Utils.Converter.Split(hyperlink.Reference.Substring(5));
                                int page = 1;
                                float destLeft = 0;
                                float destTop = 0;
                                // Any other number of parts leaves page 1 at position 0,0.
                                switch (parts.Length)
                                {
                                    case 1:
                                        page = Utils.Converter.ToInt(parts[0]);
                                        break;
                                    case 2:
                                        page = Utils.Converter.ToInt(parts[0]);
                                        destTop = Utils.Converter.ToPoints(parts[1]);
                                        break;
                                    case 3:
                                        page = Utils.Converter.ToInt(parts[0]);
                                        destLeft = Utils.Converter.ToPoints(parts[1]);
                                        destTop = Utils.Converter.ToPoints(parts[2]);
                                        break;
                                }
                                // The page number in the reference counts from 1, while
                                // StartHyperlink takes an index counting from 0, hence page - 1.
                                graphics.StartHyperlink(page - 1, destLeft, destTop);
                            }
                            else if (_page.Report.Ids.ContainsKey(hyperlink.Reference))
                            {
                                // A reference that names an element id in the report links to that
                                // element's own destination; when the element returns no
                                // destination, no link is started.
                                Element element = _page.Report.Ids[hyperlink.Reference];
                                Destination destination = element.GetDestination();
                                if (destination != null)
                                {
                                    graphics.StartHyperlink(destination.Page.Index, destination.X, destination.Y);
                                }
                            }
                            else
                            {
                                // Any other reference is passed on as an external link target.
                                graphics.StartHyperlink(hyperlink.Reference);
                            }
                        }
                    }

                    // When the style changes, open strikeout and underline segments are finished
                    // with the old style's pens up to the current x, before the new font, brush
                    // and spacing are set.
                    if (style != unit.Style)
                    {
                        if (start != null)
                        {
                            if (style != null)
                            {
                                graphics.Pen = style.Strikeout;
                                graphics.DrawLine(start.X, start.Y, x, start.Y);
                            }
                            start = null;
                        }
                        if (end != null)
                        {
                            if (style != null)
                            {
                                graphics.Pen = style.Underline;
                                graphics.DrawLine(end.X, end.Y, x, end.Y);
                            }
                            end = null;
                        }

                        style = unit.Style;
                        graphics.Font = style.GetFont();
                        graphics.Brush = style.Brush;
                        graphics.CharSpacing = style.CharSpacing;
                    }

                    switch (unit.Type)
                    {
                        case UnitType.Word:
                            Word word = (Word)unit;
                            float wordLeft = x;
                            float wordTop = y + ascent;
                            // Text is drawn at the unit's top inside the shared baseline, using
                            // the variant font from GetFont.
                            graphics.DrawString(wordLeft, wordTop - word.Ascent, word.Text.ToString());
                            if (start == null && style.Strikeout != null)
                            {
                                Graphics.FontMetrics metrix = graphics.FontMetrics;
                                // Strikeout runs a quarter of the font height above the font's
                                // baseline. For example, an ascent of 10 and a height of 12 put it
                                // 3 above the baseline.
                                start = new Graphics.Point(x, y + ascent - word.Ascent + metrix.Ascent - metrix.Height / 4);
                            }
                            if (end == null && style.Underline != null)
                            {
                                Graphics.FontMetrics metrix = graphics.FontMetrics;
                                // Underline runs a tenth of the font height below the baseline
                                // plus half the pen width, so the pen's upper edge sits at that
                                // offset.
                                end = new Graphics.Point(x, y + ascent - word.Ascent + metrix.Ascent + metrix.Height / 10 + style.Underline.Width / 2);
                            }
                            break;
                        case UnitType.Space:
                            Space space = (Space)unit;
                            // Active spaces continue decorations and, while a link is open, add
                            // their full box, extra width included, to the link area.
                            if (i < line.ActiveCount)
                            {
                                float left2 = x;
                                float top2 = y + ascent - space.Ascent;
                                if (graphics.HyperlinkStarted)
                                {
                                    graphics.HyperlinkArea(left2, top2, space.Width + space.Extra, space.Height);
                                }

                                if (start == null && style.Strikeout != null)
                                {
                                    Graphics.FontMetrics metrix = graphics.FontMetrics;
                                    start = new Graphics.Point(x, y + ascent - space.Ascent + metrix.Ascent - metrix.Height / 4);
                                }
                                if (end == null && style.Underline != null)
                                {
                                    Graphics.FontMetrics metrix = graphics.FontMetrics;
                                    end = new Graphics.Point(x, y + ascent - space.Ascent + metrix.Ascent + metrix.Height / 10 + style.Underline.Width / 2);
                                }
                            }
                            else
                            {
                                // Reaching an inactive trailing space ends any decoration at its
                                // left edge, so lines do not run under trailing spaces.
                                if (start != null)
                                {
                                    graphics.Pen = style.Strikeout;
                                    graphics.DrawLine(start.X, start.Y, x, start.Y);
                                    start = null;
                                }
                                if (end != null)
                                {
                                    graphics.Pen = style.Underline;
                                    graphics.DrawLine(end.X, end.Y, x, end.Y);
                                    end = null;
                                }
                            }
                            // Justify spacing moves everything after the space to the right; the
                            // space's own width is added below, with every other unit's.
                            x += space.Extra;
                            break;
                        case UnitType.EOL:
                            // An explicit break closes decorations at its left edge, so its
                            // nominal width is never underlined.
                            if (start != null)
                            {
                                graphics.Pen = style.Strikeout;
                                graphics.DrawLine(start.X, start.Y, x, start.Y);
                                start = null;
                            }
                            if (end != null)
                            {
                                graphics.Pen = style.Underline;
                                graphics.DrawLine(end.X, end.Y, x, end.Y);
                                end = null;
                            }
                            break;
                    }
                    x += unit.Width;
                    i++;
                }

                // Последняя строка - выравнивание слева для заполнения символом лидера
                if (!string.IsNullOrEmpty(_leader) && j == lineCount)
                {
                    // The buffer gets one copy for each loop pass, the same count as the highlight
                    // in the first pass.
                    Utils.CharBuffer buffer = new Utils.CharBuffer();
                    float width = _width - (x - left);
                    float width2 = graphics.StringWidth(_leader);
                    float width3 = width2;
                    while (width3 < width)
                    {
                        buffer.Add(_leader);
                        width3 += width2;
                    }
                    float left2 = x;
                    // The leader uses the font that is current on the graphics, the last unit's
                    // variant font, and its top is placed so that it shares the line's baseline.
                    float top2 = y + ascent - graphics.FontMetrics.Ascent;
                    graphics.DrawString(left2, top2, buffer.ToString());

                    // Moving x past the leader makes open strikeout or underline segments, closed
                    // just below, extend under the leader.
                    x += (width3 - width2);
                }

                // Дорисовать черту зачеркивания на конце строки
                if (start != null)
                {
                    graphics.Pen = style.Strikeout;
                    graphics.DrawLine(start.X, start.Y, x, start.Y);
                    start = null;
                }

                // Дорисовать черту подчеркивания на конце строки
                if (end != null)
                {
                    graphics.Pen = style.Underline;
                    graphics.DrawLine(end.X, end.Y, x, end.Y);
                    end = null;
                }

                // Следующая строка
                x = left;
                y += line.Height;
                if (j < lineCount)
                {
                    y += _interval;
                }
                j++;
            }

            // A link still open after the last unit is closed here, since the loop only ends a
            // link when another one starts.
            if (graphics.HyperlinkStarted)
            {
                graphics.EndHyperlink();
            }

            // Undoes the rotation and graphics state changes made since SaveState.
            graphics.RestoreState();
            // The line layout is dropped; the next Measure or Draw builds it again from the unit
            // list.
            _lines = null;
        }

        //----------------------------------------------------------------------------------------------------------------
        public override void Process(Visitor visitor)
        {
            // Text has no child elements, so the visitor gets only this node followed right away
            // by its exit.
            visitor.Process(this);
            visitor.Exit(this);
        }

        //================================================================================================================
        public enum UnitType
        {
            /// <summary>
            /// Kind of a token, used by every switch instead of type checks.
            /// </summary>
            Word,
            Space,
            EOL
        }

        //================================================================================================================
        public abstract class Unit
        {
            /// <summary>
            /// Style and hyperlink are fixed when the unit is built. Width, height and ascent are
            /// filled in by MeasureUnits and, for split halves, by Measure.
            /// </summary>
            protected Style _style;
            protected Hyperlink _hyperlink;
            protected float _width;
            protected float _height;
            protected float _ascent;

            //--------------------------------------------------------------------------------------------------------
            public abstract UnitType Type { get; }

            //--------------------------------------------------------------------------------------------------------
            public Unit(Style style, Hyperlink hyperlink)
            {
                _style = style;
                _hyperlink = hyperlink;
            }

            //--------------------------------------------------------------------------------------------------------
            public Style Style
            {
                get { return _style; }
            }

            //--------------------------------------------------------------------------------------------------------
            public Hyperlink Hyperlink
            {
                get { return _hyperlink; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Width
            {
                get { return _width; }
                set { _width = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Height
            {
                get { return _height; }
                set { _height = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Ascent
            {
                get { return _ascent; }
                set { _ascent = value; }
            }
        }

        //================================================================================================================
        public class UnitCollection : List<Unit>
        {
            //--------------------------------------------------------------------------------------------------------
            bool _measured;
            /// <summary>
            /// Cleared by AddContent so the next Measure recomputes the metrics of all units.
            /// </summary>
            public bool Measured
            {
                get { return _measured; }
                set { _measured = value; }
            }
        }

        //================================================================================================================
        public class Word : Unit
        {
            //--------------------------------------------------------------------------------------------------------
            Utils.CharBuffer _text;

            //--------------------------------------------------------------------------------------------------------
            public Word(Style style, Hyperlink hyperlink) : base(style, hyperlink)
            {
                // Characters are added one at a time by AddContent and SplitWord; Draw renders the
                // buffer as a single string.
                _text = new Utils.CharBuffer();
            }

            //--------------------------------------------------------------------------------------------------------
            public override UnitType Type
            {
                get { return UnitType.Word; }
            }

            //--------------------------------------------------------------------------------------------------------
            public Utils.CharBuffer Text
            {
                get { return _text; }
            }
        }

        //================================================================================================================
        public class Space : Unit
        {
            //--------------------------------------------------------------------------------------------------------
            float _extra;

            //--------------------------------------------------------------------------------------------------------
            public Space(Style style, Hyperlink hyperlink) : base(style, hyperlink)
            {
            }

            //--------------------------------------------------------------------------------------------------------
            public override UnitType Type
            {
                get { return UnitType.Space; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Extra
            {
                // Additional width that Justify gives this space; Align resets it to 0 first, and
                // Draw adds it both to the highlight and to the horizontal advance.
                get { return _extra; }
                set { _extra = value; }
            }
        }

        //================================================================================================================
        public class EOL : Unit
        {
            //--------------------------------------------------------------------------------------------------------
            public EOL(Style style, Hyperlink hyperlink) : base(style, hyperlink)
            {
            }

            //--------------------------------------------------------------------------------------------------------
            public override UnitType Type
            {
                get { return UnitType.EOL; }
            }
        }

        //================================================================================================================
        public class Line
        {
            //--------------------------------------------------------------------------------------------------------
            UnitCollection _units;
            /// <summary>
            /// Horizontal offset of the line's start from the block's left edge, set by Align.
            /// </summary>
            float _indent;
            /// <summary>
            /// Total width of every unit on the line, trailing spaces and line-break width
            /// included; on the first line it also includes the indent.
            /// </summary>
            float _width;
            float _height;
            float _ascent;
            /// <summary>
            /// Width up to and including the last word, used for centring, right alignment and
            /// justify.
            /// </summary>
            float _activeWidth;
            /// <summary>
            /// Number of leading units, spaces between words included, up to the last word. Units
            /// at this position or later count as trailing: they get no justify space and no
            /// decoration. On the last line the trailing spaces count as well.
            /// </summary>
            int _activeCount;
            /// <summary>
            /// True when the line ended with an explicit break unit rather than by wrapping;
            /// Justify leaves such lines ragged.
            /// </summary>
            bool _wrapped;

            //--------------------------------------------------------------------------------------------------------
            public Line()
            {
                _units = new UnitCollection();
            }

            //--------------------------------------------------------------------------------------------------------
            public UnitCollection Units
            {
                get { return _units; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Indent
            {
                get { return _indent; }
                set { _indent = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Width
            {
                get { return _width; }
                set { _width = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Height
            {
                get { return _height; }
                set { _height = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float Ascent
            {
                get { return _ascent; }
                set { _ascent = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public float ActiveWidth
            {
                get { return _activeWidth; }
                set { _activeWidth = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public int ActiveCount
            {
                get { return _activeCount; }
                set { _activeCount = value; }
            }

            //--------------------------------------------------------------------------------------------------------
            public bool Wrapped
            {
                get { return _wrapped; }
                set { _wrapped = value; }
            }
        }

        //================================================================================================================
        public class LineCollection : List<Line>
        {
        }
    }
}
