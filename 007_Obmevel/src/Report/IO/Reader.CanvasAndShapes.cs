/*
 * Builds report objects from markup read through a forward-only XML reader: canvases, repeaters
 * and their item templates, page breaks, page numbers and page references, gaps, and drawable
 * shapes such as labels, lines, polylines, polygons, rectangles, ellipses, arcs, pies and paths.
 * Each loader sets the Id, calls OnLoadStart, and reads plain values from the element's
 * attributes. Most loaders then walk child nodes with Next(), map each name to a small code
 * through their own symbol table, and stop at the end tag mapped to 1. Composite values such as
 * spacings, pens, brushes, fonts and bindings are gathered into one PropertyCollection from the
 * attribute shorthand, a prefixed loader call and child elements, and are built only after the
 * closing tag. Canvas children are instead replayed at once as drawing calls in document order,
 * and item templates recurse into the other loaders.
 */
using System;
using System.Xml;

using Obmevel.Utils;
using Obmevel.Graphics;
using Obmevel.Report.Text;
using Obmevel.Report.Data;
using Obmevel.Report.Shapes;
using Obmevel.Report.Repeater;

namespace Obmevel.Report.IO
{
    using Image = Obmevel.Graphics.Image;

    internal partial class Reader
    {
        #region "Load"

        /// <summary>
        /// Reads one canvas element while the reader sits on its start tag. Most child elements are
        /// run at once as canvas commands in the order they appear. A state change such as a font,
        /// pen, clip or transform therefore reaches only the commands after it. Spacings are the
        /// one composite value held back until the closing tag.
        /// </summary>
        private void LoadCanvas(ICanvas canvas)
        {
            // The Id is assigned before OnLoadStart, so the start hook already sees it. Every
            // loader in this file keeps this order.
            canvas.Id = GetAttribute("Id");
            OnLoadStart(canvas);

            // A null result leaves the canvas's existing data context as it was rather than
            // overwriting it with null. The same pattern repeats in every loader that reads a data
            // context.
            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                canvas.DataContext = dataContext;
            }

            // Width and height come from the shared LoadWidth and LoadHeight helpers, which the
            // repeater and gap loaders also use.
            canvas.Width = LoadWidth();
            canvas.Height = LoadHeight();

            // The current value is passed as the default, so a missing KeepWithNext attribute
            // leaves the property unchanged rather than resetting it.
            canvas.KeepWithNext = GetAttribute("KeepWithNext", canvas.KeepWithNext);

            // This one collection receives every spacings source: the Spacings attribute split
            // into parts, the second call with the "Spacings" prefix, and any Spacings child
            // elements met in the loop. It becomes a Spacings object only after the closing tag,
            // so all three sources are combined first.
            PropertyCollection properties = new PropertyCollection();
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));

            // This overload runs while the reader is still on the canvas start tag, before any
            // child node has been read.
            LoadSpacings("Spacings", "Spacings", properties);

            // A self-closing element has no child nodes and no separate end tag, so the loop is
            // skipped. Entering it would read past the element while waiting for an end tag that
            // never comes.
            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    // A false result means the input ended before the closing tag. The method
                    // returns at once, so spacings are not applied and OnLoadEnd is never called
                    // for this canvas.
                    if (!Next()) { return; }
                    // Names missing from the table are skipped. This walks over unknown elements
                    // and their content one node at a time, and known names nested inside them are
                    // still acted on.
                    if (!_canvasSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _canvasSymbols[_reader.Name];

                    // Only element starts and end tags matter here. Any other node kind whose name
                    // happens to be in the table falls through the switch without effect.
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                // Called while the reader is on a Spacings child. Each such child
                                // adds into the same shared collection instead of replacing it.
                                case 2:
                                    LoadSpacings("Spacings", "", properties);
                                    break;
                                // A Font child builds a font from its own fresh collection and
                                // replaces the canvas font immediately. It therefore affects text
                                // drawn after this point but not text drawn before it, and earlier
                                // Font children leave nothing behind.
                                case 3:
                                    PropertyCollection fontProperties = new PropertyCollection();
                                    LoadFont("Font", "", fontProperties);
                                    canvas.Font = GetFont("Font", fontProperties);
                                    break;
                                // The elements mapped to 4, 6 and 8 set the font, brush and pen
                                // back to null. Later drawing calls then run with that value
                                // cleared until another Font, Brush or Pen child sets it again.
                                case 4:
                                    canvas.Font = null;
                                    break;
                                // The brush is built and applied exactly like the font above, from
                                // a collection used only for this one child.
                                case 5:
                                    PropertyCollection brushProperties = new PropertyCollection();
                                    LoadBrush("Brush", "", brushProperties);
                                    canvas.Brush = GetBrush("Brush", brushProperties);
                                    break;
                                case 6:
                                    canvas.Brush = null;
                                    break;
                                // The pen follows the same immediate build-and-assign pattern as
                                // font and brush.
                                case 7:
                                    PropertyCollection penProperties = new PropertyCollection();
                                    LoadPen("Pen", "", penProperties);
                                    canvas.Pen = GetPen("Pen", penProperties);
                                    break;
                                case 8:
                                    canvas.Pen = null;
                                    break;
                                // A missing Value gives a character spacing of 0.
                                case 9:
                                    canvas.CharSpacing = GetAttribute("Value", 0F);
                                    break;
                                // A missing Value sets AlternateFill to true, not to the canvas's
                                // previous value.
                                case 10:
                                    canvas.AlternateFill = GetAttribute("Value", true);
                                    break;

                                // Clip saves and restores, like the state saves below, are
                                // forwarded in the order they appear. Pairing each save with a
                                // matching restore is left entirely to the markup.
                                case 11:
                                    float saveClipX = GetAttribute("X", 0F);
                                    float saveClipY = GetAttribute("Y", 0F);
                                    float saveClipWidth = GetAttribute("Width", 0F);
                                    float saveClipHeight = GetAttribute("Height", 0F);
                                    canvas.SaveClip(saveClipX, saveClipY, saveClipWidth, saveClipHeight);
                                    break;
                                case 12:
                                    canvas.RestoreClip();
                                    break;
                                case 13:
                                    canvas.SaveState();
                                    break;
                                case 14:
                                    canvas.RestoreState();
                                    break;
                                // The defaults form the identity matrix (M11 and M22 are 1, the
                                // rest are 0), so an element with no attributes applies a
                                // transform that moves nothing. For example, OffsetX="10" alone
                                // gives (1, 0, 0, 1, 10, 0), a pure shift of 10 along X.
                                case 15:
                                    float transformM11 = GetAttribute("M11", 1F);
                                    float transformM12 = GetAttribute("M12", 0F);
                                    float transformM21 = GetAttribute("M21", 0F);
                                    float transformM22 = GetAttribute("M22", 1F);
                                    float transformOffsetX = GetAttribute("OffsetX", 0F);
                                    float transformOffsetY = GetAttribute("OffsetY", 0F);
                                    canvas.Transform(new Matrix(transformM11, transformM12, transformM21, transformM22, transformOffsetX, transformOffsetY));
                                    break;

                                // The one-argument GetAttribute is used so that a missing
                                // Reference can be told apart by its null result. With a
                                // Reference, the named-target overload is used. Without one, the
                                // link targets a page index and a position, each 0 when missing,
                                // so a bare element links to page index 0 at (0, 0).
                                case 16:
                                    string reference = GetAttribute("Reference");
                                    if (reference != null)
                                    {
                                        canvas.StartHyperlink(reference);
                                    }
                                    else
                                    {
                                        int startHyperlinkPageIndex = GetAttribute("PageIndex", 0);
                                        float startHyperlinkX = GetAttribute("X", 0F);
                                        float startHyperlinkY = GetAttribute("Y", 0F);
                                        canvas.StartHyperlink(startHyperlinkPageIndex, startHyperlinkX, startHyperlinkY);
                                    }
                                    break;
                                // Closes the hyperlink opened by the preceding start element. The
                                // markup must supply these in pairs.
                                case 17:
                                    canvas.EndHyperlink();
                                    break;
                                // The link area rectangle defaults to 0 in every attribute, so a
                                // bare element marks an empty area at the origin.
                                case 18:
                                    float hyperlinkAreaX = GetAttribute("X", 0F);
                                    float hyperlinkAreaY = GetAttribute("Y", 0F);
                                    float hyperlinkAreaWidth = GetAttribute("Width", 0F);
                                    float hyperlinkAreaHeight = GetAttribute("Height", 0F);
                                    canvas.HyperlinkArea(hyperlinkAreaX, hyperlinkAreaY, hyperlinkAreaWidth, hyperlinkAreaHeight);
                                    break;

                                // The position defaults to (0, 0). The text is read with the
                                // one-argument overload and passed on with no default of its own.
                                case 19:
                                    float x1 = GetAttribute("X", 0F);
                                    float y1 = GetAttribute("Y", 0F);
                                    string text = GetAttribute("Text");
                                    canvas.DrawString(x1, y1, text);
                                    break;
                                // Mode is parsed by name with Enum.Parse, which is case-sensitive
                                // in this form and throws ArgumentException for a name PaintMode
                                // lacks. That exception leaves the whole loader. A missing Mode
                                // means Stroke, and every case here that reads Mode parses it the
                                // same way.
                                case 20:
                                    float x2 = GetAttribute("X", 0F);
                                    float y2 = GetAttribute("Y", 0F);
                                    float width = GetAttribute("Width", 0F);
                                    float height = GetAttribute("Height", 0F);
                                    PaintMode paintMode = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawRectangle(x2, y2, width, height, paintMode);
                                    break;
                                // EW and EH become the arc width and height passed to
                                // DrawRoundRect, and both default to 0.
                                case 21:
                                    float x3 = GetAttribute("X", 0F);
                                    float y3 = GetAttribute("Y", 0F);
                                    float width2 = GetAttribute("Width", 0F);
                                    float height2 = GetAttribute("Height", 0F);
                                    float arcWidth = GetAttribute("EW", 0F);
                                    float arcHeight = GetAttribute("EH", 0F);
                                    PaintMode paintMode2 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawRoundRect(x3, y3, width2, height2, arcWidth, arcHeight, paintMode2);
                                    break;
                                // A straight line takes its two endpoints from X1, Y1 and X2, Y2
                                // and has no Mode, because there is nothing to fill.
                                case 22:
                                    float x4 = GetAttribute("X1", 0F);
                                    float y4 = GetAttribute("Y1", 0F);
                                    float x5 = GetAttribute("X2", 0F);
                                    float y5 = GetAttribute("Y2", 0F);
                                    canvas.DrawLine(x4, y4, x5, y5);
                                    break;
                                // The point list comes from one Points attribute in the text
                                // format PointCollection.Parse accepts. The polygon, curve and
                                // bezier cases, and the polyline and polygon shape loaders, use
                                // the same format.
                                case 23:
                                    canvas.DrawLines(PointCollection.Parse(GetAttribute("Points")));
                                    break;
                                // Unlike the open line list above, the polygon case also reads a
                                // Mode.
                                case 24:
                                    PaintMode paintMode3 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawPolygon(PointCollection.Parse(GetAttribute("Points")), paintMode3);
                                    break;
                                case 25:
                                    float x6 = GetAttribute("X", 0F);
                                    float y6 = GetAttribute("Y", 0F);
                                    float width3 = GetAttribute("Width", 0F);
                                    float height3 = GetAttribute("Height", 0F);
                                    PaintMode paintMode4 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawEllipse(x6, y6, width3, height3, paintMode4);
                                    break;
                                // The arc, pie and chord cases all read a bounding box plus
                                // StartAngle and EndAngle, each 0 when missing, and differ only in
                                // the canvas method called.
                                case 26:
                                    float x7 = GetAttribute("X", 0F);
                                    float y7 = GetAttribute("Y", 0F);
                                    float width4 = GetAttribute("Width", 0F);
                                    float height4 = GetAttribute("Height", 0F);
                                    float arcStartAngle = GetAttribute("StartAngle", 0F);
                                    float arcEndAngle = GetAttribute("EndAngle", 0F);
                                    PaintMode paintMode5 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawArc(x7, y7, width4, height4, arcStartAngle, arcEndAngle, paintMode5);
                                    break;
                                case 27:
                                    float x8 = GetAttribute("X", 0F);
                                    float y8 = GetAttribute("Y", 0F);
                                    float width5 = GetAttribute("Width", 0F);
                                    float height5 = GetAttribute("Height", 0F);
                                    float pieStartAngle = GetAttribute("StartAngle", 0F);
                                    float pieEndAngle = GetAttribute("EndAngle", 0F);
                                    PaintMode paintMode6 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawPie(x8, y8, width5, height5, pieStartAngle, pieEndAngle, paintMode6);
                                    break;
                                case 28:
                                    float x9 = GetAttribute("X", 0F);
                                    float y9 = GetAttribute("Y", 0F);
                                    float width6 = GetAttribute("Width", 0F);
                                    float height6 = GetAttribute("Height", 0F);
                                    float chordStartAngle = GetAttribute("StartAngle", 0F);
                                    float chordEndAngle = GetAttribute("EndAngle", 0F);
                                    PaintMode paintMode7 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawChord(x9, y9, width6, height6, chordStartAngle, chordEndAngle, paintMode7);
                                    break;
                                // Tension defaults to 0 when the attribute is missing. No Mode is
                                // read for an open curve.
                                case 29:
                                    float tension = GetAttribute("Tension", 0F);
                                    canvas.DrawCurve(PointCollection.Parse(GetAttribute("Points")), tension);
                                    break;
                                // A closed curve reads both a tension, 0 by default, and a Mode,
                                // unlike the open curve.
                                case 30:
                                    float closedCurveTension = GetAttribute("Tension", 0F);
                                    PaintMode paintMode8 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawClosedCurve(PointCollection.Parse(GetAttribute("Points")), closedCurveTension, paintMode8);
                                    break;
                                // The four control points come from X1 to Y4 and each coordinate
                                // defaults to 0.
                                case 31:
                                    float x10 = GetAttribute("X1", 0F);
                                    float y10 = GetAttribute("Y1", 0F);
                                    float x11 = GetAttribute("X2", 0F);
                                    float y11 = GetAttribute("Y2", 0F);
                                    float x12 = GetAttribute("X3", 0F);
                                    float y12 = GetAttribute("Y3", 0F);
                                    float x13 = GetAttribute("X4", 0F);
                                    float y13 = GetAttribute("Y4", 0F);
                                    canvas.DrawBezier(x10, y10, x11, y11, x12, y12, x13, y13);
                                    break;
                                case 32:
                                    PaintMode paintMode9 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.DrawBeziers(PointCollection.Parse(GetAttribute("Points")), paintMode9);
                                    break;

                                // StartShape opens a shape that the following MoveTo, LineTo,
                                // CurveTo and ClosePath children add to, up to EndShape. The paint
                                // mode is given when the shape starts, not when it ends.
                                case 33:
                                    PaintMode paintMode11 = (PaintMode)Enum.Parse(typeof(PaintMode), GetAttribute("Mode", "Stroke"));
                                    canvas.StartShape(paintMode11);
                                    break;
                                case 34:
                                    float moveToX = GetAttribute("X", 0F);
                                    float moveToY = GetAttribute("Y", 0F);
                                    canvas.MoveTo(moveToX, moveToY);
                                    break;
                                case 35:
                                    float lineToX = GetAttribute("X", 0F);
                                    float lineToY = GetAttribute("Y", 0F);
                                    canvas.LineTo(lineToX, lineToY);
                                    break;
                                case 36:
                                    float curveToX1 = GetAttribute("X1", 0F);
                                    float curveToY1 = GetAttribute("Y1", 0F);
                                    float curveToX2 = GetAttribute("X2", 0F);
                                    float curveToY2 = GetAttribute("Y2", 0F);
                                    float curveToX3 = GetAttribute("X3", 0F);
                                    float curveToY3 = GetAttribute("Y3", 0F);
                                    canvas.CurveTo(curveToX1, curveToY1, curveToX2, curveToY2, curveToX3, curveToY3);
                                    break;
                                case 37:
                                    canvas.ClosePath();
                                    break;
                                case 38:
                                    canvas.EndShape();
                                    break;

                                // Source names an image that GetImage looks up by that id. When
                                // Width or Height is missing, the image's own pixel size,
                                // converted to points by Converter.PixelsToPoints, is used
                                // instead. A bare image is therefore drawn at its natural size,
                                // while giving only Width keeps the natural height.
                                case 39:
                                    string imageId = GetAttribute("Source");
                                    Image image = GetImage(imageId);
                                    float imageX = GetAttribute("X", 0F);
                                    float imageY = GetAttribute("Y", 0F);
                                    float imageWidth = GetAttribute("Width", Converter.PixelsToPoints(image.Width));
                                    float imageHeight = GetAttribute("Height", Converter.PixelsToPoints(image.Height));
                                    canvas.DrawImage(image, imageX, imageY, imageWidth, imageHeight);
                                    break;

                                // When a Callback object is set it takes precedence, and the
                                // delegate is not consulted. With neither set, the element does
                                // nothing. Otherwise outside code receives the element's Id and
                                // the canvas at this exact point in the child sequence, between
                                // the commands before and after it.
                                case 40:
                                    if (_report.Callback != null)
                                    {
                                        _report.Callback.OnInjector(GetAttribute("Id"), (IElement)canvas);
                                    }
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                    {
                                        _report.Delegates.OnInjectorDelegate.Invoke(GetAttribute("Id"), canvas);
                                    }
                                    break;

                                // A new Metadata instance is filled by LoadMetadata for this
                                // canvas. Every loader in this file that accepts metadata does the
                                // same.
                                case 41:
                                    LoadMetadata(canvas, new Metadata());
                                    break;
                            }
                            break;
                        // Only the end tag mapped to 1 stops the loop. End tags of other known
                        // children arrive here too and are ignored.
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }
            

            // Spacings are built only now, once every source has been collected. A null result
            // keeps the canvas's current spacings.
            Spacings spacings = GetSpacings("Spacings", properties);
            if (spacings != null)
            {
                canvas.Spacings = spacings;
            }

            // This is reached only after the closing tag was seen, never on the early return.
            OnLoadEnd(canvas);
        }

        /// <summary>
        /// Reads a repeater: data context, template selector, width and layout flags from
        /// attributes, then a binding and spacings gathered from attributes and children, and one
        /// item template per template child. Binding and spacings are built only after the closing
        /// tag, so their child elements may appear in any order among the templates.
        /// </summary>
        private void LoadRepeater(IRepeater repeater)
        {
            repeater.Id = GetAttribute("Id");
            OnLoadStart(repeater);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                repeater.DataContext = dataContext;
            }

            // As with the data context, a null template selector keeps whatever selector the
            // repeater already had.
            ITemplateSelector templateSelector = LoadTemplateSelector();
            if (templateSelector != null)
            {
                repeater.TemplateSelector = templateSelector;
            }

            repeater.Width = LoadWidth();
            // Interval, KeepSolid and KeepWithNext each default to the repeater's current value,
            // so missing attributes change nothing.
            repeater.Interval = GetAttribute("Interval", repeater.Interval);
            repeater.KeepSolid = GetAttribute("KeepSolid", repeater.KeepSolid);
            repeater.KeepWithNext = GetAttribute("KeepWithNext", repeater.KeepWithNext);

            PropertyCollection properties = new PropertyCollection();
            // The Binding attribute is split on ';', whereas the Spacings attribute below uses the
            // Split overload without a separator argument. The prefixed call and any Binding
            // children then add to the same collection.
            LoadBinding("Binding", properties, Converter.Split(GetAttribute("Binding"), ';'));
            LoadBinding("Binding", "Binding", properties);

            // Spacings share the same collection as the binding. They are told apart by the
            // "Spacings" name passed first, as in the canvas loader.
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            LoadSpacings("Spacings", "Spacings", properties);

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    // The repeater has its own symbol table, so codes here do not mean the same
                    // elements as the canvas codes above.
                    if (!_repeaterSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _repeaterSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                // Binding children add to the collection started from the
                                // attributes rather than replacing it.
                                case 2:
                                    LoadBinding("Binding", "", properties);
                                    break;
                                case 3:
                                    LoadSpacings("Spacings", "", properties);
                                    break;
                                // AddItemTemplate is called first, so templates are added in
                                // document order. The new template is then filled in place by
                                // LoadRepeaterItemTemplate, which reads on to its own closing tag
                                // before this loop continues.
                                case 4:
                                    LoadRepeaterItemTemplate(repeater.AddItemTemplate());
                                    break;
                                // This follows the same rule as the canvas injector: Callback
                                // first, then the delegate, otherwise nothing. Here the repeater
                                // itself is handed over.
                                case 5:
                                    if (_report.Callback != null)
                                    {
                                        _report.Callback.OnInjector(GetAttribute("Id"), (IElement)repeater);
                                    }
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                    {
                                        _report.Delegates.OnInjectorDelegate.Invoke(GetAttribute("Id"), repeater);
                                    }
                                    break;
                                case 6:
                                    LoadMetadata(repeater, new Metadata());
                                    break;

                            }
                            break;

                        // Only the end tag mapped to 1 in this table ends the repeater. Nested
                        // template end tags are consumed by the template loader.
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }
            // Both values are built after the loop, and each is applied only when not null. An
            // element with no binding or spacings keeps the repeater's current values.
            DataBinding binding = GetBinding("Binding", properties);
            Spacings spacings = GetSpacings("Spacings", properties);

            if (binding != null)
            {
                repeater.Binding = binding;
            }
            if (spacings != null)
            {
                repeater.Spacings = spacings;
            }

            // Skipped on the early return taken when the input ends inside the repeater.
            OnLoadEnd(repeater);
        }

        /// <summary>
        /// Fills one item template. After the KeepSolid and KeepWithNext flags, each known child is
        /// created on the template through its Add method and handed to the matching loader. This
        /// recurses into text, images, groups, grids, canvases, nested repeaters and the other
        /// block loaders. The loop relies on each nested loader returning on that child's closing
        /// tag, so that later nodes are read as this template's own children.
        /// </summary>
        private void LoadRepeaterItemTemplate(IItemTemplate template)
        {
            template.Id = GetAttribute("Id");
            OnLoadStart(template);
            // Both flags default to the template's current values.
            template.KeepSolid = GetAttribute("KeepSolid", template.KeepSolid);
            template.KeepWithNext = GetAttribute("KeepWithNext", template.KeepWithNext);

            // A self-closing template gets no children, and its Id and flags are the only data
            // read.
            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_repeaterItemTemplateSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _repeaterItemTemplateSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    LoadText(template.AddText());
                                    break;
                                // Image and metafile children look up their content by the Source
                                // attribute before creation, because AddImage and AddMetafile take
                                // that content as an argument. The loader then reads the rest of
                                // the element.
                                case 3:
                                    LoadImage(template.AddImage(GetImage(GetAttribute("Source"))));
                                    break;
                                case 4:
                                    LoadGroup(template.AddGroup());
                                    break;
                                case 5:
                                    LoadGrid(template.AddGrid());
                                    break;
                                case 6:
                                    LoadSlot(template.AddSlot());
                                    break;
                                case 7:
                                    LoadList(template.AddList());
                                    break;
                                case 8:
                                    LoadTree(template.AddTree());
                                    break;
                                case 9:
                                    LoadFlow(template.AddFlow());
                                    break;
                                case 10:
                                    LoadSite(template.AddSite());
                                    break;
                                case 11:
                                    LoadCanvas(template.AddCanvas());
                                    break;
                                case 12:
                                    LoadRepeater(template.AddRepeater());
                                    break;
                                case 13:
                                    LoadPageNumber(template.AddPageNumber());
                                    break;
                                // The page reference target comes from the Reference attribute and
                                // is fixed when AddPageReference creates the element.
                                // LoadPageReference reads only the remaining settings.
                                case 14:
                                    LoadPageReference(template.AddPageReference(GetAttribute("Reference")));
                                    break;
                                case 15:
                                    LoadPageBreak(template.AddPageBreak());
                                    break;
                                case 16:
                                    LoadMetafile(template.AddMetafile(GetMetafile(GetAttribute("Source"))));
                                    break;
                                // Frames are created from the FactoryId and ExtensionId attribute
                                // values, read while the reader is still on the frame's start tag.
                                case 17:
                                    LoadFrame(template.AddFrame(GetAttribute("FactoryId"), GetAttribute("ExtensionId")));
                                    break;
                                case 18:
                                    LoadGap(template.AddGap());
                                    break;
                                // This follows the same injector rule as the canvas and repeater,
                                // here passing the template itself.
                                case 19:
                                    if (_report.Callback != null)
                                    {
                                        _report.Callback.OnInjector(GetAttribute("Id"), (IElement)template);
                                    }
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                    {
                                        _report.Delegates.OnInjectorDelegate.Invoke(GetAttribute("Id"), template);
                                    }
                                    break;
                                case 20:
                                    LoadMetadata(template, new Metadata());
                                    break;

                            }
                            break;

                        // Only the template's own end tag, mapped to 1, stops the loop. The
                        // closing tags of children are consumed inside their loaders.
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            OnLoadEnd(template);
        }

        /// <summary>
        /// A page break carries only attributes. Any content inside it is discarded by reading
        /// forward until an end tag named exactly PageBreak, and no symbol table is used.
        /// </summary>
        private void LoadPageBreak(IPageBreak pageBreak)
        {
            pageBreak.Id = GetAttribute("Id");
            OnLoadStart(pageBreak);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                pageBreak.DataContext = dataContext;
            }

            // Range is parsed by name with Enum.Parse, which defaults to All and throws for a name
            // MasterRange lacks.
            pageBreak.Range = (MasterRange)Enum.Parse(typeof(MasterRange), GetAttribute("Range", "All"));

            // Self-closing breaks skip the loop, which would otherwise read on in search of a
            // PageBreak end tag this form does not have.
            if (!_reader.IsEmptyElement)
            {
                // The first Next() call moves off the start tag before the condition is tested, so
                // the start tag itself is never taken for the end.
                do
                {
                    // If the input ends first, the method returns without calling OnLoadEnd.
                    if (!Next()) { return; }
                }
                while (!(_reader.NodeType == XmlNodeType.EndElement && _reader.Name == "PageBreak"));
            }

            OnLoadEnd(pageBreak);
        }

        /// <summary>
        /// Reads a page number: style, template, number format and alignment from attributes,
        /// spacings from attributes and Spacings children, and metadata from a child element.
        /// </summary>
        private void LoadPageNumber(IPageNumber pageNumber)
        {
            pageNumber.Id = GetAttribute("Id");
            OnLoadStart(pageNumber);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                pageNumber.DataContext = dataContext;
            }

            // The style is assigned from LoadStyle without a null check, unlike the data context
            // and spacings, which keep their old values on null.
            pageNumber.Style = LoadStyle(null);

            // Missing attributes give Template "{0}", Format Decimal and Alignment Right. Format
            // and Alignment are parsed by name with Enum.Parse and throw on names their enums
            // lack.
            pageNumber.Template = GetAttribute("Template", "{0}");
            pageNumber.Format = (NumberFormat)Enum.Parse(typeof(NumberFormat), GetAttribute("Format", "Decimal"));
            pageNumber.Alignment = (NumberAlignment)Enum.Parse(typeof(NumberAlignment), GetAttribute("Alignment", "Right"));

            // This is the same three-source spacings pattern as the canvas: split attribute,
            // prefixed call, then children, all into one collection.
            PropertyCollection properties = new PropertyCollection();
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));

            LoadSpacings("Spacings", "Spacings", properties);

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    // Page numbers use their own symbol table, so only Spacings and metadata
                    // children are acted on here.
                    if (!_pageNumberSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _pageNumberSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    LoadSpacings("Spacings", "", properties);
                                    break;
                                case 3:
                                    LoadMetadata(pageNumber, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // Spacings are built after the closing tag and applied only when not null.
            Spacings spacings = GetSpacings("Spacings", properties);
            if (spacings != null)
            {
                pageNumber.Spacings = spacings;
            }

            OnLoadEnd(pageNumber);
        }

        /// <summary>
        /// This mirrors LoadPageNumber step for step with its own symbol table and the same
        /// defaults. The reference target is not read here, because the item template loader passes
        /// it to AddPageReference when creating the object.
        /// </summary>
        private void LoadPageReference(IPageReference pageReference)
        {
            pageReference.Id = GetAttribute("Id");
            OnLoadStart(pageReference);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                pageReference.DataContext = dataContext;
            }

            pageReference.Style = LoadStyle(null);

            // The same defaults as the page number apply: "{0}", Decimal and Right, with
            // Enum.Parse throwing on unknown names.
            pageReference.Template = GetAttribute("Template", "{0}");
            pageReference.Format = (NumberFormat)Enum.Parse(typeof(NumberFormat), GetAttribute("Format", "Decimal"));
            pageReference.Alignment = (NumberAlignment)Enum.Parse(typeof(NumberAlignment), GetAttribute("Alignment", "Right"));

            PropertyCollection properties = new PropertyCollection();
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));

            LoadSpacings("Spacings", "Spacings", properties);

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_pageReferenceSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _pageReferenceSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    LoadSpacings("Spacings", "", properties);
                                    break;
                                case 3:
                                    LoadMetadata(pageReference, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // Spacings gathered from all three sources are applied only when GetSpacings returns
            // non-null.
            Spacings spacings = GetSpacings("Spacings", properties);
            if (spacings != null)
            {
                pageReference.Spacings = spacings;
            }
            OnLoadEnd(pageReference);
        }

        /// <summary>
        /// A gap reads its height, KeepWithNext and CollapseOnBreak from attributes and skips any
        /// content until an end tag named exactly Gap.
        /// </summary>
        private void LoadGap(IGap gap)
        {
            gap.Id = GetAttribute("Id");
            OnLoadStart(gap);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                gap.DataContext = dataContext;
            }

            // The height comes from the same LoadHeight helper the canvas uses.
            gap.Height = LoadHeight();
            gap.KeepWithNext = GetAttribute("KeepWithNext", gap.KeepWithNext);
            // CollapseOnBreak, like KeepWithNext, defaults to the gap's current value.
            gap.CollapseOnBreak = GetAttribute("CollapseOnBreak", gap.CollapseOnBreak);
            if (!_reader.IsEmptyElement)
            {
                // As in the page break, the first Next() moves off the start tag before the end
                // condition is checked. The end of input returns without OnLoadEnd.
                do
                {
                    if (!Next()) { return; }
                }
                while (!(_reader.NodeType == XmlNodeType.EndElement && _reader.Name == "Gap"));
            }

            OnLoadEnd(gap);
        }

        /// <summary>
        /// Reads a positioned text label. Font and brush are collected into one shared collection,
        /// told apart by the name passed first to each loader. They come from the split attributes,
        /// the prefixed calls and child elements, and are built after the closing tag.
        /// </summary>
        private void LoadLabel(ILabel label)
        {
            label.Id = GetAttribute("Id");
            OnLoadStart(label);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                label.DataContext = dataContext;
            }

            // The position and Angle default to 0 when missing.
            label.X = GetAttribute("X", 0F);
            label.Y = GetAttribute("Y", 0F);

            // The text uses the one-argument overload with no default supplied.
            label.Text = GetAttribute("Text");
            label.Angle = GetAttribute("Angle", 0F);

            PropertyCollection properties = new PropertyCollection();
            // Font and brush attribute text use the plain Split overload, while pen text elsewhere
            // in this file is split with the Groups option.
            LoadFont("Font", properties, Converter.Split(GetAttribute("Font")));
            LoadFont("Font", "Font", properties);

            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush")));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_labelSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _labelSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                // Font and Brush children add to the shared collection. Unlike the
                                // canvas, they are not applied until the loop ends, so their
                                // position among the children does not matter.
                                case 2:
                                    LoadFont("Font", "", properties);
                                    break;
                                case 3:
                                    LoadBrush("Brush", "", properties);
                                    break;
                                case 4:
                                    LoadMetadata(label, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // Font and brush are assigned without the null checks used for spacings, so whatever
            // GetFont and GetBrush return replaces the label's values.
            label.Font = GetFont("Font", properties);
            label.Brush = GetBrush("Brush", properties);

            OnLoadEnd(label);
        }

        /// <summary>
        /// Reads a straight line. The endpoints come from X1, Y1, X2 and Y2, each 0 when missing.
        /// The pen is gathered from the Pen attribute and Pen children and built after the closing
        /// tag.
        /// </summary>
        private void LoadLine(ILine line)
        {
            line.Id = GetAttribute("Id");
            OnLoadStart(line);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                line.DataContext = dataContext;
            }

            line.X1 = GetAttribute("X1", 0F);
            line.Y1 = GetAttribute("Y1", 0F);

            line.X2 = GetAttribute("X2", 0F);
            line.Y2 = GetAttribute("Y2", 0F);

            PropertyCollection properties = new PropertyCollection();
            // The Pen attribute is split with the Groups option. Unlike the polygon and later
            // shapes, no prefixed "Pen" call follows here, so the pen comes only from this split
            // attribute and Pen children.
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen"), Converter.SplitOptions.Groups));

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_lineSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _lineSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    // Pen children add to the collection already holding the
                                    // attribute parts.
                                    LoadPen("Pen", "", properties);
                                    break;
                                case 3:
                                    LoadMetadata(line, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // The pen is assigned unconditionally from GetPen once all sources are in.
            line.Pen = GetPen("Pen", properties);

            OnLoadEnd(line);
        }

        /// <summary>
        /// Reads a polyline. Its points come from one attribute, and its pen is handled exactly as
        /// for the line above: the split attribute plus Pen children, with no prefixed call.
        /// </summary>
        private void LoadPolyline(IPolyline polyline)
        {
            polyline.Id = GetAttribute("Id");
            OnLoadStart(polyline);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                polyline.DataContext = dataContext;
            }

            // The whole point list comes from the Points attribute in the PointCollection.Parse
            // format. No child element adds points.
            polyline.Points = PointCollection.Parse(GetAttribute("Points"));

            PropertyCollection properties = new PropertyCollection();
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen"), Converter.SplitOptions.Groups));

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_polylineSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _polylineSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    LoadPen("Pen", "", properties);
                                    break;
                                case 3:
                                    LoadMetadata(polyline, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // The pen is assigned after the closing tag with no null check.
            polyline.Pen = GetPen("Pen", properties);

            OnLoadEnd(polyline);
        }

        /// <summary>
        /// Reads a filled polygon. The points come from the Points attribute, and the pen and brush
        /// share one collection fed by split attributes, prefixed calls and child elements.
        /// </summary>
        private void LoadPolygon(IPolygon polygon)
        {
            polygon.Id = GetAttribute("Id");
            OnLoadStart(polygon);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                polygon.DataContext = dataContext;
            }

            polygon.Points = PointCollection.Parse(GetAttribute("Points"));

            PropertyCollection properties = new PropertyCollection();
            // The pen text is split with the Groups option and the brush text with the plain
            // overload, as elsewhere in this file.
            LoadPen("Pen", properties, Converter.Split(GetAttribute("Pen"), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", properties);

            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush")));
            LoadBrush("Brush", "Brush", properties);

            if (!_reader.IsEmptyElement)
            {
                bool readNext = true;
                while (readNext)
                {
                    if (!Next()) { return; }
                    if (!_polygonSymbols.ContainsKey(_reader.Name)) { continue; }
                    short symbol = _polygonSymbols[_reader.Name];

                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                // Pen and Brush children may appear in any order, because both are
                                // built only after the loop.
                                case 2:
                                    LoadPen("Pen", "", properties);
                                    break;
                                case 3:
                                    LoadBrush("Brush", "", properties);
                                    break;
                                case 4:
                                    LoadMetadata(polygon, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            if (symbol == 1) { readNext = false; }
                            break;
                    }
                }
            }

            // The pen and brush are both assigned unconditionally from the shared collection.
            polygon.Pen = GetPen("Pen", properties);
            polygon.Brush = GetBrush("Brush", properties);

            OnLoadEnd(polygon);
        }

        /// <summary>
        /// Loading the rectangle from XML
        /// </summary>
        /// <param name="rectangle">IRectangle</param>
        private void LoadRectangle(IRectangle rectangle)
        {
            // The Id is set before OnLoadStart, following the same order as every other loader
            // here.
            rectangle.Id = GetAttribute("Id");
            OnLoadStart(rectangle);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                rectangle.DataContext = dataContext;
            }

            // The geometry, Radius and Angle each default to 0 when the attribute is missing.
            rectangle.X = GetAttribute("X", 0.0f);
            rectangle.Y = GetAttribute("Y", 0.0f);
            rectangle.Width = GetAttribute("Width", 0.0f);
            rectangle.Height = GetAttribute("Height", 0.0f);
            rectangle.Radius = GetAttribute("Radius", 0.0f);
            rectangle.Angle = GetAttribute("Angle", 0.0f);

            // One collection serves both the pen and the brush, keyed by the name passed first to
            // each loader.
            PropertyCollection Properties = new PropertyCollection();

            // The (string)null cast selects the string-typed GetAttribute overload, so the default
            // passed on to Split is a string-typed null.
            LoadPen("Pen", Properties, Converter.Split(GetAttribute("Pen", (string)null), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", Properties);

            LoadBrush("Brush", Properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", Properties);

            // This is the same child loop as the loaders above, written with nested ifs. Unknown
            // names are skipped, and the end of input returns without assigning the pen or brush
            // and without OnLoadEnd.
            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    if (Next())
                    {
                        if (_rectangleSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    switch (_rectangleSymbols[_reader.Name])
                                    {
                                        case 2: //Pen
                                            LoadPen("Pen", string.Empty, Properties);
                                            break;

                                        case 3: //Brush
                                            LoadBrush("Brush", string.Empty, Properties);
                                            break;
                                    }
                                    break;

                                // Only the end tag mapped to 1 clears Loop. End tags of Pen or
                                // Brush children are ignored.
                                case XmlNodeType.EndElement:
                                    switch (_rectangleSymbols[_reader.Name])
                                    {
                                        case 1: //Rectangle
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // The pen and brush are built only now, so both attribute and child sources
            // contribute, and they are assigned without null checks.
            rectangle.Pen = GetPen("Pen", Properties);
            rectangle.Brush = GetBrush("Brush", Properties);

            OnLoadEnd(rectangle);
        }

        /// <summary>
        /// Loading the ellipse from XML
        /// </summary>
        /// <param name="ellipse">IEllipse</param>
        private void LoadEllipse(IEllipse ellipse)
        {
            // Reads an ellipse in the same way as the rectangle, but with no Radius.
            ellipse.Id = GetAttribute("Id");
            OnLoadStart(ellipse);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                ellipse.DataContext = dataContext;
            }

            // The bounding box and Angle each default to 0.
            ellipse.X = GetAttribute("X", 0.0f);
            ellipse.Y = GetAttribute("Y", 0.0f);
            ellipse.Width = GetAttribute("Width", 0.0f);
            ellipse.Height = GetAttribute("Height", 0.0f);
            ellipse.Angle = GetAttribute("Angle", 0.0f);

            PropertyCollection Properties = new PropertyCollection();

            // Pen and brush collection follows the rectangle pattern exactly: split attributes,
            // prefixed calls, then children.
            LoadPen("Pen", Properties, Converter.Split(GetAttribute("Pen", (string)null), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", Properties);

            LoadBrush("Brush", Properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", Properties);

            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    if (Next())
                    {
                        if (_ellipseSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    switch (_ellipseSymbols[_reader.Name])
                                    {
                                        case 2: //Pen
                                            LoadPen("Pen", string.Empty, Properties);
                                            break;

                                        case 3: //Brush
                                            LoadBrush("Brush", string.Empty, Properties);
                                            break;
                                    }
                                    break;

                                case XmlNodeType.EndElement:
                                    // Only the end tag mapped to 1 in the ellipse table ends the
                                    // loop.
                                    switch (_ellipseSymbols[_reader.Name])
                                    {
                                        case 1: //Ellipse
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // Both values are assigned after the closing tag without null checks.
            ellipse.Pen = GetPen("Pen", Properties);
            ellipse.Brush = GetBrush("Brush", Properties);

            OnLoadEnd(ellipse);
        }

        /// <summary>
        /// Loading the arc from XML
        /// </summary>
        /// <param name="arc">IArc</param>
        private void LoadArc(IArc arc)
        {
            // Reads an arc. Only a pen is collected here, and no Brush loader is called.
            arc.Id = GetAttribute("Id");
            OnLoadStart(arc);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                arc.DataContext = dataContext;
            }

            // The bounding box, StartAngle, EndAngle and Angle all default to 0.
            arc.X = GetAttribute("X", 0.0f);
            arc.Y = GetAttribute("Y", 0.0f);
            arc.Width = GetAttribute("Width", 0.0f);
            arc.Height = GetAttribute("Height", 0.0f);
            arc.StartAngle = GetAttribute("StartAngle", 0.0f);
            arc.EndAngle = GetAttribute("EndAngle", 0.0f);
            arc.Angle = GetAttribute("Angle", 0.0f);

            PropertyCollection Properties = new PropertyCollection();

            // The Pen attribute is split with the Groups option, and then the prefixed call adds
            // to the same collection.
            LoadPen("Pen", Properties, Converter.Split(GetAttribute("Pen", (string)null), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", Properties);

            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    if (Next())
                    {
                        if (_arcSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    // The arc table handles only a Pen child. Any other known code
                                    // is ignored.
                                    switch (_arcSymbols[_reader.Name])
                                    {
                                        case 2: //Pen
                                            LoadPen("Pen", string.Empty, Properties);
                                            break;
                                    }
                                    break;

                                case XmlNodeType.EndElement:
                                    switch (_arcSymbols[_reader.Name])
                                    {
                                        case 1: //Arc
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // The pen is assigned after the closing tag with no null check.
            arc.Pen = GetPen("Pen", Properties);

            OnLoadEnd(arc);
        }

        /// <summary>
        /// Loading the pie from XML
        /// </summary>
        /// <param name="pie">IPie</param>
        private void LoadPie(IPie pie)
        {
            // Reads a pie. It takes the same angle attributes as the arc, plus a brush collected
            // like the rectangle's.
            pie.Id = GetAttribute("Id");
            OnLoadStart(pie);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                pie.DataContext = dataContext;
            }

            // All geometry and angle attributes default to 0 when missing.
            pie.X = GetAttribute("X", 0.0f);
            pie.Y = GetAttribute("Y", 0.0f);
            pie.Width = GetAttribute("Width", 0.0f);
            pie.Height = GetAttribute("Height", 0.0f);
            pie.StartAngle = GetAttribute("StartAngle", 0.0f);
            pie.EndAngle = GetAttribute("EndAngle", 0.0f);
            pie.Angle = GetAttribute("Angle", 0.0f);

            PropertyCollection Properties = new PropertyCollection();

            // The pen and brush share one collection, fed from the split attributes and the
            // prefixed calls before any child is read.
            LoadPen("Pen", Properties, Converter.Split(GetAttribute("Pen", (string)null), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", Properties);

            LoadBrush("Brush", Properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", Properties);

            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    if (Next())
                    {
                        if (_pieSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    switch (_pieSymbols[_reader.Name])
                                    {
                                        case 2: //Pen
                                            LoadPen("Pen", string.Empty, Properties);
                                            break;

                                        case 3: //Brush
                                            LoadBrush("Brush", string.Empty, Properties);
                                            break;
                                    }
                                    break;

                                case XmlNodeType.EndElement:
                                    switch (_pieSymbols[_reader.Name])
                                    {
                                        case 1: //Pie
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // The pen and brush are built from everything collected and assigned without null
            // checks.
            pie.Pen = GetPen("Pen", Properties);
            pie.Brush = GetBrush("Brush", Properties);

            OnLoadEnd(pie);
        }

        /// <summary>
        /// Loading the path from XML
        /// </summary>
        /// <param name="path">IPath</param>
        private void LoadPath(IPath path)
        {
            // Reads a path, which has no position attributes. Its geometry comes entirely from
            // MoveTo, LineTo, CurveTo and ClosePath children, applied to the path as soon as each
            // is read. The pen and brush are built only after the closing tag.
            path.Id = GetAttribute("Id");
            OnLoadStart(path);

            IDataContext dataContext = LoadDataContext();
            if (dataContext != null)
            {
                path.DataContext = dataContext;
            }

            // The pen and brush share this collection, while the geometry goes straight into the
            // path object.
            PropertyCollection Properties = new PropertyCollection();

            LoadPen("Pen", Properties, Converter.Split(GetAttribute("Pen", (string)null), Converter.SplitOptions.Groups));
            LoadPen("Pen", "Pen", Properties);

            LoadBrush("Brush", Properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", Properties);

            if (!_reader.IsEmptyElement)
            {
                bool Loop = true;

                while (Loop)
                {
                    if (Next())
                    {
                        if (_pathSymbols.ContainsKey(_reader.Name))
                        {
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    switch (_pathSymbols[_reader.Name])
                                    {
                                        case 2: //Pen
                                            LoadPen("Pen", string.Empty, Properties);
                                            break;

                                        case 3: //Brush
                                            LoadBrush("Brush", string.Empty, Properties);
                                            break;

                                        // Each figure command reaches the path in document order.
                                        // For example, MoveTo (0, 0), LineTo (10, 0), LineTo (10,
                                        // 10) and then ClosePath call the path in exactly that
                                        // sequence, and reordering the children changes the calls
                                        // made.
                                        case 4: //MoveTo
                                            float MoveToX = GetAttribute("X", 0.0f);
                                            float MoveToY = GetAttribute("Y", 0.0f);
                                            path.MoveTo(MoveToX, MoveToY);
                                            break;

                                        case 5: //LineTo
                                            float LineToX = GetAttribute("X", 0.0f);
                                            float LineToY = GetAttribute("Y", 0.0f);
                                            path.LineTo(LineToX, LineToY);
                                            break;

                                        // The three CurveTo points come from X1 to Y3, each 0 when
                                        // missing.
                                        case 6: //CurveTo
                                            float CurveToX1 = GetAttribute("X1", 0.0f);
                                            float CurveToY1 = GetAttribute("Y1", 0.0f);
                                            float CurveToX2 = GetAttribute("X2", 0.0f);
                                            float CurveToY2 = GetAttribute("Y2", 0.0f);
                                            float CurveToX3 = GetAttribute("X3", 0.0f);
                                            float CurveToY3 = GetAttribute("Y3", 0.0f);
                                            path.CurveTo(CurveToX1, CurveToY1, CurveToX2, CurveToY2, CurveToX3, CurveToY3);
                                            break;

                                        case 7: //ClosePath
                                            path.ClosePath();
                                            break;
                                    }
                                    break;

                                case XmlNodeType.EndElement:
                                    // Only the end tag mapped to 1 ends the loop. End tags of
                                    // figure commands are ignored.
                                    switch (_pathSymbols[_reader.Name])
                                    {
                                        case 1: //Path
                                            Loop = false;
                                            break;
                                    }
                                    break;
                            }
                        }
                    }
                    else return;
                }
            }

            // The pen and brush are assigned after all figure commands have been applied, and
            // without null checks.
            path.Pen = GetPen("Pen", Properties);
            path.Brush = GetBrush("Brush", Properties);

            // This is reached only when the closing tag was found. An early end of input leaves
            // the path with its figure commands but without its pen, brush or end hook.
            OnLoadEnd(path);
        }

        #endregion
    }
}
