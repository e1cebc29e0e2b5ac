/*
 * Loads header, footer, watermark and decoration sections and rich text paragraphs from the XML
 * stream held in _reader. The four section loaders follow one pattern: set the Id, call
 * OnLoadStart, apply the data context and attributes, then walk the child nodes. Each child name
 * is mapped through a per-section symbol table to an Add call on the section, and the new item is
 * handed to the matching Load method. A section's loop ends at its own closing tag, code 1.
 * LoadText gathers paragraph settings into a PropertyCollection from compact attributes, dotted
 * attributes and child elements, and the drop cap and leader helpers fill and read that collection
 * once content is read.
 */
using System;
using System.Xml;

using Obmevel.Report;
using Obmevel.Report.Data;
using Obmevel.Report.IO;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Utils;

namespace Obmevel.Report.IO
{
    internal partial class Reader
    {
        /// <summary>
        /// Reads one header element and its content, adding each recognised child to the header in
        /// document order.
        /// </summary>
        private void LoadHeader(IHeader header)
        {
            // The Id is set before OnLoadStart so that handlers already see it.
            header.Id = GetAttribute("Id", (String)null);
            // OnLoadStart runs after the Id is set but before the data context, Repeat and Height
            // are read. Anything it does with the header therefore sees only the Id at this point,
            // and the other attributes are applied afterwards.
            OnLoadStart(header);
            // A null context leaves any context the header already has.
            IDataContext ctx = LoadDataContext();
            if (ctx != null)
                header.DataContext = ctx;
            // A missing attribute keeps the current Repeat value as the default.
            header.Repeat = GetAttribute("Repeat", header.Repeat);
            // Unlike Repeat, Height is not defaulted to the header's current value. LoadHeight is
            // given null as its fallback, and whatever it returns is assigned unconditionally.
            header.Height = LoadHeight(null);
            // A self-closing header has no children. The attributes above are still applied, but
            // the method returns before reaching OnLoadEnd.
            if (_reader.IsEmptyElement)
                return;

            // The loop reads one node per pass through Next. It runs until the header's own
            // closing tag clears this flag or the input ends.
            Boolean more = true;
            while (more)
            {
                // When input ends before the closing tag, this returns without calling OnLoadEnd.
                if (!Next())
                    return;
                // Names missing from the header table are skipped, including unknown elements and
                // their closing tags.
                if (_headerSymbols.ContainsKey(_reader.Name))
                {
                    // Each recognised name maps to a small code. Code 1 stands for the header
                    // element itself and only matters for closing tags, while codes 2 to 27 select
                    // which child to create.
                    Int16 symbol = _headerSymbols[_reader.Name];
                    // Both opening and closing tags of recognised names reach this switch. Other
                    // node kinds with a recognised name fall through without effect.
                    switch (_reader.NodeType)
                    {
                        // For an opening tag the child is first created on the header, then handed
                        // to its Load method while the reader is still positioned on that child
                        // element.
                        case XmlNodeType.Element:
                            // Codes without a case here, including 1, leave an opening tag
                            // unhandled. A nested element that carries the header's own name is
                            // therefore skipped.
                            switch (symbol)
                            {
                                case 2:
                                    // Positioned items read Left, Top and Angle from the child
                                    // element's attributes, each defaulting to 0.
                                    LoadText(header.AddText(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 3:
                                    // The Source attribute is resolved into an image by GetImage
                                    // before the item is added, and a missing Source passes null
                                    // to GetImage. Position and angle follow, each defaulting to
                                    // 0.
                                    LoadImage(header.AddImage(GetImage(GetAttribute("Source", (String)null)),
                                                              GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                // Cases 4 to 13 share the shape of the text case: the item is
                                // added at the child's Left, Top and Angle, and the new item is
                                // then filled by its own Load method.
                                case 4:
                                    LoadGroup(header.AddGroup(GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 5:
                                    LoadGrid(header.AddGrid(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 6:
                                    LoadSlot(header.AddSlot(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 7:
                                    LoadList(header.AddList(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 8:
                                    LoadTree(header.AddTree(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 9:
                                    LoadFlow(header.AddFlow(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 10:
                                    LoadSite(header.AddSite(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 11:
                                    LoadCanvas(header.AddCanvas(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 12:
                                    LoadRepeater(header.AddRepeater(GetAttribute("Left", 0f),
                                                                    GetAttribute("Top", 0f),
                                                                    GetAttribute("Angle", 0f)));
                                    break;
                                case 13:
                                    LoadPageNumber(header.AddPageNumber(GetAttribute("Left", 0f),
                                                                        GetAttribute("Top", 0f),
                                                                        GetAttribute("Angle", 0f)));
                                    break;
                                case 14:
                                    // Reference is passed first and may be null when the attribute
                                    // is missing.
                                    LoadPageReference(header.AddPageReference(GetAttribute("Reference", (String)null),
                                                                              GetAttribute("Left", 0f),
                                                                              GetAttribute("Top", 0f),
                                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 15:
                                    // Shapes are added without a position; the Load method for
                                    // each shape reads its own attributes.
                                    LoadLabel(header.Shapes.AddLabel());
                                    break;
                                case 16:
                                    LoadLine(header.Shapes.AddLine());
                                    break;
                                case 17:
                                    LoadPolyline(header.Shapes.AddPolyline());
                                    break;
                                case 18:
                                    LoadPolygon(header.Shapes.AddPolygon());
                                    break;
                                case 19:
                                    LoadRectangle(header.Shapes.AddRectangle());
                                    break;
                                case 20:
                                    LoadEllipse(header.Shapes.AddEllipse());
                                    break;
                                case 21:
                                    LoadArc(header.Shapes.AddArc());
                                    break;
                                case 22:
                                    LoadPie(header.Shapes.AddPie());
                                    break;
                                case 23:
                                    LoadPath(header.Shapes.AddPath());
                                    break;
                                case 24:
                                    // Like images, a metafile is resolved from its Source
                                    // attribute, here by GetMetafile, before it is added. The
                                    // resolved value is the first argument to AddMetafile.
                                    LoadMetafile(header.AddMetafile(GetMetafile(GetAttribute("Source", (String)null)),
                                                                    GetAttribute("Left", 0f),
                                                                    GetAttribute("Top", 0f),
                                                                    GetAttribute("Angle", 0f)));
                                    break;
                                case 25:
                                    // Frames also take FactoryId and ExtensionId ahead of the
                                    // position values. Each one is null when its attribute is
                                    // absent.
                                    LoadFrame(header.AddFrame(GetAttribute("FactoryId", (String)null),
                                                              GetAttribute("ExtensionId", (String)null),
                                                              GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                // The Id given to the injector is the injector element's own Id
                                // attribute, read at call time, and the header itself is passed as
                                // the second argument.
                                case 26:
                                    // The callback takes precedence over the delegate. When
                                    // neither is set, the injector element is ignored.
                                    if (_report.Callback != null)
                                        _report.Callback.OnInjector(GetAttribute("Id", (String)null), header);
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                        _report.Delegates.OnInjectorDelegate(GetAttribute("Id", (String)null), header);
                                    break;
                                case 27:
                                    // Each metadata element gets a fresh Metadata object, which
                                    // LoadMetadata receives together with the header.
                                    LoadMetadata(header, new Metadata());
                                    break;
                            }
                            // This break only leaves the node-type switch. The while loop then
                            // goes on to read the next node.
                            break;
                        case XmlNodeType.EndElement:
                            // Only the header's own closing tag ends the loop.
                            if (symbol == 1)
                                more = false;
                            break;
                    }
                }
            }

            // This call is reached only after the header's closing tag, and it pairs with the
            // OnLoadStart call made at the top.
            OnLoadEnd(header);
        }

        /// <summary>
        /// Reads one footer in the same way as LoadHeader. The symbols come from the footer table.
        /// </summary>
        private void LoadFooter(IFooter footer)
        {
            // The steps run in the same order as in LoadHeader. The Id is set first, so
            // OnLoadStart sees it and nothing else.
            footer.Id = GetAttribute("Id", (String)null);
            OnLoadStart(footer);
            // A null context keeps any context the footer already has, and a missing Repeat
            // attribute keeps the footer's current value.
            IDataContext ctx = LoadDataContext();
            if (ctx != null)
                footer.DataContext = ctx;
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);
            // Height is read before the empty check, so a self-closing footer still gets it.
            footer.Height = LoadHeight(null);
            // A self-closing footer returns here after its attributes and Height are applied, so
            // OnLoadEnd is not called for it.
            if (_reader.IsEmptyElement)
                return;

            Boolean more = true;
            while (more)
            {
                // When input ends before the footer's closing tag, the method returns early and
                // OnLoadEnd is skipped in that case as well.
                if (!Next())
                    return;
                // Footer children are looked up in _footerSymbols. The switch below gives codes 2
                // to 27 the same meaning as in LoadHeader, but every item is added to the footer.
                if (_footerSymbols.ContainsKey(_reader.Name))
                {
                    Int16 symbol = _footerSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                // Positioned items read Left, Top and Angle from the child
                                // element, each defaulting to 0.
                                case 2:
                                    LoadText(footer.AddText(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 3:
                                    LoadImage(footer.AddImage(GetImage(GetAttribute("Source", (String)null)),
                                                              GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 4:
                                    LoadGroup(footer.AddGroup(GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 5:
                                    LoadGrid(footer.AddGrid(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 6:
                                    LoadSlot(footer.AddSlot(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 7:
                                    LoadList(footer.AddList(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 8:
                                    LoadTree(footer.AddTree(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 9:
                                    LoadFlow(footer.AddFlow(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 10:
                                    LoadSite(footer.AddSite(GetAttribute("Left", 0f),
                                                            GetAttribute("Top", 0f),
                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 11:
                                    LoadCanvas(footer.AddCanvas(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 12:
                                    LoadRepeater(footer.AddRepeater(GetAttribute("Left", 0f),
                                                                    GetAttribute("Top", 0f),
                                                                    GetAttribute("Angle", 0f)));
                                    break;
                                case 13:
                                    LoadPageNumber(footer.AddPageNumber(GetAttribute("Left", 0f),
                                                                        GetAttribute("Top", 0f),
                                                                        GetAttribute("Angle", 0f)));
                                    break;
                                case 14:
                                    // As for headers, Reference comes before the position values
                                    // and is null when the attribute is missing.
                                    LoadPageReference(footer.AddPageReference(GetAttribute("Reference", (String)null),
                                                                              GetAttribute("Left", 0f),
                                                                              GetAttribute("Top", 0f),
                                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 15:
                                    // Shape codes 15 to 23 add to the footer's Shapes collection
                                    // without position arguments. Each shape's Load method then
                                    // fills the shape.
                                    LoadLabel(footer.Shapes.AddLabel());
                                    break;
                                case 16:
                                    LoadLine(footer.Shapes.AddLine());
                                    break;
                                case 17:
                                    LoadPolyline(footer.Shapes.AddPolyline());
                                    break;
                                case 18:
                                    LoadPolygon(footer.Shapes.AddPolygon());
                                    break;
                                case 19:
                                    LoadRectangle(footer.Shapes.AddRectangle());
                                    break;
                                case 20:
                                    LoadEllipse(footer.Shapes.AddEllipse());
                                    break;
                                case 21:
                                    LoadArc(footer.Shapes.AddArc());
                                    break;
                                case 22:
                                    LoadPie(footer.Shapes.AddPie());
                                    break;
                                case 23:
                                    LoadPath(footer.Shapes.AddPath());
                                    break;
                                case 24:
                                    LoadMetafile(footer.AddMetafile(GetMetafile(GetAttribute("Source", (String)null)),
                                                             GetAttribute("Left", 0f),
                                                             GetAttribute("Top", 0f),
                                                             GetAttribute("Angle", 0f)));
                                    break;
                                case 25:
                                    LoadFrame(footer.AddFrame(GetAttribute("FactoryId", (String)null),
                                                              GetAttribute("ExtensionId", (String)null),
                                                              GetAttribute("Left", 0f),
                                                              GetAttribute("Top", 0f),
                                                              GetAttribute("Angle", 0f)));
                                    break;
                                case 26:
                                    // The callback takes precedence over the delegate; with
                                    // neither set, nothing is injected.
                                    if (_report.Callback != null)
                                        _report.Callback.OnInjector(GetAttribute("Id", (String)null), footer);
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                        _report.Delegates.OnInjectorDelegate(GetAttribute("Id", (String)null), footer);
                                    break;
                                case 27:
                                    // Metadata is loaded into a new Metadata instance with the
                                    // footer as its owner argument.
                                    LoadMetadata(footer, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Code 1 is the footer's own closing tag. Closing tags of other
                            // recognised names are passed over and the loop continues.
                            if (symbol == 1)
                                more = false;
                            break;
                    }
                }
            }

            // OnLoadEnd runs only when the loop ended through the footer's closing tag.
            OnLoadEnd(footer);
        }

        /// <summary>
        /// Reads one watermark like a header, but a watermark has no Height attribute.
        /// </summary>
        private void LoadWatermark(IWatermark watermark)
        {
            // The Id is assigned before OnLoadStart, in the same order as for headers and footers.
            watermark.Id = GetAttribute("Id", (String)null);
            OnLoadStart(watermark);
            IDataContext ctx = LoadDataContext();
            if (ctx != null)
                watermark.DataContext = ctx;
            // Repeat falls back to the watermark's current value when the attribute is absent.
            // After this the method goes straight to the empty-element check.
            watermark.Repeat = GetAttribute("Repeat", watermark.Repeat);
            // A self-closing watermark returns here without OnLoadEnd.
            if (_reader.IsEmptyElement)
                return;

            // The loop ends either through the watermark's closing tag, code 1, or by returning
            // when input ends.
            Boolean more = true;
            while (more)
            {
                if (!Next())
                    return;
                // Names are looked up in _watermarkSymbols. Codes 2 to 27 create the same kinds of
                // child as for headers, here added to the watermark.
                if (_watermarkSymbols.ContainsKey(_reader.Name))
                {
                    Int16 symbol = _watermarkSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    // The text item is placed at the child's Left, Top and Angle,
                                    // defaulting to 0, and then filled by LoadText.
                                    LoadText(watermark.AddText(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 3:
                                    LoadImage(watermark.AddImage(GetImage(GetAttribute("Source", (String)null)),
                                                                 GetAttribute("Left", 0f),
                                                                 GetAttribute("Top", 0f),
                                                                 GetAttribute("Angle", 0f)));
                                    break;
                                case 4:
                                    LoadGroup(watermark.AddGroup(GetAttribute("Left", 0f),
                                                                 GetAttribute("Top", 0f),
                                                                 GetAttribute("Angle", 0f)));
                                    break;
                                case 5:
                                    LoadGrid(watermark.AddGrid(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 6:
                                    LoadSlot(watermark.AddSlot(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 7:
                                    LoadList(watermark.AddList(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 8:
                                    LoadTree(watermark.AddTree(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 9:
                                    LoadFlow(watermark.AddFlow(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 10:
                                    LoadSite(watermark.AddSite(GetAttribute("Left", 0f),
                                                               GetAttribute("Top", 0f),
                                                               GetAttribute("Angle", 0f)));
                                    break;
                                case 11:
                                    LoadCanvas(watermark.AddCanvas(GetAttribute("Left", 0f),
                                                                   GetAttribute("Top", 0f),
                                                                   GetAttribute("Angle", 0f)));
                                    break;
                                case 12:
                                    LoadRepeater(watermark.AddRepeater(GetAttribute("Left", 0f),
                                                                       GetAttribute("Top", 0f),
                                                                       GetAttribute("Angle", 0f)));
                                    break;
                                case 13:
                                    LoadPageNumber(watermark.AddPageNumber(GetAttribute("Left", 0f),
                                                                           GetAttribute("Top", 0f),
                                                                           GetAttribute("Angle", 0f)));
                                    break;
                                case 14:
                                    LoadPageReference(watermark.AddPageReference(GetAttribute("Reference", (String)null),
                                                                                 GetAttribute("Left", 0f),
                                                                                 GetAttribute("Top", 0f),
                                                                                 GetAttribute("Angle", 0f)));
                                    break;
                                case 15:
                                    // Shapes go into the watermark's Shapes collection, and each
                                    // shape's Load method reads its own attributes.
                                    LoadLabel(watermark.Shapes.AddLabel());
                                    break;
                                case 16:
                                    LoadLine(watermark.Shapes.AddLine());
                                    break;
                                case 17:
                                    LoadPolyline(watermark.Shapes.AddPolyline());
                                    break;
                                case 18:
                                    LoadPolygon(watermark.Shapes.AddPolygon());
                                    break;
                                case 19:
                                    LoadRectangle(watermark.Shapes.AddRectangle());
                                    break;
                                case 20:
                                    LoadEllipse(watermark.Shapes.AddEllipse());
                                    break;
                                case 21:
                                    LoadArc(watermark.Shapes.AddArc());
                                    break;
                                case 22:
                                    LoadPie(watermark.Shapes.AddPie());
                                    break;
                                case 23:
                                    LoadPath(watermark.Shapes.AddPath());
                                    break;
                                case 24:
                                    LoadMetafile(watermark.AddMetafile(GetMetafile(GetAttribute("Source", (String)null)),
                                                                       GetAttribute("Left", 0f),
                                                                       GetAttribute("Top", 0f),
                                                                       GetAttribute("Angle", 0f)));
                                    break;
                                case 25:
                                    LoadFrame(watermark.AddFrame(GetAttribute("FactoryId", (String)null),
                                                                 GetAttribute("ExtensionId", (String)null),
                                                                 GetAttribute("Left", 0f),
                                                                 GetAttribute("Top", 0f),
                                                                 GetAttribute("Angle", 0f)));
                                    break;
                                case 26:
                                    // The callback takes precedence over the delegate; with
                                    // neither set, nothing is injected.
                                    if (_report.Callback != null)
                                        _report.Callback.OnInjector(GetAttribute("Id", (String)null), watermark);
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                        _report.Delegates.OnInjectorDelegate(GetAttribute("Id", (String)null), watermark);
                                    break;
                                case 27:
                                    LoadMetadata(watermark, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the watermark's own closing tag stops the loop. Other
                            // recognised closing tags are ignored.
                            if (symbol == 1)
                                more = false;
                            break;
                    }
                }
            }

            // This call is skipped for a self-closing watermark and when input ends early.
            OnLoadEnd(watermark);
        }

        /// <summary>
        /// Reads one decoration like a watermark, with no Height attribute.
        /// </summary>
        private void LoadDecoration(IDecoration decoration)
        {
            // Decorations follow the same opening sequence: Id, then OnLoadStart, then data
            // context and Repeat.
            decoration.Id = GetAttribute("Id", (String)null);
            OnLoadStart(decoration);
            IDataContext ctx = LoadDataContext();
            if (ctx != null)
                decoration.DataContext = ctx;
            // A missing Repeat attribute keeps the decoration's current value. No Height is read.
            decoration.Repeat = GetAttribute("Repeat", decoration.Repeat);
            // A self-closing decoration returns here without OnLoadEnd.
            if (_reader.IsEmptyElement)
                return;

            Boolean more = true;
            while (more)
            {
                if (!Next())
                    return;
                // Names are resolved through _decorationSymbols, and unlisted names are skipped
                // together with their closing tags.
                if (_decorationSymbols.ContainsKey(_reader.Name))
                {
                    Int16 symbol = _decorationSymbols[_reader.Name];
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch (symbol)
                            {
                                case 2:
                                    // As in the other section loaders, each positioned child
                                    // defaults Left, Top and Angle to 0 when those attributes are
                                    // missing.
                                    LoadText(decoration.AddText(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 3:
                                    LoadImage(decoration.AddImage(GetImage(GetAttribute("Source", (String)null)),
                                                                  GetAttribute("Left", 0f),
                                                                  GetAttribute("Top", 0f),
                                                                  GetAttribute("Angle", 0f)));
                                    break;
                                case 4:
                                    LoadGroup(decoration.AddGroup(GetAttribute("Left", 0f),
                                                                  GetAttribute("Top", 0f),
                                                                  GetAttribute("Angle", 0f)));
                                    break;
                                case 5:
                                    LoadGrid(decoration.AddGrid(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 6:
                                    LoadSlot(decoration.AddSlot(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 7:
                                    LoadList(decoration.AddList(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 8:
                                    LoadTree(decoration.AddTree(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 9:
                                    LoadFlow(decoration.AddFlow(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 10:
                                    LoadSite(decoration.AddSite(GetAttribute("Left", 0f),
                                                                GetAttribute("Top", 0f),
                                                                GetAttribute("Angle", 0f)));
                                    break;
                                case 11:
                                    LoadCanvas(decoration.AddCanvas(GetAttribute("Left", 0f),
                                                                    GetAttribute("Top", 0f),
                                                                    GetAttribute("Angle", 0f)));
                                    break;
                                case 12:
                                    LoadRepeater(decoration.AddRepeater(GetAttribute("Left", 0f),
                                                                        GetAttribute("Top", 0f),
                                                                        GetAttribute("Angle", 0f)));
                                    break;
                                case 13:
                                    LoadPageNumber(decoration.AddPageNumber(GetAttribute("Left", 0f),
                                                                            GetAttribute("Top", 0f),
                                                                            GetAttribute("Angle", 0f)));
                                    break;
                                case 14:
                                    LoadPageReference(decoration.AddPageReference(GetAttribute("Reference", (String)null),
                                                                                  GetAttribute("Left", 0f),
                                                                                  GetAttribute("Top", 0f),
                                                                                  GetAttribute("Angle", 0f)));
                                    break;
                                case 15:
                                    // Shape codes add to decoration.Shapes rather than to the
                                    // decoration directly.
                                    LoadLabel(decoration.Shapes.AddLabel());
                                    break;
                                case 16:
                                    LoadLine(decoration.Shapes.AddLine());
                                    break;
                                case 17:
                                    LoadPolyline(decoration.Shapes.AddPolyline());
                                    break;
                                case 18:
                                    LoadPolygon(decoration.Shapes.AddPolygon());
                                    break;
                                case 19:
                                    LoadRectangle(decoration.Shapes.AddRectangle());
                                    break;
                                case 20:
                                    LoadEllipse(decoration.Shapes.AddEllipse());
                                    break;
                                case 21:
                                    LoadArc(decoration.Shapes.AddArc());
                                    break;
                                case 22:
                                    LoadPie(decoration.Shapes.AddPie());
                                    break;
                                case 23:
                                    LoadPath(decoration.Shapes.AddPath());
                                    break;
                                case 24:
                                    LoadMetafile(decoration.AddMetafile(GetMetafile(GetAttribute("Source", (String)null)),
                                                                        GetAttribute("Left", 0f),
                                                                        GetAttribute("Top", 0f),
                                                                        GetAttribute("Angle", 0f)));
                                    break;
                                case 25:
                                    LoadFrame(decoration.AddFrame(GetAttribute("FactoryId", (String)null),
                                                                  GetAttribute("ExtensionId", (String)null),
                                                                  GetAttribute("Left", 0f),
                                                                  GetAttribute("Top", 0f),
                                                                  GetAttribute("Angle", 0f)));
                                    break;
                                case 26:
                                    // The callback takes precedence over the delegate; with
                                    // neither set, nothing is injected.
                                    if (_report.Callback != null)
                                        _report.Callback.OnInjector(GetAttribute("Id", (String)null), decoration);
                                    else if (_report.Delegates.OnInjectorDelegate != null)
                                        _report.Delegates.OnInjectorDelegate(GetAttribute("Id", (String)null), decoration);
                                    break;
                                case 27:
                                    // A new Metadata object is created per metadata element and
                                    // filled by LoadMetadata.
                                    LoadMetadata(decoration, new Metadata());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Code 1 marks the decoration's closing tag, which ends the loop.
                            if (symbol == 1)
                                more = false;
                            break;
                    }
                }
            }

            // OnLoadEnd runs only after a complete, non-empty decoration element.
            OnLoadEnd(decoration);
        }

        /// <summary>
        /// Reads one rich text paragraph. Its settings come from three layers: compact attributes,
        /// dotted attributes and child elements, in that order, so a later layer overwrites a key
        /// an earlier one set. Inline text and inline elements are then appended to the content in
        /// document order.
        /// </summary>
        private void LoadText(IText text)
        {
            // The Id is set before OnLoadStart, matching the order used by the section loaders.
            text.Id = GetAttribute("Id", (String)null);
            OnLoadStart(text);
            IDataContext ctx = LoadDataContext();
            if (ctx != null)
                text.DataContext = ctx;
            // Style, Hyperlink and Width are each loaded with a null fallback, so their results
            // replace whatever the paragraph held before.
            text.Style = LoadStyle(null);
            text.Hyperlink = LoadLink(null);
            text.Width = LoadWidth(null);
            // Enum.Parse is case-sensitive here and throws for a name that is not a TextFlow
            // member, so a misspelt Flow aborts the load. A missing attribute falls back to LTR.
            text.Flow = (TextFlow)Enum.Parse(typeof(TextFlow), GetAttribute("Flow", TextFlow.LTR.ToString()));
            // Flow must be read before Alignment because the default alignment depends on it. LTR
            // defaults to Left and every other flow defaults to Right. An explicit Alignment
            // attribute wins in both cases.
            if (text.Flow == TextFlow.LTR)
                text.Alignment = (TextAlignment)Enum.Parse(typeof(TextAlignment), GetAttribute("Alignment", TextAlignment.Left.ToString()));
            else
                text.Alignment = (TextAlignment)Enum.Parse(typeof(TextAlignment), GetAttribute("Alignment", TextAlignment.Right.ToString()));
            // Indent, Interval, KeepSolid and KeepWithNext keep their current values when the
            // attribute is missing, unlike Style and Width above.
            text.Indent = GetAttribute("Indent", text.Indent);
            text.Interval = GetAttribute("Interval", text.Interval);
            text.KeepSolid = GetAttribute("KeepSolid", text.KeepSolid);
            text.KeepWithNext = GetAttribute("KeepWithNext", text.KeepWithNext);
            // The Content attribute is appended before any inline text, so it always comes first
            // in the paragraph. A missing attribute passes null to AddContent.
            text.AddContent(GetAttribute("Content", (String)null));
            // This collects binding, spacing, drop cap and leader keys such as "Binding.x" or
            // "DropCap.Char" from every layer. The objects are built from it only after the child
            // elements have been read.
            PropertyCollection pc = new PropertyCollection();
            // This is the compact form: one attribute holding ';'-separated positional values. It
            // is stored first so the dotted attributes on the next line can override single parts
            // of it.
            LoadBinding("Binding", pc, Converter.Split(GetAttribute("Binding", (String)null), ';'));
            // The first argument names the key prefix in the collection and the second names the
            // attribute prefix on the element. Here both are "Binding", so keys from the dotted
            // attributes land where the compact form put its values.
            LoadBinding("Binding", "Binding", pc);
            // Spacings uses Converter.Split's default separator, unlike Binding and DropCap, which
            // split on ';'.
            LoadSpacings("Spacings", pc, Converter.Split(GetAttribute("Spacings", (String)null)));
            // The dotted Spacings attributes are read after the compact list, so one prefixed
            // attribute can replace one value from it.
            LoadSpacings("Spacings", "Spacings", pc);
            // An example of the compact form is DropCap="Q;Initial", which stores Char "Q" and
            // Style "Initial".
            LoadTextDropCap("DropCap", pc, Converter.Split(GetAttribute("DropCap", (String)null), ';'));
            // With a non-empty path this reads the prefixed drop cap attributes of the paragraph
            // element. It does not read any children, which stay for the loop below.
            LoadTextDropCap("DropCap", "DropCap", pc);
            // The compact Leader list is split with Converter.Split's default separator, not ';'.
            // Position 0 is Format and position 1 is Style.
            LoadTextLeader("Leader", pc, Converter.Split(GetAttribute("Leader", (String)null)));
            // Dotted Leader attributes on the paragraph override Format and Style from the compact
            // form and can add a Link.
            LoadTextLeader("Leader", "Leader", pc);
            // A self-closing element has no inline content, and the reader must not advance past
            // it.
            if (!_reader.IsEmptyElement)
            {
                // The buffer collects consecutive text and whitespace until an inline element or
                // the end of the paragraph flushes it as one content run.
                CharBuffer buf = new CharBuffer();
                // All whitespace is kept while inside the paragraph so that spaces between words
                // and inline elements survive. It is switched back to None after the loop, and
                // other readers rely on that.
                _reader.WhitespaceHandling = WhitespaceHandling.All;
                // The flag is cleared only by the paragraph's closing tag, code 1. The EOF check
                // below is the other way out.
                Boolean more = true;
                while (more)
                {
                    // This stops at end of input instead of looping forever when the closing tag
                    // never comes.
                    if (_reader.EOF)
                        break;
                    // Each pass reads one node directly from _reader, so text and whitespace nodes
                    // are seen here as well as elements.
                    _reader.Read();
                    // Node kinds other than text, whitespace, element and end element fall through
                    // without effect.
                    switch (_reader.NodeType)
                    {
                        case XmlNodeType.Text:
                        case XmlNodeType.Whitespace:
                            // Adjacent text and whitespace nodes are concatenated so that they
                            // become one content run rather than several.
                            buf.Add(_reader.Value);
                            break;
                        case XmlNodeType.Element:
                            // Element names that are not in the text symbol table are skipped, but
                            // their text children are still read into the buffer by this loop.
                            if (_textSymbols.ContainsKey(_reader.Name))
                            {
                                // Pending text is flushed before an inline element is handled, so
                                // each run keeps its position relative to that element. Without
                                // this, all text would collect after the inline items.
                                if (buf.Count > 0)
                                {
                                    text.AddContent(buf.ToString(), null, null);
                                    // The buffer is cleared so that the flushed text is not added
                                    // a second time by a later flush.
                                    buf.Clear();
                                }
                                // Codes 2 to 5 only store settings into pc and add no content.
                                // Codes 6 to 21 add inline items to the paragraph at the current
                                // position.
                                switch (_textSymbols[_reader.Name])
                                {
                                    case 2:
                                        // An empty path means the attributes are read from this
                                        // child element itself, not as dotted attributes of the
                                        // paragraph.
                                        LoadBinding("Binding", "", pc);
                                        break;
                                    case 3:
                                        // A Spacings child is read into the same "Spacings" keys.
                                        // Child elements come after the paragraph's attributes, so
                                        // its values override theirs.
                                        LoadSpacings("Spacings", "", pc);
                                        break;
                                    case 4:
                                        // An empty path also lets LoadTextDropCap go on to read
                                        // the DropCap child's own Spacings children.
                                        LoadTextDropCap("DropCap", "", pc);
                                        break;
                                    case 5:
                                        // A Leader child sets Format, Style or Link from its own
                                        // attributes, overriding the paragraph-level forms.
                                        LoadTextLeader("Leader", "", pc);
                                        break;
                                    case 6:
                                        // Inline items are added at the current end of content,
                                        // after any text flushed just above.
                                        LoadTextBlock(text, null, null);
                                        break;
                                    case 7:
                                        LoadTextBinder(text, null, null);
                                        break;
                                    case 8:
                                        LoadTextSpacer(text, null, null);
                                        break;
                                    case 9:
                                        LoadTextImage(text, null);
                                        break;
                                    case 10:
                                        LoadTextMetafile(text, null);
                                        break;
                                    case 11:
                                        LoadTextPlot(text, null);
                                        break;
                                    case 12:
                                        // Each of these elements inserts one directional control
                                        // mark of the kind named in TextFlowControl.
                                        LoadTextFlowControl(text, TextFlowControl.LRM);
                                        break;
                                    case 13:
                                        LoadTextFlowControl(text, TextFlowControl.RLM);
                                        break;
                                    case 14:
                                        LoadTextFlowControl(text, TextFlowControl.LRE);
                                        break;
                                    case 15:
                                        LoadTextFlowControl(text, TextFlowControl.RLE);
                                        break;
                                    case 16:
                                        LoadTextFlowControl(text, TextFlowControl.PDF);
                                        break;
                                    case 17:
                                        LoadTextFlowControl(text, TextFlowControl.LRO);
                                        break;
                                    case 18:
                                        LoadTextFlowControl(text, TextFlowControl.RLO);
                                        break;
                                    case 19:
                                        // Merge codes, date-time fields and injectors are loaded
                                        // by their own methods with the same two null arguments
                                        // used for blocks, binders and spacers.
                                        LoadTextMergeCode(text, null, null);
                                        break;
                                    case 20:
                                        LoadTextDateTime(text, null, null);
                                        break;
                                    case 21:
                                        LoadTextInjector(text, null, null);
                                        break;
                                    case 22:
                                        // Metadata children receive a fresh Metadata and the
                                        // paragraph, as in the section loaders.
                                        LoadMetadata(text, new Metadata());
                                        break;
                                }
                            }
                            break;
                        // Only the paragraph's own closing tag (symbol 1) ends the loop. Other
                        // closing tags in the text table are ignored here.
                        case XmlNodeType.EndElement:
                            if (_textSymbols.ContainsKey(_reader.Name))
                            {
                                switch (_textSymbols[_reader.Name])
                                {
                                    case 1:
                                        more = false;
                                        break;
                                }
                            }
                            break;
                    }
                }
                // Text that follows the last inline element is flushed here, because no further
                // element triggers the flush.
                if (buf.Count > 0)
                {
                    // No Clear is needed here because the buffer is not used after the loop.
                    text.AddContent(buf.ToString(), null, null);
                }
                // A self-closing paragraph skips this whole block, so whitespace handling is only
                // changed and reset for paragraphs that have content.
                _reader.WhitespaceHandling = WhitespaceHandling.None;
            }
            // Binding and Spacings are assigned only when some layer supplied them, so the
            // paragraph's existing values stay otherwise. DropCap and Leader are always assigned,
            // and null clears them.
            Data.DataBinding binding = GetBinding("Binding", pc);
            // These objects are built only now, after the loop, because Binding and Spacings child
            // elements can still change keys until the closing tag.
            Spacings spacings = GetSpacings("Spacings", pc);
            if (binding != null)
                text.Binding = binding;
            if (spacings != null)
                text.Spacings = spacings;
            // GetTextDropCap reads the "DropCap." keys gathered from all three layers, including
            // spacings nested under "DropCap.Spacings".
            text.DropCap = GetTextDropCap("DropCap", pc);
            text.Leader = GetTextLeader("Leader", pc);
            // OnLoadEnd is reached for both empty and non-empty paragraphs, unlike the section
            // loaders, which return before it when self-closing.
            OnLoadEnd(text);
        }

        /// <summary>
        /// Stores the compact drop cap form. Position 0 is Char, 1 is Style and 2 is a spacings
        /// list. Entries after index 2 are ignored. A null or empty array adds nothing.
        /// </summary>
        private void LoadTextDropCap(String category, PropertyCollection properties, String[] values)
        {
            // When the split yields null or no entries, no keys are set, and the later layers
            // alone decide the drop cap.
            if (values.IsNullOrEmpty())
                return;

            // The dot is appended once so that every key becomes the category plus a field name.
            // For category "DropCap" this gives "DropCap.Char".
            category += ".";
            // Position 0 is stored as given, even if blank. GetTextDropCap later turns a blank
            // Char into a space.
            properties.SetValue(category + "Char", values[0]);
            if (values.Length == 1)
                return;

            // Position 1 names a style, which GetTextDropCap resolves through GetStyle when the
            // drop cap is built.
            properties.SetValue(category + "Style", values[1]);
            if (values.Length == 2)
                return;

            // The third entry is itself a list, split again with the default separator and stored
            // under "DropCap.Spacings".
            String[] sp = Converter.Split(values[2]);
            // The nested values are stored under "DropCap.Spacings", the key that GetTextDropCap
            // passes to GetSpacings.
            LoadSpacings(category + "Spacings", properties, sp);
        }

        /// <summary>
        /// Reads the dotted drop cap attributes. A non-empty path such as "DropCap" reads
        /// "DropCap.Char" and similar attributes from the paragraph element, while an empty path
        /// reads "Char" and similar attributes from a DropCap child element. Keys are only set when
        /// the attribute exists, so earlier values survive.
        /// </summary>
        private void LoadTextDropCap(String category, String path, PropertyCollection properties)
        {
            // The category always gets its dot, while the path gets one only when it is non-empty.
            // An empty path therefore reads plain names such as "Char".
            category += ".";
            if (path != "")
                path += ".";

            // A present attribute sets the key whatever its value. The key's presence alone is
            // enough for GetTextDropCap to build a drop cap.
            if (ContainsAttribute(path + "Char"))
                properties.SetValue(category + "Char", GetAttribute(path + "Char", (String)null));

            if (ContainsAttribute(path + "Style"))
                properties.SetValue(category + "Style", GetAttribute(path + "Style", (String)null));

            // Link can only be given here; the compact form has no position for it.
            if (ContainsAttribute(path + "Link"))
                properties.SetValue(category + "Link", GetAttribute(path + "Link", (String)null));

            // Spacings given as a list attribute are stored first, so the nested spacing
            // attributes read on the next line can override individual parts of them.
            if (ContainsAttribute(path + "Spacings"))
            {
                // The list is split with the default separator, the same way as the third compact
                // position.
                String[] sp = Converter.Split(GetAttribute(path + "Spacings", (String)null));
                LoadSpacings(category + "Spacings", properties, sp);
            }

            // This runs even when no Spacings list attribute exists, so the nested spacing
            // attributes alone can also supply values.
            LoadSpacings(category + "Spacings", path + "Spacings", properties);
            // Children are read only for a DropCap child element. With a non-empty path the reader
            // is on the paragraph element, whose children belong to LoadText.
            if (!_reader.IsEmptyElement && path == "")
            {
                // In the drop cap table, code 1 is the DropCap element's own closing tag and code
                // 2 is a Spacings child.
                Boolean more = true;
                while (more)
                {
                    // When input ends before the closing tag, this returns without reading
                    // further.
                    if (!Next())
                        return;
                    // Names missing from the drop cap table are skipped without reading them
                    // further here.
                    if (_textDropCapSymbols.ContainsKey(_reader.Name))
                    {
                        Int32 symbol = _textDropCapSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2:
                                        // A Spacings child is read with an empty path, so its own
                                        // attributes land under "DropCap.Spacings" and override
                                        // the attribute forms read earlier.
                                        LoadSpacings(category + "Spacings", "", properties);
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // Only the DropCap closing tag ends this loop. The paragraph loop
                                // in LoadText then resumes at the next node.
                                if (symbol == 1)
                                    more = false;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the drop cap only if at least one of Char, Style, Link or Spacings was given
        /// anywhere. Otherwise it returns null, which clears the paragraph's drop cap.
        /// </summary>
        private DropCap GetTextDropCap(String category, PropertyCollection properties)
        {
            // The same dotted category is used to read the keys that both LoadTextDropCap
            // overloads wrote.
            category += ".";
            // Spacings and Link are built first because either one alone is enough to create a
            // drop cap, even without Char or Style.
            Spacings spacings = GetSpacings(category + "Spacings", properties);
            Hyperlink link = GetLink(category + "Link", properties);
            if (spacings != null || link != null || properties.ContainsKey(category + "Char") || properties.ContainsKey(category + "Style"))
            {
                // A missing, empty or whitespace-only Char gives a space. Otherwise the first
                // character after trimming is used. For example, " Quote " gives 'Q'.
                Char c = ' ';
                // The value is read with a null default, so an absent key and an empty value both
                // leave the space character in place.
                String s = properties.GetValue(category + "Char", (String)null);
                if (!String.IsNullOrEmpty(s))
                {
                    s = s.Trim();
                    if (s.Length > 0)
                        c = s[0];
                }
                // A missing Style name passes null to GetStyle.
                Style style = GetStyle(properties.GetValue(category + "Style", (String)null), null);
                // The link passed here is null when no Link key was stored.
                DropCap dropcap = new DropCap(c, style, link);
                // Spacings are set only when present, and otherwise the new DropCap keeps whatever
                // it holds.
                if (spacings != null)
                    dropcap.Spacings = spacings;
                return dropcap;
            }
            return null;
        }

        /// <summary>
        /// Stores the compact leader form. Position 0 is Format and 1 is Style. Later entries are
        /// ignored, and a null or empty array adds nothing.
        /// </summary>
        private void LoadTextLeader(String category, PropertyCollection properties, String[] values)
        {
            // A null or empty split stores nothing, and GetTextLeader then relies on the other
            // layers alone.
            if (values.IsNullOrEmpty())
                return;

            category += ".";
            // Position 0 is stored even if it is empty. GetTextLeader turns an empty Format into a
            // space leader and a missing one into a dot leader.
            properties.SetValue(category + "Format", values[0]);
            if (values.Length == 1)
                return;

            // The compact form has no position for Link. Link can only be set by the dotted or
            // child-element forms.
            properties.SetValue(category + "Style", values[1]);
        }

        /// <summary>
        /// Reads dotted leader attributes in the same way as the drop cap version, except that a
        /// leader element has no children to read.
        /// </summary>
        private void LoadTextLeader(String category, String path, PropertyCollection properties)
        {
            // As in the drop cap version, only a non-empty path gets a trailing dot, so a Leader
            // child reads plain attribute names.
            category += ".";
            if (path != "")
                path += ".";

            // For path "Leader" the attribute read is "Leader.Format" on the paragraph, and for an
            // empty path it is "Format" on the Leader child.
            if (ContainsAttribute(path + "Format"))
                properties.SetValue(category + "Format", GetAttribute(path + "Format", (String)null));

            if (ContainsAttribute(path + "Style"))
                properties.SetValue(category + "Style", GetAttribute(path + "Style", (String)null));

            // The Link attribute is stored as a string here. GetTextLeader turns it into a
            // Hyperlink through GetLink.
            if (ContainsAttribute(path + "Link"))
                properties.SetValue(category + "Link", GetAttribute(path + "Link", (String)null));
        }

        /// <summary>
        /// Builds the leader only if Link, Format or Style was given. Otherwise it returns null,
        /// which clears the paragraph's leader.
        /// </summary>
        private Leader GetTextLeader(String category, PropertyCollection properties)
        {
            category += ".";
            // A Link key alone is enough to produce a leader. That leader then uses the dot Format
            // and a style resolved from a null name.
            Hyperlink link = GetLink(category + "Link", properties);
            if (link != null || properties.ContainsKey(category + "Format") || properties.ContainsKey(category + "Style"))
            {
                // Format is read with a null default, so the check below can tell an absent key
                // apart from an empty stored value.
                String s = properties.GetValue(category + "Format", (String)null);
                // A missing Format gives a dot leader ".", but an explicitly empty Format gives a
                // space leader " ". For example, Leader.Style="Dim" alone produces a dotted
                // leader.
                if (String.IsNullOrEmpty(s))
                    s = (s == null) ? "." : " ";
                // A missing Style passes null to GetStyle, the same as for drop caps.
                Style style = GetStyle(properties.GetValue(category + "Style", (String)null), null);
                // The leader is built from the resolved format string, style and link. The link
                // may be null.
                return new Leader(s, style, link);
            }
            return null;
        }
    }
}
