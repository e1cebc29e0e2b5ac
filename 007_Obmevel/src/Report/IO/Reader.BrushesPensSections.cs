/*
 * Reads the brush, pen, bookmark, metadata, body and section parts of an XML report into report
 * objects, using the shared `_reader` cursor. Visual settings are built in two phases. The Load
 * methods collect values into a `PropertyCollection` under keys of the form "category.Name". They
 * take them from a compact split attribute, then from dotted attributes such as
 * "Background.Color", then from child elements, so each later source overrides the earlier one.
 * The Get methods then turn those keys into objects, or return null when nothing was set so the
 * target keeps its own default. The child loops advance with `Next()` and match names through
 * symbol tables; in the tables used here, symbol 1 on an end tag closes the current element. Solid
 * brushes and pens are reused through the `_brushes` and `_pens` dictionaries, and sections report
 * their load start and end through the report callback or its delegates.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.Report.IO
{
    internal partial class Reader
    {
        #region Elements

        #region Brushes

        /// <summary>
        /// Collects one brush into `properties`. With an empty path it reads the current element's
        /// unprefixed attributes and then its child elements. With a path such as "Background" it
        /// reads only attributes named "Background.Type", "Background.Color" and so on, which
        /// belong to some other element. Every value falls back to what is already stored under the
        /// same key, so calling this after the compact form overrides only what the XML actually
        /// supplies.
        /// </summary>
        private void LoadBrush(string category, string path, PropertyCollection properties)
        {
            // Appending the dot here makes every key below "category.Name". For example, category
            // "Fill" writes "Fill.Type" and "Fill.Color".
            category += ".";
            // An empty path stays empty, so attribute names are used bare. A non-empty path gets
            // the dot so it prefixes each attribute name.
            if (path != "")
                path += ".";

            // Drawing is copied independently of the brush type. It is written only when the
            // attribute exists or a value was already stored, so a missing attribute never writes
            // a null entry.
            var drawing = GetAttribute(path + "Drawing", properties.GetValue<string>(category + "Drawing", null));
            if (drawing != null)
                properties.SetValue(category + "Drawing", drawing);

            // The type falls back to a type stored earlier for this category and, failing that, to
            // SolidColor. So a bare "Color" attribute is enough to describe a solid brush.
            var type = GetAttribute(path + "Type", properties.GetValue<string>(category + "Type",
                BrushType.SolidColor.ToString()));
            // A solid brush with no Color attribute returns here without writing Type. When
            // nothing was stored before, `GetBrush` then finds no Type key and yields null. This
            // return also skips reading any child elements.
            if ((type == BrushType.SolidColor.ToString()) && (!ContainsAttribute(path + "Color")))
                return;

            // `Enum.Parse` throws `ArgumentException` when the type text does not name a
            // `BrushType` member.
            properties.SetValue(category + "Type", type);
            switch ((BrushType)Enum.Parse(typeof(BrushType), type))
            {
                case BrushType.SolidColor:
                    // For a solid brush, only the color matters. Black is the last fallback when
                    // neither the attribute nor an earlier value exists.
                    properties.SetValue(category + "Color", GetAttribute(path + "Color",
                        properties.GetValue(category + "Color", Colors.Black)));
                    break;
                // A linear gradient stores start and end colors and an angle. `GetBrush` uses
                // these only when no Blend child was loaded.
                case BrushType.LinearGradient:
                    properties.SetValue(category + "StartColor", GetAttribute(path + "StartColor",
                        properties.GetValue(category + "StartColor", Colors.Black)));
                    properties.SetValue(category + "EndColor", GetAttribute(path + "EndColor",
                        properties.GetValue(category + "EndColor", Colors.Black)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle",
                        properties.GetValue(category + "Angle", 0.0f)));
                    break;
                case BrushType.LinearGradientDirect:
                    // The compact single-attribute form is read first and the dotted per-field
                    // form second. When both are present, the dotted fields win.
                    LoadRectangle(category + "Rectangle", properties, Converter.Split(GetAttribute(path + "Rectangle", null)));
                    LoadRectangle(category + "Rectangle", path + "Rectangle", properties);
                    LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
                // A radial gradient stores the same colors and angle as a linear one, plus three
                // points.
                case BrushType.RadialGradient:
                    properties.SetValue(category + "StartColor", GetAttribute(path + "StartColor",
                        properties.GetValue(category + "StartColor", Colors.Black)));
                    properties.SetValue(category + "EndColor", GetAttribute(path + "EndColor",
                        properties.GetValue(category + "EndColor", Colors.Black)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle",
                        properties.GetValue(category + "Angle", 0.0f)));
                    // Center, Radius and Focus are each seeded to (0.5, 0.5) before the compact
                    // and dotted forms are read. An omitted point therefore ends up at that value.
                    SetPoint(category + "Center", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", null)));
                    LoadPoint(category + "Center", path + "Center", properties);
                    SetPoint(category + "Radius", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Radius", properties, Converter.Split(GetAttribute(path + "Radius", null)));
                    LoadPoint(category + "Radius", path + "Radius", properties);
                    SetPoint(category + "Focus", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", null)));
                    LoadPoint(category + "Focus", path + "Focus", properties);
                    break;
                // The direct radial variant takes its three points and a transform matrix. It
                // stores no colors or angle; its colors come only from a Blend child, which
                // `GetBrush` requires.
                case BrushType.RadialGradientDirect:
                    SetPoint(category + "Center", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Center", properties, Converter.Split(GetAttribute(path + "Center", null)));
                    LoadPoint(category + "Center", path + "Center", properties);
                    SetPoint(category + "Radius", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Radius", properties, Converter.Split(GetAttribute(path + "Radius", null)));
                    LoadPoint(category + "Radius", path + "Radius", properties);
                    SetPoint(category + "Focus", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Focus", properties, Converter.Split(GetAttribute(path + "Focus", null)));
                    LoadPoint(category + "Focus", path + "Focus", properties);
                    LoadMatrix(category + "Transform", properties, Converter.Split(GetAttribute(path + "Transform", null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
                // A texture stores an image source name, angle, scale and offset. Scale falls back
                // to 1 and the offset is seeded to (0.5, 0.5).
                case BrushType.Texture:
                    properties.SetValue(category + "Source", GetAttribute(path + "Source",
                        properties.GetValue<string>(category + "Source", null)));
                    properties.SetValue(category + "Angle", GetAttribute(path + "Angle",
                        properties.GetValue(category + "Angle", 0.0f)));
                    properties.SetValue(category + "Scale", GetAttribute(path + "Scale",
                        properties.GetValue(category + "Scale", 1.0f)));
                    SetPoint(category + "Offset", properties, 0.5f, 0.5f);
                    LoadPoint(category + "Offset", properties, Converter.Split(GetAttribute(path + "Offset", null)));
                    LoadPoint(category + "Offset", path + "Offset", properties);
                    break;
                // The direct texture keeps only the source and a transform matrix; angle, scale
                // and offset are not read for this type.
                case BrushType.TextureDirect:
                    properties.SetValue(category + "Source", GetAttribute(path + "Source",
                        properties.GetValue<string>(category + "Source", null)));
                    LoadMatrix(category + "Transform", properties,
                        Converter.Split(GetAttribute(path + "Transform", null)));
                    LoadMatrix(category + "Transform", path + "Transform", properties);
                    break;
            }

            // Children are read only for an element of its own (empty path) that is not
            // self-closing. `XmlReader` reports no end tag for a self-closing element, so looping
            // there would run past it.
            if (_reader.IsEmptyElement || path != "")
                return;
            // Nodes whose names are not in `_brushSymbols` are passed over. The loop also stops if
            // `Next()` reports the end of input before the closing Brush tag.
            while (Next())
                if (_brushSymbols.ContainsKey(_reader.Name))
                {
                    var symbol = _brushSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2: // Blend
                                    // The Blend child becomes a `ColorBlend` object stored under
                                    // "category.Blend". For gradients, `GetBrush` prefers it over
                                    // the start and end colors.
                                    properties.SetValue(category + "Blend", LoadBlend());
                                    break;
                                case 3: // Center
                                    // Passing an empty path makes `LoadPoint` read the child
                                    // element's own unprefixed attributes into the same key the
                                    // attribute forms used, so the child element overrides them.
                                    LoadPoint(category + "Center", "", properties);
                                    break;
                                case 4: // Radius
                                    LoadPoint(category + "Radius", "", properties);
                                    break;
                                case 5: // Focus
                                    LoadPoint(category + "Focus", "", properties);
                                    break;
                                case 6: // Rectangle
                                    LoadRectangle(category + "Rectangle", "", properties);
                                    break;
                                case 7: // Transform
                                    LoadMatrix(category + "Transform", "", properties);
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the Brush end tag ends the loop. End tags of other known
                            // children fall through to the next node.
                            if (symbol == 1) // /Brush
                                return;
                            break;
                    }
                }
        }

        /// <summary>
        /// Builds a brush from the keys `LoadBrush` wrote. It returns null when no "category.Type"
        /// key exists. It also returns null for the direct gradient types when no Blend was loaded,
        /// because those cases break out of the switch.
        /// </summary>
        private Brush GetBrush(string category, PropertyCollection properties)
        {
            category += ".";
            if (properties.ContainsKey(category + "Type"))
            {
                var type = properties.GetValue(category + "Type", BrushType.SolidColor.ToString());
                switch ((BrushType)Enum.Parse(typeof(BrushType), type))
                {
                    case BrushType.SolidColor:
                        // The color defaults to black when the Type key exists but no Color was
                        // stored.
                        var color = properties.GetValue<Color>(category + "Color", Colors.Black);
                        // A brush registered under the color's text form is returned first. Only
                        // when that lookup gives null is a new solid brush made.
                        var brush = Brushes.GetBrush(color.ToString());
                        if (brush != null)
                            return brush;
                        brush = new SolidColorBrush(color);
                        // `_brushes` is keyed by the brush itself, so two equal colors read at
                        // different places return the first instance. This relies on the brush
                        // type's own equality.
                        if (_brushes.ContainsKey(brush))
                            return _brushes[brush];
                        _brushes.Add(brush, brush);
                        return brush;
                    case BrushType.LinearGradient:
                        var angle = properties.GetValue(category + "Angle", 0.0f);
                        // A loaded blend overrides start and end colors. For example, a Blend with
                        // three entries produces a three-stop gradient even if StartColor was also
                        // given.
                        var blend = properties.GetValue<ColorBlend>(category + "Blend", null);
                        if (blend == null)
                        {
                            var startColor = properties.GetValue(category + "StartColor", Colors.Black);
                            var endColor = properties.GetValue(category + "EndColor", Colors.Black);
                            return new LinearGradientBrush(startColor, endColor, angle);
                        }
                        return new LinearGradientBrush(blend, angle);
                    case BrushType.LinearGradientDirect:
                        // Without a blend this case breaks and falls to the final return null, so
                        // a direct linear gradient needs a Blend child.
                        blend = properties.GetValue<ColorBlend>(category + "Blend", null);
                        if (blend != null)
                        {
                            var rectangle = GetRectangle(category + "Rectangle", properties);
                            var transform = GetMatrix(category + "Transform", properties);
                            return new LinearGradientDirectBrush(blend, rectangle, transform);
                        }
                        break;
                    case BrushType.RadialGradient:
                        // The angle defaults to 0. Center, Radius and Focus were seeded to (0.5,
                        // 0.5) in `LoadBrush` when the type was read there.
                        float angle1 = properties.GetValue(category + "Angle", 0.0f);
                        var center = GetPoint(category + "Center", properties);
                        var radius = GetPoint(category + "Radius", properties);
                        var focus = GetPoint(category + "Focus", properties);
                        blend = properties.GetValue<ColorBlend>(category + "Blend", null);
                        if (blend == null)
                        {
                            var startColor = properties.GetValue(category + "StartColor", Colors.Black);
                            var endColor = properties.GetValue(category + "EndColor", Colors.Black);
                            return new RadialGradientBrush(startColor, endColor, angle1, center, radius, focus);
                        }
                        return new RadialGradientBrush(blend, angle1, center, radius, focus);
                    case BrushType.RadialGradientDirect:
                        // As with the direct linear case, a missing blend makes this case fall
                        // through to null.
                        blend = properties.GetValue<ColorBlend>(category + "Blend", null);
                        if (blend != null)
                        {
                            var center1 = GetPoint(category + "Center", properties);
                            var radius1 = GetPoint(category + "Radius", properties);
                            var focus1 = GetPoint(category + "Focus", properties);
                            var transform = GetMatrix(category + "Transform", properties);
                            return new RadialGradientDirectBrush(blend, center1, radius1, focus1, transform);
                        }
                        break;
                    case BrushType.Texture:
                        // The source name is resolved through `GetImage`, and the angle falls back
                        // to 0 and the scale to 1 as in `LoadBrush`.
                        var source = properties.GetValue<string>(category + "Source", null);
                        var image = GetImage(source);
                        angle = properties.GetValue(category + "Angle", 0.0f);
                        var scale = properties.GetValue(category + "Scale", 1.0f);
                        var offset = GetPoint(category + "Offset", properties);
                        return new TextureBrush(image, angle, scale, offset);
                    case BrushType.TextureDirect:
                        source = properties.GetValue<string>(category + "Source", null);
                        image = GetImage(source);
                        var transform1 = GetMatrix(category + "Transform", properties);
                        return new TextureDirectBrush(image, transform1);
                }
            }
            // Reached when no Type was stored, and by the direct gradient types that lack a blend.
            return null;
        }

        /// <summary>
        /// Reads a Blend element's Entry children in document order. A self-closing Blend returns
        /// null, so gradient brushes then fall back to start and end colors. If input ends before
        /// the Blend end tag, the entries read so far are returned.
        /// </summary>
        private ColorBlend LoadBlend()
        {
            if (_reader.IsEmptyElement)
                return null;
            var blend = new ColorBlend();
            while (Next())
                if (_blendSymbols.ContainsKey(_reader.Name))
                {
                    var symbol = _blendSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (symbol == 2) // Entry                        
                                LoadBlendEntry(blend);
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) // /Blend
                                return blend;
                            break;
                    }
                }
            return blend;
        }

        /// <summary>
        /// Appends one stop from the current Entry element. A missing Color becomes black and a
        /// missing Offset becomes 0. No sorting or range check happens here.
        /// </summary>
        private void LoadBlendEntry(ColorBlend blend)
        {
            var color = GetAttribute("Color", Colors.Black);
            var offset = GetAttribute("Offset", 0.0f);
            blend.Add(color, offset);
        }

        #endregion

        #region Pens

        /// <summary>
        /// Reads the compact pen form, whose values sit in fixed positions: color, width in points,
        /// dash style, then cap, join and miter limit. When the style is Custom, a dash pattern
        /// takes position 3 and shifts cap, join and miter limit one slot later. Each length check
        /// returns as soon as the values run out. For example, three values set only Color, Width
        /// and Style.
        /// </summary>
        private void LoadPen(string category, PropertyCollection properties, string[] values)
        {
            // Null or empty input writes nothing, so `GetPen` can still return null for this
            // category.
            if (values == null)
                return;

            var length = values.Length;
            if (length == 0)
                return;

            category += ".";
            properties.SetValue(category + "Color", Color.Parse(values[0]));
            if (length == 1)
                return;

            // Width goes through `Converter.ToPoints`, so it is stored in points.
            properties.SetValue(category + "Width", Converter.ToPoints(values[1]));
            if (length == 2)
                return;

            var style = values[2];
            properties.SetValue(category + "Style", style);
            // The style text is stored as given and compared with the Custom name here. `GetPen`
            // parses it into a `DashStyle` later.
            if (style == DashStyle.Custom.ToString())
            {
                if (length == 3)
                    return;

                // The pattern is kept as raw text. `GetPen` splits it and converts it to points
                // only when the style is Custom.
                properties.SetValue(category + "Pattern", values[3]);
                if (length == 4)
                    return;

                properties.SetValue(category + "Cap", values[4]);
                if (length == 5)
                    return;

                properties.SetValue(category + "Join", values[5]);
                if (length == 6)
                    return;

                // With seven values in the Custom form, the seventh is the miter limit, and this
                // branch converts it through `Converter.ToPoints`.
                properties.SetValue(category + "MiterLimit", Converter.ToPoints(values[6]));
                return;
            }

            if (length == 3)
                return;

            properties.SetValue(category + "Cap", values[3]);
            if (length == 4)
                return;

            properties.SetValue(category + "Join", values[4]);
            if (length == 5)
                return;
            
            // In the non-Custom form, the sixth value is the miter limit, parsed as a plain single
            // with `Converter.NumberFormatInfo`.
            properties.SetValue(category + "MiterLimit",
                Convert.ToSingle(values[5], Converter.NumberFormatInfo));
        }

        /// <summary>
        /// Reads the dotted pen attributes. Each key is written only when its attribute exists, so
        /// values from the compact form survive unless the XML repeats them here.
        /// </summary>
        private void LoadPen(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "")
                path += ".";
            if (ContainsAttribute(path + "Color"))
                properties.SetValue(category + "Color", GetAttribute(path + "Color", Colors.Black));
            if (ContainsAttribute(path + "Width"))
                properties.SetValue(category + "Width", GetAttribute(path + "Width", 1.0f));
            if (ContainsAttribute(path + "Style"))
                properties.SetValue(category + "Style", GetAttribute(path + "Style", DashStyle.Solid.ToString()));
            if (ContainsAttribute(path + "Pattern"))
                properties.SetValue(category + "Pattern", GetAttribute(path + "Pattern", null));
            if (ContainsAttribute(path + "Cap"))
                properties.SetValue(category + "Cap", GetAttribute(path + "Cap", LineCap.Flat.ToString()));
            if (ContainsAttribute(path + "Join"))
                properties.SetValue(category + "Join", GetAttribute(path + "Join", LineJoin.Miter.ToString()));
            if (ContainsAttribute(path + "MiterLimit"))
                properties.SetValue(category + "MiterLimit", GetAttribute(path + "MiterLimit", 10.0f));
        }

        /// <summary>
        /// Builds a pen from the collected keys. It returns null when none of the six listed keys
        /// exists; a Pattern key on its own does not count. Missing parts default to black, width
        /// 1, Solid, Flat cap, Miter join and miter limit 10.
        /// </summary>
        private Pen GetPen(string category, PropertyCollection properties)
        {
            category += ".";
            if (properties.ContainsKey(category + "Color") ||
                properties.ContainsKey(category + "Width") ||
                properties.ContainsKey(category + "Style") ||
                properties.ContainsKey(category + "Cap") ||
                properties.ContainsKey(category + "Join") ||
                properties.ContainsKey(category + "MiterLimit"))
            {
                var color = properties.GetValue(category + "Color", Colors.Black);
                var width = properties.GetValue(category + "Width", 1.0f);
                // `Enum.Parse` throws `ArgumentException` when the stored style, cap or join text
                // is not a member name.
                var style = (DashStyle)Enum.Parse(typeof(DashStyle),
                    properties.GetValue(category + "Style", DashStyle.Solid.ToString()));
                float[] pattern = null;
                // The pattern is used only for Custom style. For every other style it stays null
                // even if a Pattern key is present.
                if (style == DashStyle.Custom)
                    pattern = Converter.ToPoints(Converter.Split(properties.GetValue<string>(category + "Pattern", null)));
                var cap = (LineCap)Enum.Parse(typeof(LineCap),
                    properties.GetValue(category + "Cap", LineCap.Flat.ToString()));
                var join = (LineJoin)Enum.Parse(typeof(LineJoin),
                    properties.GetValue(category + "Join", LineJoin.Miter.ToString()));
                var miterLimit = properties.GetValue(category + "MiterLimit", 10.0f);
                var pen = new Pen(color, width, style, pattern, cap, join, miterLimit);
                // `_pens` is keyed by the pen itself, so a later pen that compares equal reuses
                // the first instance. This depends on the pen type's own equality.
                if (_pens.ContainsKey(pen))
                    return _pens[pen];
                _pens.Add(pen, pen);
                return pen;
            }
            return null;
        }

        #endregion

        #region Bookmarks

        /// <summary>
        /// Reads the Bookmarks element and adds each top-level bookmark to `_report.Bookmarks`. A
        /// self-closing Bookmarks element adds nothing.
        /// </summary>
        private void LoadBookmarks()
        {
            if (_reader.IsEmptyElement)
                return;
            while (Next())
                if (_bookmarksSymbols.ContainsKey(_reader.Name))
                {
                    var symbol = _bookmarksSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (symbol == 2)
                                LoadBookmark(_report.Bookmarks);
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) // /Bookmarks
                                return;
                            break;
                    }
                }
        }

        /// <summary>
        /// Adds one bookmark to the given list and recurses into nested Bookmark elements, which go
        /// into that bookmark's Content list. A bookmark missing Reference or Caption is skipped
        /// before its children are read. Opened defaults to true.
        /// </summary>
        private void LoadBookmark(List<Bookmarks.Bookmark> bookmarks)
        {
            var reference = GetAttribute("Reference", null);
            var caption = GetAttribute("Caption", null);
            if (string.IsNullOrEmpty(reference) || string.IsNullOrEmpty(caption))
                return;
            var opened = GetAttribute("Opened", true);
            var bookmark = new Bookmarks.Bookmark(reference, caption, opened);
            bookmarks.Add(bookmark);
            // A self-closing Bookmark has no end tag, so it returns here rather than looping.
            if (_reader.IsEmptyElement)
                return;
            // Each nested Bookmark is fully consumed by the recursive call, including its own end
            // tag. The first Bookmark end tag seen at this level is therefore this bookmark's own,
            // and it ends the loop.
            while (Next())
                if (_reader.Name == "Bookmark")
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            LoadBookmark(bookmark.Content);
                            break;
                        case XmlNodeType.EndElement:
                            return;
                    }
        }

        #endregion

        #region Body

        /// <summary>
        /// Reads a Metadata element into `metadata`: the Id from its attribute, then each Property
        /// child into `metadata.Properties`. `OnMetadataDelegate` receives the owning element and
        /// the metadata only after the Metadata end tag is reached. A self-closing element, or
        /// input that ends early, returns without invoking it.
        /// </summary>
        private void LoadMetadata(IElement element, Metadata metadata)
        {
            metadata.Id = GetAttribute("Id", null);
            if (_reader.IsEmptyElement)
                return;

            var enable = true;
            while (enable)
            {
                if (!Next())
                    return;

                // Names not in `_metadataSymbols` are ignored. The loop keeps reading until the
                // end tag or the end of input.
                if (!_metadataSymbols.ContainsKey(_reader.Name))
                    continue;

                var symbol = _metadataSymbols[_reader.Name];
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        if (symbol == 2) // Property
                            LoadMetadataProperty(metadata.Properties);
                        break;
                    case XmlNodeType.EndElement:
                        if (symbol == 1) // /Metadata
                            enable = false;
                        break;
                }
            }

            if (_report.Delegates.OnMetadataDelegate != null)
                _report.Delegates.OnMetadataDelegate.Invoke(element, metadata);
        }

        /// <summary>
        /// Adds one Name/Value pair, with missing attributes read as empty strings.
        /// `Dictionary.Add` throws `ArgumentException` when the same Name appears twice in one
        /// Metadata element.
        /// </summary>
        private void LoadMetadataProperty(Dictionary<string, string> properties)
        {
            var name = GetAttribute("Name", string.Empty);
            var value = GetAttribute("Value", string.Empty);
            properties.Add(name, value);
        }

        /// <summary>
        /// Reads the Body children into `_group`, each element type through its own Add and Load
        /// pair. It returns without reading anything when `_group` is null or the Body element is
        /// self-closing.
        /// </summary>
        private void LoadBody()
        {
            if (_group == null)
                return;
            if (_reader.IsEmptyElement)
                return;
            while (Next())
                if (_bodySymbols.ContainsKey(_reader.Name))
                {
                    var symbol = _bodySymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2: // Text                                
                                    LoadText(_group.AddText());
                                    break;
                                case 3: // Image
                                    // The Source attribute is read while the reader is still on
                                    // the Image element, before `LoadImage` moves into its
                                    // content.
                                    var source = GetAttribute("Source", (string)null);
                                    LoadImage(_group.AddImage(GetImage(source)));
                                    break;
                                case 4: // Group
                                    LoadGroup(_group.AddGroup());
                                    break;
                                case 5: // Grid
                                    LoadGrid(_group.AddGrid());
                                    break;
                                case 6: // Slot
                                    LoadSlot(_group.AddSlot());
                                    break;
                                case 7: // List
                                    LoadList(_group.AddList());
                                    break;
                                case 8: // Tree
                                    LoadTree(_group.AddTree());
                                    break;
                                case 9: // Flow
                                    LoadFlow(_group.AddFlow());
                                    break;
                                case 10: // Site
                                    LoadSite(_group.AddSite());
                                    break;
                                case 11: // Canvas
                                    LoadCanvas(_group.AddCanvas());
                                    break;
                                case 12: // Repeater
                                    LoadRepeater(_group.AddRepeater());
                                    break;
                                case 13: // PageNumber
                                    LoadPageNumber(_group.AddPageNumber());
                                    break;
                                case 14: // PageReference
                                    // The Reference is read first because `AddPageReference` takes
                                    // it as an argument.
                                    var reference = GetAttribute("Reference", (string)null);
                                    LoadPageReference(_group.AddPageReference(reference));
                                    break;
                                case 15: // PageBreak
                                    LoadPageBreak(_group.AddPageBreak());
                                    break;
                                case 16: // Metafile    
                                    // The metafile is resolved from its Source attribute before
                                    // the element is added and loaded.
                                    LoadMetafile(_group.AddMetafile(GetMetafile(GetAttribute("Source", (string)null))));
                                    break;
                                case 17: // Frame
                                    // Both ids are read from the Frame element before it is added,
                                    // since `AddFrame` takes them as arguments.
                                    var factoryId = GetAttribute("FactoryId", (string)null);
                                    var extensionId = GetAttribute("ExtensionId", (string)null);
                                    LoadFrame(_group.AddFrame(factoryId, extensionId));
                                    break;
                                case 18: // Gap
                                    LoadGap(_group.AddGap());
                                    break;
                                case 19: // Metadata
                                    // The new `Metadata` object is passed to `LoadMetadata` with
                                    // `_group` as its owner. It reaches other code only through
                                    // `OnMetadataDelegate`.
                                    LoadMetadata(_group, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the Body end tag ends reading. End tags of known children that
                            // their own Load method did not consume fall through.
                            if (symbol == 1) // /Body
                                return;
                            break;
                    }
                }
        }

        #endregion

        #region Sections

        /// <summary>
        /// Reads each Section child of Sections through `LoadSection`, which adds one section to
        /// the report per element.
        /// </summary>
        private void LoadSections()
        {
            if (_reader.IsEmptyElement)
                return;
            while (Next())
                if (_sectionsSymbols.ContainsKey(_reader.Name))
                {
                    var symbol = _sectionsSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            if (symbol == 2) // Section
                                LoadSection();
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) // /Sections
                                return;
                            break;
                    }
                }
        }

        /// <summary>
        /// When a report callback is set, it receives the event and the delegate is skipped. The
        /// delegate is used only when there is no callback.
        /// </summary>
        private void OnLoadStart(IElement element)
        {
            if (_report.Callback != null)
            {
                _report.Callback.OnLoadStart(element);
                return;
            }

            if (_report.Delegates.OnLoadStartDelegate != null)
                _report.Delegates.OnLoadStartDelegate.Invoke(element);
        }

        /// <summary>
        /// Follows the same precedence as `OnLoadStart`: the callback first, the delegate only
        /// without one.
        /// </summary>
        private void OnLoadEnd(IElement element)
        {
            if (_report.Callback != null)
            {
                _report.Callback.OnLoadEnd(element);
                return;
            }

            if (_report.Delegates.OnLoadEndDelegate != null)
                _report.Delegates.OnLoadEndDelegate.Invoke(element);
        }

        /// <summary>
        /// Loads one section. It creates and names the section, announces the start, reads the data
        /// context, flip and orientation, and gathers layout values from attributes and child
        /// elements. It then applies only the layout values that were set, and finally announces
        /// the end.
        /// </summary>
        private void LoadSection()
        {
            var section = _report.AddSection();

            section.Id = GetAttribute("Id", (string)null);

            // The start notification fires after only the Id is set, before the data context,
            // layout and children are loaded.
            OnLoadStart((IElement)section);

            var context = LoadDataContext();
            // The data context replaces the section's own only when one was read.
            if (context != null)
                section.DataContext = context;

            // Flip falls back to the section's current value when the attribute is missing.
            section.Flip = GetAttribute("Flip", section.Flip);
            // Orientation defaults to "Portrait". `Enum.Parse` throws on text that is not an
            // `Orientation` member.
            section.Orientation = (Orientation)Enum.Parse(typeof(Orientation), GetAttribute("Orientation", "Portrait"));


            // Each layout property is read twice from attributes: once as a compact split
            // attribute and once as dotted attributes such as "Size.Width". Child elements read
            // later in the loop override both.
            var properties = new PropertyCollection();
            LoadPageSize("Size", properties, Converter.Split(GetAttribute("Size", (string)null)));
            LoadPageSize("Size", "Size", properties);
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            LoadAlignment("Alignment", "Alignment", properties);
            // Borders, Background and Foreground split their compact attribute on ';', while the
            // other layout attributes use `Converter.Split`'s default separator.
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", (string)null), ';'));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", (string)null), ';'));
            LoadBackground("Background", "Background", properties);
            LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground", (string)null), ';'));
            LoadForeground("Foreground", "Foreground", properties);

            if (!_reader.IsEmptyElement)
            {
                var enable = true;
                while (enable)
                {
                    // If input ends before the Section end tag, the method returns without
                    // applying the gathered layout or calling `OnLoadEnd`.
                    if (!Next())
                        return;
                    if (!_sectionSymbols.ContainsKey(_reader.Name))
                        continue;
                    var symbol = _sectionSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2: // PageSize
                                    LoadPageSize("Size", "", properties);
                                    break;
                                case 3: // Alignment
                                    LoadAlignment("Alignment", "", properties);
                                    break;
                                case 4: // Borders
                                    LoadBorders("Borders", "", properties);
                                    break;
                                case 5: // Spacings
                                    LoadSpacings("Spacings", "", properties);
                                    break;
                                case 6: // Paddings
                                    LoadPaddings("Paddings", "", properties);
                                    break;
                                case 7: // Background
                                    LoadBackground("Background", "", properties);
                                    break;
                                case 8: // Header
                                    LoadHeader(section.AddHeader());
                                    break;
                                case 9: // Footer
                                    LoadFooter(section.AddFooter());
                                    break;
                                case 10: // Watermark
                                    LoadWatermark(section.AddWatermark());
                                    break;
                                case 11: // Decoration
                                    LoadDecoration(section.AddDecoration());
                                    break;
                                case 12: // Text                                
                                    LoadText(section.AddText());
                                    break;
                                case 13: // Image
                                    // The Source attribute is read while the reader is still on
                                    // the Image element, before `LoadImage` moves into its
                                    // content.
                                    var source = GetAttribute("Source", (string)null);
                                    LoadImage(section.AddImage(GetImage(source)));
                                    break;
                                case 14: // Group
                                    LoadGroup(section.AddGroup());
                                    break;
                                case 15: // Grid
                                    LoadGrid(section.AddGrid());
                                    break;
                                case 16: // Slot
                                    LoadSlot(section.AddSlot());
                                    break;
                                case 17: // List
                                    LoadList(section.AddList());
                                    break;
                                case 18: // Tree
                                    LoadTree(section.AddTree());
                                    break;
                                case 19: // Flow
                                    LoadFlow(section.AddFlow());
                                    break;
                                case 20: // Site
                                    LoadSite(section.AddSite());
                                    break;
                                case 21: // Canvas
                                    LoadCanvas(section.AddCanvas());
                                    break;
                                case 22: // Repeater
                                    LoadRepeater(section.AddRepeater());
                                    break;
                                case 23: // PageNumber
                                    LoadPageNumber(section.AddPageNumber());
                                    break;
                                case 24: // PageReference
                                    var reference = GetAttribute("Reference", (string)null);
                                    LoadPageReference(section.AddPageReference(reference));
                                    break;
                                case 25: // PageBreak
                                    LoadPageBreak(section.AddPageBreak());
                                    break;
                                case 26: // Metafile    
                                    LoadMetafile(section.AddMetafile(GetMetafile(GetAttribute("Source", (string)null))));
                                    break;
                                case 27: // Frame
                                    var factoryId = GetAttribute("FactoryId", (string)null);
                                    var extensionId = GetAttribute("ExtensionId", (string)null);
                                    LoadFrame(section.AddFrame(factoryId, extensionId));
                                    break;
                                case 28: // Gap
                                    LoadGap(section.AddGap());
                                    break;
                                case 29: // Injector
                                    // An Injector element adds no content itself. It passes its Id
                                    // and the section to the callback, or to the delegate when
                                    // there is no callback, and is ignored when neither exists.
                                    if (_report.Callback != null)
                                    {
                                        _report.Callback.OnInjector(GetAttribute("Id", (string)null), (IElement)section);
                                        break;
                                    }
                                    if (_report.Delegates.OnInjectorDelegate != null)
                                        _report.Delegates.OnInjectorDelegate.Invoke(GetAttribute("Id", (string)null), (IElement)section);
                                    break;
                                case 30: // Foreground
                                    LoadForeground("Foreground", "", properties);
                                    break;
                                case 31: // Metadata
                                    // The new `Metadata` object reaches other code only through
                                    // `OnMetadataDelegate`, with the section passed as its owner.
                                    LoadMetadata((IElement)section, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the Section end tag stops the loop. The layout values are then
                            // applied below.
                            if (symbol == 1) // /Section
                                enable = false;
                            break;
                    }
                }
            }

            // Each Get call returns null when no key for its category was set. The null checks
            // below then keep the section's existing value rather than overwriting it.
            var pageSize = GetPageSize("Size", properties);
            var alignment = GetAlignment("Alignment", properties);
            var borders = GetBorders("Borders", properties);
            var spacings = GetSpacings("Spacings", properties);
            var paddings = GetPaddings("Paddings", properties);
            var background = GetBackground("Background", properties);
            var foreground = GetForeground("Foreground", properties);

            if (pageSize != null)
                section.Size = pageSize;

            if (alignment != null)
                section.Alignment = alignment;

            if (borders != null)
                section.Borders = borders;

            if (spacings != null)
                section.Spacings = spacings;

            if (paddings != null)
                section.Paddings = paddings;

            if (background != null)
                section.Background = background;

            if (foreground != null)
                section.Foreground = foreground;

            // The end notification fires after the layout is applied and all children are loaded.
            OnLoadEnd((IElement)section);
        }

        /// <summary>
        /// Reads the compact Size form. One value is looked up as a named size through
        /// `PageSize.GetSize`, and an unknown name writes nothing. Two values are width and height
        /// converted to points. Any other count is ignored.
        /// </summary>
        private void LoadPageSize(string category, PropertyCollection properties, string[] values)
        {
            if (values.IsNullOrEmpty())
                return;

            category += ".";
            var length = values.Length;
            switch (length)
            {
                case 1:
                    var pageSize = PageSize.GetSize(values[0]);
                    if (pageSize == null)
                        return;
                    properties.SetValue(category + "Width", pageSize.Width);
                    properties.SetValue(category + "Height", pageSize.Height);
                    break;
                case 2:
                    properties.SetValue(category + "Width", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Height", Converter.ToPoints(values[1]));
                    break;
            }
        }

        /// <summary>
        /// Reads "path.Width" and "path.Height" separately. Each is written only when present, so
        /// one dotted attribute can change a single dimension of a size set by the compact form.
        /// </summary>
        private void LoadPageSize(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "")
                path += ".";
            if (ContainsAttribute(path + "Width"))
                properties.SetValue(category + "Width", GetAttribute(path + "Width", PageSize.Letter.Width));
            if (ContainsAttribute(path + "Height"))
                properties.SetValue(category + "Height", GetAttribute(path + "Height", PageSize.Letter.Height));
        }

        /// <summary>
        /// Returns null unless a width or height was stored. When only one was stored, the other
        /// falls back to Letter. For example, a stored Width alone gives that width paired with
        /// `PageSize.Letter.Height`.
        /// </summary>
        private PageSize GetPageSize(string category, PropertyCollection properties)
        {
            category += ".";
            if (properties.ContainsKey(category + "Width") || properties.ContainsKey(category + "Height"))
            {
                var width = properties.GetValue(category + "Width", PageSize.Letter.Width);
                var height = properties.GetValue(category + "Height", PageSize.Letter.Height);
                return new PageSize(width, height);
            }
            return null;
        }

        #endregion

        #endregion
    }
}
