/*
 * Turns report markup into box, data and link objects in two stages. First, Load* methods write
 * float, string or pen values into a PropertyCollection, under keys made of the category, a dot
 * and a part name such as Left or Radius. Then Get* methods read those keys back and build
 * Spacings, Paddings, Borders, Corners, Background, Foreground, Alignment, DataBinding or
 * Hyperlink objects, returning null when none of their keys is present. Most Load* methods come in
 * two forms: a compact form that takes a pre-split string array, and a path form that reads
 * attributes named path plus dot plus part from the XML reader's current element. A later write to
 * a key overwrites an earlier one, so the order of Load calls decides which value wins. Ids for
 * drawings, styles, data contexts, template selectors and formatters are resolved through the
 * report's callback or data provider first and its delegates second.
 */
using System;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Text;
using Obmevel.Utils;

namespace Obmevel.Report.IO
{
    /// <summary>
    /// The box, data and link helpers the report loaders call. They follow the base class's
    /// pattern: Load* gathers values under "category." keys from a list attribute, from dotted
    /// attributes or from a child element, and Get* builds the object, or null when nothing was
    /// given.
    /// </summary>
    internal partial class Reader
    {
        /// <summary>
        /// Declared here so that a bare null default picks the string overload rather than the
        /// base class's Color one.
        /// </summary>
        private new string GetAttribute(string name, string defaultValue)
        {
            return base.GetAttribute(name, defaultValue);
        }

        #region Spacings and paddings

        /// <summary>
        /// One value sets all four sides; two set horizontal then vertical; four set left,
        /// right, top, bottom. Three values or more than four change nothing.
        /// </summary>
        private void LoadSpacings(string category, PropertyCollection properties, string[] values)
        {
            // Null or empty input leaves the collection untouched, so the Get methods still report
            // nothing set unless another source writes these keys.
            if (values == null || values.Length == 0)
                return;

            // The dot is appended once here, so each key below reads, for a category "X", as
            // "X.Left", "X.Right", "X.Top" and "X.Bottom".
            category += ".";
            switch (values.Length)
            {
                // Every key gets the same value, converted to points through Converter.ToPoints;
                // the stored values are floats, not the original text.
                case 1:
                    properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Top", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Bottom", Converter.ToPoints(values[0]));
                    break;
                // For values {"2", "4"}, Left and Right get the points of "2" and Top and Bottom
                // get the points of "4".
                case 2:
                    properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Top", Converter.ToPoints(values[1]));
                    properties.SetValue(category + "Bottom", Converter.ToPoints(values[1]));
                    break;
                // Four values map in the order left, right, top, bottom, which is not the
                // top-first clockwise order used by CSS.
                case 4:
                    properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[1]));
                    properties.SetValue(category + "Top", Converter.ToPoints(values[2]));
                    properties.SetValue(category + "Bottom", Converter.ToPoints(values[3]));
                    break;
            }
        }

        /// <summary>
        /// Horizontal and Vertical are applied first, so a specific Left/Right/Top/Bottom
        /// attribute on the same element wins.
        /// </summary>
        private void LoadSpacings(string category, string path, PropertyCollection properties)
        {
            // The two loaders write disjoint keys, Left/Right and Top/Bottom, so their relative
            // order does not change the result.
            LoadHorizontalSpacings(category, path, properties);
            LoadVerticalSpacings(category, path, properties);
        }

        private Spacings GetSpacings(string category, PropertyCollection properties)
        {
            category += ".";
            // Any one of the four keys is enough to build a Spacings; missing sides default to 0,
            // so only "X.Top" = 5 gives Spacings(0, 0, 5, 0).
            if (!properties.ContainsKey(category + "Left") && !properties.ContainsKey(category + "Right") &&
                !properties.ContainsKey(category + "Top") && !properties.ContainsKey(category + "Bottom"))
                return null;

            return new Spacings(properties.GetValue(category + "Left", 0F), properties.GetValue(category + "Right", 0F),
                properties.GetValue(category + "Top", 0F), properties.GetValue(category + "Bottom", 0F));
        }

        /// <summary>
        /// Paddings take the same forms as spacings.
        /// </summary>
        private void LoadPaddings(string category, PropertyCollection properties, string[] values)
        {
            // Padding keys use the same Left, Right, Top and Bottom names as spacings, under the
            // padding category.
            LoadSpacings(category, properties, values);
        }

        private void LoadPaddings(string category, string path, PropertyCollection properties)
        {
            LoadSpacings(category, path, properties);
        }

        private Paddings GetPaddings(string category, PropertyCollection properties)
        {
            // Reuses the spacing reader on the same keys and copies its four sides into a
            // Paddings, which keeps the null-when-nothing-set rule.
            Spacings spacings = GetSpacings(category, properties);
            if (spacings == null)
                return null;

            return new Paddings(spacings.Left, spacings.Right, spacings.Top, spacings.Bottom);
        }

        /// <summary>
        /// One value sets top and bottom; two set top then bottom.
        /// </summary>
        private void LoadVerticalSpacings(string category, PropertyCollection properties, string[] values)
        {
            // More than two values are ignored entirely rather than cut down to the first two.
            if (values == null || values.Length == 0 || values.Length > 2)
                return;

            category += ".";
            properties.SetValue(category + "Top", Converter.ToPoints(values[0]));
            // values[values.Length - 1] is values[0] for one value and values[1] for two: {"3"}
            // sets both sides to 3 points, and {"3", "6"} sets Top from "3" and Bottom from "6".
            properties.SetValue(category + "Bottom", Converter.ToPoints(values[values.Length - 1]));
        }

        private void LoadVerticalSpacings(string category, string path, PropertyCollection properties)
        {
            category += ".";
            // An empty path means the attributes sit on the element itself, so the names read are
            // plain Vertical, Top and Bottom, with no leading dot.
            if (path != "")
                path += ".";

            // Vertical is written first so that a Top or Bottom attribute on the same element
            // overwrites it: Vertical="4" Bottom="8" gives Top 4 and Bottom 8.
            if (ContainsAttribute(path + "Vertical"))
            {
                // Path-form values come from the base class's float attribute overload, not from
                // Converter.ToPoints as in the compact form.
                float vertical = GetAttribute(path + "Vertical", 0F);
                properties.SetValue(category + "Top", vertical);
                properties.SetValue(category + "Bottom", vertical);
            }
            if (ContainsAttribute(path + "Top"))
                properties.SetValue(category + "Top", GetAttribute(path + "Top", 0F));
            if (ContainsAttribute(path + "Bottom"))
                properties.SetValue(category + "Bottom", GetAttribute(path + "Bottom", 0F));
        }

        private VerticalSpacings GetVerticalSpacings(string category, PropertyCollection properties)
        {
            category += ".";
            // Either key alone builds the object, with the other side at 0.
            if (!properties.ContainsKey(category + "Top") && !properties.ContainsKey(category + "Bottom"))
                return null;

            return new VerticalSpacings(properties.GetValue(category + "Top", 0F), properties.GetValue(category + "Bottom", 0F));
        }

        /// <summary>
        /// One value sets left and right; two set left then right.
        /// </summary>
        private void LoadHorizontalSpacings(string category, PropertyCollection properties, string[] values)
        {
            // As with the vertical form, three or more values write nothing.
            if (values == null || values.Length == 0 || values.Length > 2)
                return;

            category += ".";
            properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
            // {"2"} sets Left and Right to the points of "2"; {"2", "5"} sets Left from "2" and
            // Right from "5".
            properties.SetValue(category + "Right", Converter.ToPoints(values[values.Length - 1]));
        }

        private void LoadHorizontalSpacings(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "")
                path += ".";

            // Horizontal goes in first, so Left or Right attributes on the same element override
            // it.
            if (ContainsAttribute(path + "Horizontal"))
            {
                float horizontal = GetAttribute(path + "Horizontal", 0F);
                properties.SetValue(category + "Left", horizontal);
                properties.SetValue(category + "Right", horizontal);
            }
            if (ContainsAttribute(path + "Left"))
                properties.SetValue(category + "Left", GetAttribute(path + "Left", 0F));
            if (ContainsAttribute(path + "Right"))
                properties.SetValue(category + "Right", GetAttribute(path + "Right", 0F));
        }

        private HorizontalSpacings GetHorizontalSpacings(string category, PropertyCollection properties)
        {
            category += ".";
            // Either Left or Right alone is enough; the missing side becomes 0.
            if (!properties.ContainsKey(category + "Left") && !properties.ContainsKey(category + "Right"))
                return null;

            return new HorizontalSpacings(properties.GetValue(category + "Left", 0F), properties.GetValue(category + "Right", 0F));
        }

        #endregion

        #region Borders

        /// <summary>
        /// The compact form split on ';': a pen for all four sides, then an optional radius for
        /// all four corners, which take the same pen. An empty pen part ("; 5") gives rounded
        /// corners without lines.
        /// </summary>
        private void LoadBorders(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0)
                return;

            category += ".";
            // Only the first ';' part is the pen. It is split again with the Groups option, and
            // that one array is applied under each of the four side keys.
            string[] pen = Converter.Split(values[0], Converter.SplitOptions.Groups);
            LoadPen(category + "Left", properties, pen);
            LoadPen(category + "Right", properties, pen);
            LoadPen(category + "Top", properties, pen);
            LoadPen(category + "Bottom", properties, pen);

            // The whole values array, not just its tail, goes to LoadCorners, because each corner
            // reads values[0] as its pen and values[1] as its radius. So "pen; 5" gives every
            // corner the side pen and radius 5.
            if (values.Length > 1)
                LoadCorners(category + "Corners", properties, values);
        }

        /// <summary>
        /// The element's own pen attributes apply first to all sides, then the single sides and
        /// corners given as dotted attributes, and for a Borders element its Left, Right, Top,
        /// Bottom and Corners children.
        /// </summary>
        private void LoadBorders(string category, string path, PropertyCollection properties)
        {
            category += ".";

            // The pen attributes on the element itself, read with the bare path, go to all four
            // sides first so that anything loaded below can override them.
            LoadPen(category + "Left", path, properties);
            LoadPen(category + "Right", path, properties);
            LoadPen(category + "Top", path, properties);
            LoadPen(category + "Bottom", path, properties);

            // An empty path gives an empty prefix, so side attributes are then named plain Left,
            // Right and so on.
            string prefix = path != "" ? path + "." : "";
            foreach (string side in new string[] { "Left", "Right", "Top", "Bottom" })
            {
                // For each side, the compact attribute (such as Left="...") is applied first and
                // then the attributes under the side's own path, so the latter win for that side.
                LoadPen(category + side, properties, Converter.Split(GetAttribute(prefix + side, null), Converter.SplitOptions.Groups));
                LoadPen(category + side, prefix + side, properties);
            }
            // The compact Corners attribute is split on ';' into pen and radius parts, matching
            // the compact border form.
            LoadCorners(category + "Corners", properties, Converter.Split(GetAttribute(prefix + "Corners", null), ';'));
            LoadCorners(category + "Corners", prefix + "Corners", properties);

            // Child elements are read only for a Borders element itself; with a dotted path the
            // reader stays on the element that owns the attributes.
            if (_reader.IsEmptyElement || path != "")
                return;

            // Next() advances the reader node by node, and nodes whose names are not in
            // _bordersSymbols are skipped.
            while (Next())
            {
                if (!_bordersSymbols.ContainsKey(_reader.Name))
                    continue;

                short symbol = _bordersSymbols[_reader.Name];
                // Only start and end tags are acted on. A child's attributes are read with an
                // empty path because the reader is then positioned on that child.
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2: LoadPen(category + "Left", "", properties); break; // Left
                            case 3: LoadPen(category + "Right", "", properties); break; // Right
                            case 4: LoadPen(category + "Top", "", properties); break; // Top
                            case 5: LoadPen(category + "Bottom", "", properties); break; // Bottom
                            case 6: LoadCorners(category + "Corners", "", properties); break; // Corners
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // The method returns on the Borders end tag, leaving the reader there for
                        // the caller; if Next() returns false first, the loop just ends.
                        if (symbol == 1) // /Borders
                            return;
                        break;
                }
            }
        }

        /// <summary>
        /// Built only if a side or a corner was set; unset sides keep the defaults of a new
        /// Borders.
        /// </summary>
        private Borders GetBorders(string category, PropertyCollection properties)
        {
            category += ".";

            Pen left = GetPen(category + "Left", properties);
            Pen right = GetPen(category + "Right", properties);
            Pen top = GetPen(category + "Top", properties);
            Pen bottom = GetPen(category + "Bottom", properties);
            Corners corners = GetCorners(category + "Corners", properties);
            // A Borders is made only when at least one side or the corners produced a value.
            if (left == null && right == null && top == null && bottom == null && corners == null)
                return null;

            Borders borders = new Borders();
            // Each side pen is wrapped in a new Border; sides left unset keep whatever the Borders
            // constructor gave them.
            if (left != null) borders.Left = new Border(left);
            if (right != null) borders.Right = new Border(right);
            if (top != null) borders.Top = new Border(top);
            if (bottom != null) borders.Bottom = new Border(bottom);
            if (corners != null) borders.Corners = corners;
            return borders;
        }

        /// <summary>
        /// Every corner takes the same "pen; radius" values.
        /// </summary>
        private void LoadCorners(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0)
                return;

            category += ".";
            // The same array goes to every corner, so values[0] is the pen and values[1] the
            // radius for all four.
            LoadCorner(category + "TopLeft", properties, values);
            LoadCorner(category + "TopRight", properties, values);
            LoadCorner(category + "BottomLeft", properties, values);
            LoadCorner(category + "BottomRight", properties, values);
        }

        private void LoadCorners(string category, string path, PropertyCollection properties)
        {
            category += ".";

            // As with borders, the element's attributes apply to all corners first and the
            // specific corner attributes override them.
            LoadCorner(category + "TopLeft", path, properties);
            LoadCorner(category + "TopRight", path, properties);
            LoadCorner(category + "BottomLeft", path, properties);
            LoadCorner(category + "BottomRight", path, properties);

            string prefix = path != "" ? path + "." : "";
            foreach (string corner in new string[] { "TopLeft", "TopRight", "BottomLeft", "BottomRight" })
            {
                // A compact per-corner attribute such as TopLeft="pen; 4" is applied before the
                // attributes under that corner's own path, so the latter win.
                LoadCorner(category + corner, properties, Converter.Split(GetAttribute(prefix + corner, null), ';'));
                LoadCorner(category + corner, prefix + corner, properties);
            }

            // As in LoadBorders, children are read only when the reader is on a Corners element
            // with content, not for a dotted path.
            if (_reader.IsEmptyElement || path != "")
                return;

            // Nodes named outside _cornersSymbols are skipped; the loop ends at the Corners end
            // tag or when Next() returns false.
            while (Next())
            {
                if (!_cornersSymbols.ContainsKey(_reader.Name))
                    continue;

                short symbol = _cornersSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch (symbol)
                        {
                            case 2: LoadCorner(category + "TopLeft", "", properties); break; // TopLeft
                            case 3: LoadCorner(category + "TopRight", "", properties); break; // TopRight
                            case 4: LoadCorner(category + "BottomLeft", "", properties); break; // BottomLeft
                            case 5: LoadCorner(category + "BottomRight", "", properties); break; // BottomRight
                        }
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1) // /Corners
                            return;
                        break;
                }
            }
        }

        private Corners GetCorners(string category, PropertyCollection properties)
        {
            category += ".";

            Corner topLeft = GetCorner(category + "TopLeft", properties);
            Corner topRight = GetCorner(category + "TopRight", properties);
            Corner bottomLeft = GetCorner(category + "BottomLeft", properties);
            Corner bottomRight = GetCorner(category + "BottomRight", properties);
            // Returns null only when no corner has either a pen or a radius.
            if (topLeft == null && topRight == null && bottomLeft == null && bottomRight == null)
                return null;

            // Corners that were not set keep the values from the Corners constructor.
            Corners corners = new Corners();
            if (topLeft != null) corners.TopLeft = topLeft;
            if (topRight != null) corners.TopRight = topRight;
            if (bottomLeft != null) corners.BottomLeft = bottomLeft;
            if (bottomRight != null) corners.BottomRight = bottomRight;
            return corners;
        }

        /// <summary>
        /// values[0] is the pen list, which may be empty; values[1] the radius.
        /// </summary>
        private void LoadCorner(string category, PropertyCollection properties, string[] values)
        {
            // A null or empty array means this source gave nothing for the corner.
            if (values == null || values.Length == 0)
                return;

            // An empty first part skips the pen so that a radius alone can be set, as in "; 5".
            if (!string.IsNullOrEmpty(values[0]))
                LoadPen(category, properties, Converter.Split(values[0], Converter.SplitOptions.Groups));
            // The radius is converted to points and stored under category + ".Radius", apart from
            // the pen keys.
            if (values.Length > 1)
                properties.SetValue(category + ".Radius", Converter.ToPoints(values[1]));
        }

        private void LoadCorner(string category, string path, PropertyCollection properties)
        {
            // The pen is read at the path as given; the dot is added only afterwards, for the
            // Radius attribute name.
            LoadPen(category, path, properties);

            if (path != "")
                path += ".";
            if (ContainsAttribute(path + "Radius"))
                properties.SetValue(category + ".Radius", GetAttribute(path + "Radius", 0F));
        }

        private Corner GetCorner(string category, PropertyCollection properties)
        {
            Pen pen = GetPen(category, properties);
            // A corner needs a pen or a radius. With only a radius, the Corner gets a null pen;
            // with only a pen, its radius defaults to 0.
            if (pen == null && !properties.ContainsKey(category + ".Radius"))
                return null;

            return new Corner(pen, properties.GetValue(category + ".Radius", 0F));
        }

        #endregion

        #region Background and foreground

        /// <summary>
        /// The compact form split on ';': a brush list, then an optional drawing id. An empty
        /// brush part ("; Chart") gives a drawing alone.
        /// </summary>
        private void LoadBackground(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0)
                return;

            // The brush part is split with Converter.Split's default options, while pen parts
            // elsewhere use the Groups option.
            if (!string.IsNullOrEmpty(values[0]))
                LoadBrush(category, properties, Converter.Split(values[0]));
            // An empty or missing second part writes no Drawing key, so GetBackground later passes
            // null to GetDrawing.
            if (values.Length > 1 && !string.IsNullOrEmpty(values[1]))
                properties.SetValue(category + ".Drawing", values[1]);
        }

        /// <summary>
        /// A background element or dotted attributes take the brush form, with Drawing beside it.
        /// </summary>
        private void LoadBackground(string category, string path, PropertyCollection properties)
        {
            LoadBrush(category, path, properties);
        }

        private Background GetBackground(string category, PropertyCollection properties)
        {
            Brush brush = GetBrush(category, properties);
            // The stored drawing id is resolved only here, at build time, through the report's
            // callback or delegate.
            IDrawing drawing = GetDrawing(properties.GetValue<string>(category + ".Drawing", null));
            // A Background needs a brush or a resolved drawing; an id that resolves to null counts
            // as no drawing.
            if (brush == null && drawing == null)
                return null;

            return new Background(brush, drawing);
        }

        /// <summary>
        /// A foreground is only a drawing id.
        /// </summary>
        private void LoadForeground(string category, PropertyCollection properties, string[] values)
        {
            // Only values[0] is used; any further parts are ignored.
            if (values == null || values.Length == 0 || string.IsNullOrEmpty(values[0]))
                return;

            properties.SetValue(category + ".Drawing", values[0]);
        }

        private void LoadForeground(string category, string path, PropertyCollection properties)
        {
            if (path != "")
                path += ".";
            // The Drawing key is written only when the attribute exists, so an earlier compact
            // value survives when it is absent.
            if (ContainsAttribute(path + "Drawing"))
                properties.SetValue(category + ".Drawing", GetAttribute(path + "Drawing", null));
        }

        private Foreground GetForeground(string category, PropertyCollection properties)
        {
            // An id that neither the callback nor the delegate resolves yields no Foreground at
            // all.
            IDrawing drawing = GetDrawing(properties.GetValue<string>(category + ".Drawing", null));
            if (drawing == null)
                return null;

            return new Foreground(drawing);
        }

        /// <summary>
        /// The callback object takes precedence. The delegate is consulted only when no callback
        /// is set. If neither exists, there is no drawing.
        /// </summary>
        private IDrawing GetDrawing(string id)
        {
            // A null id returns before any callback is consulted.
            if (id == null)
                return null;
            // A null from the callback is returned as it is; the delegate is not tried afterwards.
            if (_report.Callback != null)
                return _report.Callback.OnDrawing(id);
            if (_report.Delegates.OnDrawingDelegate != null)
                return _report.Delegates.OnDrawingDelegate(id);
            return null;
        }

        #endregion

        #region Alignment, width, height, style and link

        private Alignment GetAlignment(string category, PropertyCollection properties)
        {
            category += ".";
            // Either key alone is enough; the other axis falls back to Left or Top.
            if (!properties.ContainsKey(category + "Horizontal") && !properties.ContainsKey(category + "Vertical"))
                return null;

            // The stored string is parsed by member name with Enum.Parse, which is case-sensitive
            // and throws ArgumentException for text that names no member.
            var horizontal = (HorizontalAlignment)Enum.Parse(typeof(HorizontalAlignment),
                properties.GetValue(category + "Horizontal", HorizontalAlignment.Left.ToString()));
            var vertical = (VerticalAlignment)Enum.Parse(typeof(VerticalAlignment),
                properties.GetValue(category + "Vertical", VerticalAlignment.Top.ToString()));
            return new Alignment(horizontal, vertical);
        }

        /// <summary>
        /// A missing attribute gives the default, which the elements take as their own default.
        /// </summary>
        private Width LoadWidth(Width defaultValue)
        {
            // A null from the single-argument attribute read is taken as a missing attribute, and
            // the default is returned without parsing.
            string value = GetAttribute("Width");
            if (value == null)
                return defaultValue;
            // Which text is accepted, and what happens to text that is not, is decided by
            // Width.Parse.
            return Width.Parse(value);
        }

        private Width LoadWidth()
        {
            // Without a default, an element with no Width attribute gets null.
            return LoadWidth(null);
        }

        private Height LoadHeight(Height defaultValue)
        {
            // Same rule as LoadWidth: a null attribute returns the default, and anything else goes
            // to Height.Parse.
            string value = GetAttribute("Height");
            if (value == null)
                return defaultValue;
            return Height.Parse(value);
        }

        private Height LoadHeight()
        {
            // Without a default, an element with no Height attribute gets null.
            return LoadHeight(null);
        }

        /// <summary>
        /// The Style attribute names a style read from the Styles section, or one the callback or
        /// delegate supplies.
        /// </summary>
        private Style LoadStyle(Style defaultValue)
        {
            // An absent Style attribute reaches GetStyle as null and yields defaultValue.
            return GetStyle(GetAttribute("Style"), defaultValue);
        }

        private Style GetStyle(string id)
        {
            // This overload falls back to the text default style rather than to null.
            return GetStyle(id, Text.Text.DefaultStyle);
        }

        private Style GetStyle(string id, Style defaultValue)
        {
            if (id == null)
                return defaultValue;
            // Styles read from the Styles section are checked before the callback and delegate, so
            // a report-defined id shadows an external one with the same name.
            if (_styles.ContainsKey(id))
                return _styles[id];

            Style style = null;
            // The callback and delegate are alternatives here: when a callback exists the delegate
            // is never tried, and a null from either one gives defaultValue.
            if (_report.Callback != null)
                style = _report.Callback.GetStyle(id);
            else if (_report.Delegates.GetStyleDelegate != null)
                style = _report.Delegates.GetStyleDelegate(id);
            return style != null ? style : defaultValue;
        }

        private Hyperlink LoadLink(Hyperlink defaultValue)
        {
            string reference = GetAttribute("Link");
            if (reference == null)
                return defaultValue;
            // The raw attribute text becomes the link reference without any conversion.
            return new Hyperlink(reference);
        }

        private Hyperlink GetLink(string category, PropertyCollection properties)
        {
            // Here the category itself is the key, with no dot and no part name, unlike the other
            // Get methods.
            string reference = properties.GetValue<string>(category, null);
            if (reference == null)
                return null;
            return new Hyperlink(reference);
        }

        #endregion

        #region Data

        /// <summary>
        /// The DataContext attribute holds an id that the data provider, or else the delegate,
        /// resolves.
        /// </summary>
        private IDataContext LoadDataContext()
        {
            // An absent attribute gives a null id, and so a null data context.
            return GetDataContext(GetAttribute("DataContext"));
        }

        private IDataContext GetDataContext(string id)
        {
            if (id == null)
                return null;
            // When present, the data provider decides alone, even if it returns null; the delegate
            // is only used when there is no provider.
            if (_report.DataProvider != null)
                return _report.DataProvider.GetDataContext(id);
            if (_report.Delegates.GetDataContextDelegate != null)
                return _report.Delegates.GetDataContextDelegate(id);
            return null;
        }

        private ITemplateSelector LoadTemplateSelector()
        {
            // An absent attribute gives null before the provider or delegate is consulted.
            string id = GetAttribute("TemplateSelector");
            if (id == null)
                return null;
            // Same provider-then-delegate order as GetDataContext.
            if (_report.DataProvider != null)
                return _report.DataProvider.GetTemplateSelector(id);
            if (_report.Delegates.GetTemplateSelectorDelegate != null)
                return _report.Delegates.GetTemplateSelectorDelegate(id);
            return null;
        }

        private IValueFormatter GetValueFormatter(string id)
        {
            if (id == null)
                return null;
            // Same order again: the provider when there is one, otherwise the delegate, otherwise
            // null.
            if (_report.DataProvider != null)
                return _report.DataProvider.GetValueFormatter(id);
            if (_report.Delegates.GetValueFormatterDelegate != null)
                return _report.Delegates.GetValueFormatterDelegate(id);
            return null;
        }

        /// <summary>
        /// The compact form split on ';' is the path, then an optional format. Source and
        /// Formatter ids only come as dotted attributes or on a Binding element.
        /// </summary>
        private void LoadBinding(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0)
                return;

            category += ".";
            // values[0] is stored verbatim as the path, and values[1], if present, as the format
            // string; neither is converted.
            properties.SetValue(category + "Path", values[0]);
            if (values.Length > 1)
                properties.SetValue(category + "Format", values[1]);
        }

        private void LoadBinding(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "")
                path += ".";

            // Each of the four names is copied only when its attribute is present, so names that
            // are not given keep any value an earlier load wrote.
            foreach (string name in new string[] { "Source", "Path", "Format", "Formatter" })
                if (ContainsAttribute(path + name))
                    properties.SetValue(category + name, GetAttribute(path + name, null));
        }

        private DataBinding GetBinding(string category, PropertyCollection properties)
        {
            category += ".";
            // Any one key builds a binding; a Path alone gives a DataBinding with a null source,
            // format and formatter.
            if (!properties.ContainsKey(category + "Source") && !properties.ContainsKey(category + "Path") &&
                !properties.ContainsKey(category + "Format") && !properties.ContainsKey(category + "Formatter"))
                return null;

            // Source and Formatter are stored as ids and resolved only here. An id that does not
            // resolve gives null in its slot rather than an error.
            return new DataBinding(GetDataContext(properties.GetValue<string>(category + "Source", null)),
                properties.GetValue<string>(category + "Path", null),
                properties.GetValue<string>(category + "Format", null),
                GetValueFormatter(properties.GetValue<string>(category + "Formatter", null)));
        }

        #endregion
    }
}
