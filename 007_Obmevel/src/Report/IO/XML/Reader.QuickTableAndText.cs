/*
 * Reads quick-table headers, footers, dividers and rows, their text, image and container cells,
 * and rich text blocks from the shared XML reader, writing each value straight into the report
 * object it is handed. Each loader reads the current element's attributes first. Unless the
 * element is self-closing, it then advances _reader through the children until the first end tag
 * whose name maps to id 1 in that loader's symbol table, dispatching child elements by their
 * numeric id. Box and font properties pass through a PropertyCollection in layers: shorthand
 * attribute values, then dotted attributes, then child elements. They are applied only when a Get
 * call returns non-null, so properties the XML omits keep the target's values. Text loading keeps
 * all whitespace while reading mixed content and resets the reader to no whitespace afterwards.
 */
using System;
using System.Xml;
using Obmevel.Utils;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.IO.XML.Containers;
using Obmevel.Report.QuickTable;
using Obmevel.Report.Text;
using Obmevel.Report.Resources;
using Obmevel.Report.Container.Layout;
using Obmevel.Report.Container.Hi;
using Obmevel.Report.Pagination;
using Obmevel.Report.Container.Recycle;
using Obmevel.Report.Container.Hexagon;
using Obmevel.Report.Container.Row;
using Obmevel.Report.Container.Modified;
using Obmevel.Report.Container.Connected;

using FontBase = Obmevel.Graphics.Font;
using BrushBase = Obmevel.Graphics.Brush;
using Hyperlink = Obmevel.Report.Text.Hyperlink;
using Image = Obmevel.Graphics.Image;
using ImageConverter = Obmevel.Graphics.Image.Converters.Converter;
using ImageCompressor = Obmevel.Graphics.Image.Compressors.Compressor;

namespace Obmevel.Report.IO.XML
{
    internal partial class Reader
    {
        /// <summary>
        /// Fills a quick-table header from the current element. Repeat and height come from its
        /// attributes, then child cells are added in document order until the end tag mapped to id
        /// 1. Each cell is created by header.AddCell and handed at once to the matching cell
        /// loader, which reads that child's own attributes and children before control returns
        /// here.
        /// </summary>
        private void LoadQuickTableHeader(IHeader header)
        {
            // Attributes must be read before the first Next call, because once the reader moves
            // on, attribute lookups apply to a child node instead of the header element. The
            // current Repeat value is passed as the fallback.
            header.Repeat = GetAttribute("Repeat", header.Repeat);
            header.Height = LoadHeight(header.Height);
            PropertyCollection properties = new PropertyCollection();
            // A self-closing header has no end tag, so entering the loop would consume sibling
            // nodes; skipping it leaves the header with only its attribute values.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    // If the input ends before the closing tag, the method returns with the cells
                    // added so far.
                    if (!Next()) return;
                    // Nodes whose names are not in the header symbol table, including text nodes,
                    // are passed over without effect.
                    if (_quickTableHeaderSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableHeaderSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    // Id 2 builds a text cell whose content is the Content
                                    // attribute, or an empty string when that attribute is absent.
                                    case 2:
                                        LoadQuickTableTextCell(header.AddCell(GetAttribute("Content", string.Empty)));
                                        break;
                                    // Id 3 resolves the image before the cell exists: Source,
                                    // Converter and Compressor are read from the cell element and
                                    // combined by GetImage, so the cell is created already holding
                                    // its image.
                                    case 3:
                                        string imageSource = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image = GetImage(imageSource, imageConverter, imageCompressor);
                                        LoadQuickTableImageCell(header.AddCell(image));
                                        break;
                                    // Id 4 adds an empty container cell whose content and
                                    // properties are filled in by LoadQuickTableContainerCell.
                                    case 4:
                                        LoadQuickTableContainerCell(header.AddCell());
                                        break;
                                }
                                break;
                            // Only the end tag mapped to id 1 stops reading; end tags of other
                            // known names, such as a cell's own closing tag, are ignored.
                            case XmlNodeType.EndElement:
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Footer counterpart of LoadQuickTableHeader, with the same loop and the same three cell
        /// kinds, driven by the footer symbol table. Repeat and height are taken from the footer
        /// element's attributes before any child is read.
        /// </summary>
        private void LoadQuickTableFooter(IFooter footer)
        {
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);
            footer.Height = LoadHeight(footer.Height);
            PropertyCollection properties = new PropertyCollection();
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    // Returning here on a failed Next leaves the footer holding whatever cells
                    // were read before the input ended.
                    if (!Next()) return;
                    if (_quickTableFooterSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableFooterSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    // Cell ids 2, 3 and 4 add text, image and container cells
                                    // through footer.AddCell, each loaded from the child element
                                    // it was created for.
                                    case 2:
                                        LoadQuickTableTextCell(footer.AddCell(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 3:
                                        string imageSource = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image = GetImage(imageSource, imageConverter, imageCompressor);
                                        LoadQuickTableImageCell(footer.AddCell(image));
                                        break;
                                    case 4:
                                        LoadQuickTableContainerCell(footer.AddCell());
                                        break;
                                }
                                break;
                            // Id 1 marks the footer's own closing tag and ends the loop.
                            case XmlNodeType.EndElement:
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads a divider the same way a header or footer is loaded, except that its first
        /// attribute is Inner instead of Repeat. The divider symbol table decides which child names
        /// count.
        /// </summary>
        private void LoadQuickTableDivider(IDivider divider)
        {
            divider.Inner = GetAttribute("Inner", divider.Inner);
            divider.Height = LoadHeight(divider.Height);
            PropertyCollection properties = new PropertyCollection();
            // An empty divider element keeps its attribute values and gets no cells.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    if (!Next()) return;
                    if (_quickTableDividerSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableDividerSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    case 2:
                                        LoadQuickTableTextCell(divider.AddCell(GetAttribute("Content", string.Empty)));
                                        break;
                                    // The image is built from three attributes of the child
                                    // element; Converter and Compressor are split into parts
                                    // before their loaders see them.
                                    case 3:
                                        string imageSource = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image = GetImage(imageSource, imageConverter, imageCompressor);
                                        LoadQuickTableImageCell(divider.AddCell(image));
                                        break;
                                    case 4:
                                        LoadQuickTableContainerCell(divider.AddCell());
                                        break;
                                }
                                break;
                            // Reading stops at the first end tag whose name maps to id 1 in the
                            // divider table.
                            case XmlNodeType.EndElement:
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads one quick-table row. Height, KeepSolid and KeepWithNext come from attributes, each
        /// falling back to the row's current value, and then cells are appended in the order their
        /// elements appear.
        /// </summary>
        private void LoadQuickTableRow(IRow row)
        {
            row.Height = LoadHeight(row.Height);
            row.KeepSolid = GetAttribute("KeepSolid", row.KeepSolid);
            row.KeepWithNext = GetAttribute("KeepWithNext", row.KeepWithNext);
            PropertyCollection properties = new PropertyCollection();
            // For a self-closing row no cells are added and the reader stays on the row element.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    if (!Next()) return;
                    // The row symbol table filters child names: ids 2 to 4 pick the cell kind and
                    // id 1 is the closing tag.
                    if (_quickTableRowSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableRowSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    case 2:
                                        LoadQuickTableTextCell(row.AddCell(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 3:
                                        string imageSource = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image = GetImage(imageSource, imageConverter, imageCompressor);
                                        // AddCell(image) returns the new image cell, which then
                                        // reads alignment, borders and its other box properties
                                        // from the same element.
                                        LoadQuickTableImageCell(row.AddCell(image));
                                        break;
                                    case 4:
                                        LoadQuickTableContainerCell(row.AddCell());
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Configures a text cell in two phases. Scalar attributes are set at once, while font,
        /// brush and box properties are gathered into a local PropertyCollection from three sources
        /// and applied at the end. Each property is assigned only when its Get call yields a
        /// non-null value, so anything the XML leaves out keeps the cell's existing setting.
        /// </summary>
        private void LoadQuickTableTextCell(ITextCell cell)
        {
            PropertyCollection properties = new PropertyCollection();
            // ColSpan, Indent and Interval fall back to the cell's current values when their
            // attributes are absent.
            cell.ColSpan = GetAttribute("ColSpan", cell.ColSpan);
            cell.Indent = GetAttribute("Indent", cell.Indent);
            cell.Interval = GetAttribute("Interval", cell.Interval);
            // Each property goes through two calls, both writing into the same category keys. The
            // first parses the shorthand attribute, split by Converter.Split into a value list.
            // The second reads dotted attributes under the prefix given as path, following the
            // same pattern as LoadTextIndents below.
            LoadFont("Font", properties, Converter.Split(GetAttribute("Font", (string)null)));
            LoadFont("Font", "Font", properties);
            LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
            LoadBrush("Brush", "Brush", properties);
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", (string)null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", (string)null)));
            LoadBackground("Background", "Background", properties);
            // Child elements are the third source; they are read after all attributes and write
            // into the same keys.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    // Returning here skips the apply stage at the end, so properties gathered
                    // before the input ended are never assigned to the cell.
                    if (!Next()) return;
                    if (_quickTableTextCellSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableTextCellSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    // Child loaders get an empty path, so they read plain
                                    // attribute names on the child element rather than prefixed
                                    // names on the cell element.
                                    case 2:
                                        LoadFont("Font", "", properties);
                                        break;
                                    case 3:
                                        LoadBrush("Brush", "", properties);
                                        break;
                                    case 4:
                                        LoadAlignment("Alignment", "", properties);
                                        break;
                                    case 5:
                                        LoadBorders("Borders", "", properties);
                                        break;
                                    case 6:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 7:
                                        LoadPaddings("Paddings", "", properties);
                                        break;
                                    case 8:
                                        LoadBackground("Background", "", properties);
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // Reaching the cell's closing tag ends the child loop; element
                                // names missing from the symbol table are ignored.
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
            // Each Get reads its category back from properties; the null checks below decide
            // whether anything was supplied.
            FontBase font = GetFont("Font", properties);
            BrushBase brush = GetBrush("Brush", properties);
            ContentAlignment align = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            // A property that no source supplied yields null and is skipped, keeping the cell's
            // existing value.
            if (font != null) cell.Font = font;
            if (brush != null) cell.Brush = brush;
            if (align != null) cell.Alignment = align;
            if (borders != null) cell.Borders = borders;
            if (spacings != null) cell.Spacings = spacings;
            if (paddings != null) cell.Paddings = paddings;
            if (background != null) cell.Background = background;
            return;
        }

        /// <summary>
        /// Configures an image cell like a text cell but without font and brush. ColSpan,
        /// transparent color and Alpha are set directly, and the five box properties are gathered
        /// from shorthand attributes, dotted attributes and child elements, then applied.
        /// </summary>
        private void LoadQuickTableImageCell(IImageCell cell)
        {
            PropertyCollection properties = new PropertyCollection();
            cell.ColSpan = GetAttribute("ColSpan", cell.ColSpan);
            // SetTransparentColor is called only when the TransparentColor attribute is present;
            // otherwise the cell's transparency setting is left as it is.
            string transparentFillColor = GetAttribute("TransparentColor", (string)null);
            if (transparentFillColor != null) cell.SetTransparentColor(transparentFillColor);
            cell.Alpha = GetAttribute("Alpha", cell.Alpha);
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", (string)null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", (string)null)));
            LoadBackground("Background", "Background", properties);
            // Child element ids 2 to 6 map to alignment, borders, spacings, paddings and
            // background, each read with an empty attribute prefix.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    // An early end of input returns before the apply stage, so the box properties
                    // gathered so far are not assigned.
                    if (!Next()) return;
                    if (_quickTableImageCellSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableImageCellSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;
                                    case 3:
                                        LoadBorders("Borders", "", properties);
                                        break;
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 5:
                                        LoadPaddings("Paddings", "", properties);
                                        break;
                                    case 6:
                                        LoadBackground("Background", "", properties);
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
            // Only non-null results are assigned, leaving the cell's own values for properties
            // that were never given.
            ContentAlignment align = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            if (align != null) cell.Alignment = align;
            if (borders != null) cell.Borders = borders;
            if (spacings != null) cell.Spacings = spacings;
            if (paddings != null) cell.Paddings = paddings;
            if (background != null) cell.Background = background;
            return;
        }

        /// <summary>
        /// Loads a container cell. Its five box properties follow the same layered scheme as the
        /// other cells. Its child elements may also add content items, each created on the cell and
        /// then loaded from that element. Items are appended in document order, interleaved with
        /// the property elements.
        /// </summary>
        private void LoadQuickTableContainerCell(IContainerCell cell)
        {
            PropertyCollection properties = new PropertyCollection();
            cell.ColSpan = GetAttribute("ColSpan", cell.ColSpan);
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", (string)null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", (string)null)));
            LoadBackground("Background", "Background", properties);
            // Ids 2 to 6 are property elements and ids 7 and up add content items; id 1 is the
            // cell's closing tag.
            if (!_reader.IsEmptyElement)
            {
                bool reading = true;
                while (reading)
                {
                    // Running out of input returns here, so content items already added stay on
                    // the cell but its box properties are not applied.
                    if (!Next()) return;
                    if (_quickTableContainerCellSymbols.ContainsKey(_reader.Name))
                    {
                        short id = _quickTableContainerCellSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (id)
                                {
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;
                                    case 3:
                                        LoadBorders("Borders", "", properties);
                                        break;
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 5:
                                        LoadPaddings("Paddings", "", properties);
                                        break;
                                    case 6:
                                        LoadBackground("Background", "", properties);
                                        break;
                                    case 7:
                                        // Id 7 adds quick text whose content comes from the
                                        // Content attribute, or is empty when that attribute is
                                        // absent.
                                        LoadQuickText(cell.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 8:
                                        // Quick images (id 8) and full images (id 12) resolve
                                        // Source, Converter and Compressor the same way; only the
                                        // add and load calls differ.
                                        string imageSource = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image = GetImage(imageSource, imageConverter, imageCompressor);
                                        LoadQuickImage(cell.AddQuickImage(image));
                                        break;
                                    case 9:
                                        LoadQuickList(cell.AddQuickList());
                                        break;
                                    case 10:
                                        LoadQuickTable(cell.AddQuickTable());
                                        break;
                                    case 11:
                                        LoadText(cell.AddText());
                                        break;
                                    case 12:
                                        string imageSource2 = GetAttribute("Source", (string)null);
                                        ImageConverter imageConverter2 = LoadImageConverter(Converter.Split(GetAttribute("Converter", (string)null)));
                                        ImageCompressor imageCompressor2 = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", (string)null)));
                                        Image image2 = GetImage(imageSource2, imageConverter2, imageCompressor2);
                                        LoadImage(cell.AddImage(image2));
                                        break;
                                    case 13:
                                        // The metafile is fetched by GetMetafile from the Source
                                        // attribute before the item is added.
                                        LoadMetafile(cell.AddMetafile(GetMetafile(GetAttribute("Source", (string)null))));
                                        break;
                                    case 14:
                                        LoadRule(cell.AddRule());
                                        break;
                                    case 15:
                                        LoadGap(cell.AddGap());
                                        break;
                                    case 16:
                                        LoadGroup(cell.AddGroup());
                                        break;
                                    case 17:
                                        LoadChain(cell.AddChain());
                                        break;
                                    case 18:
                                        LoadBand(cell.AddBand());
                                        break;

                                    case 19:
                                        LoadTable(cell.AddTable());
                                        break;
                                    case 20:
                                        LoadGrid(cell.AddGrid());
                                        break;
                                    case 21:
                                        LoadFlow(cell.AddFlow());
                                        break;
                                    case 22:
                                        LoadList(cell.AddList());
                                        break;
                                    case 23:
                                        LoadTree(cell.AddTree());
                                        break;
                                    case 24:
                                        LoadSite(cell.AddSite());
                                        break;
                                    case 25:
                                        LoadCanvas(cell.AddCanvas());
                                        break;
                                    case 26:
                                        LoadRotator(cell.AddRotator());
                                        break;


                                    case 27:
                                        // The Name attribute is passed to AddContainer; when it is
                                        // absent, null is passed.
                                        LoadContainer(cell.AddContainer(GetAttribute("Name", (string)null)));
                                        break;
                                    case 28:
                                        // The Container attribute is looked up in _containers at
                                        // this point, so a container with that name must already
                                        // be registered there when this element is read. Fit falls
                                        // back to false.
                                        LoadCondition(cell.AddCondition(_containers[GetAttribute("Container", (string)null)], GetAttribute("Fit", false)));
                                        break;
                                    case 29:
                                        LoadStretcher(cell.AddStretcher());
                                        break;

                                    case 30:
                                        // Dummy and page-break items take no attributes and have
                                        // no loader call.
                                        cell.AddDummy();
                                        break;
                                    case 31:
                                        cell.AddPageBreak();
                                        break;
                                    case 32:
                                        // TOC and index items are loaded by their own readers
                                        // after being added to the cell.
                                        LoadTOC(cell.AddTOC());
                                        break;
                                    case 33:
                                        LoadIndex(cell.AddIndex());
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // Only the cell's id 1 end tag ends reading; end tags with other
                                // ids are ignored.
                                if (id == 1) reading = false;
                                break;
                        }
                    }
                }
            }
            // Properties are applied only after all children are read, so a property element
            // placed after content items still takes effect.
            ContentAlignment align = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            if (align != null) cell.Alignment = align;
            if (borders != null) cell.Borders = borders;
            if (spacings != null) cell.Spacings = spacings;
            if (paddings != null) cell.Paddings = paddings;
            if (background != null) cell.Background = background;
            return;
        }

        /// <summary>
        /// Loads a text block in numbered stages. Stage 0 applies a pattern and stage 1 sets the
        /// base style and block properties from attributes. Stage 2 reads mixed content and
        /// property child elements, and stage 3 applies the collected properties. Inline child
        /// elements receive default_style, so each starts from the block's base style.
        /// </summary>
        private void LoadText(IText text)
        {
            // 0. Load pattern if exists
            string usePattern = GetAttribute("Pattern", (string)null);
            // The pattern is applied first so every attribute read afterwards can override it; an
            // unknown pattern name is ignored. LoadStyle then starts from the text's current
            // style, which already reflects the pattern.
            if (usePattern != null && _textPatterns.ContainsKey(usePattern)) text.ApplyPattern(_textPatterns[usePattern]);
            // 1. Load primary properties
            Style default_style = LoadStyle(text.Style);
            PropertyCollection properties = new PropertyCollection();
            // Font and Brush attributes replace only the matching half of the loaded style. For
            // example, with Font present and Brush absent, the brush stays default_style.Brush and
            // GetStyle pairs it with the newly parsed font.
            if (ContainsAttribute("Font") || ContainsAttribute("Brush"))
            {
                FontBase font = default_style.Font;
                BrushBase brush = default_style.Brush;
                if (ContainsAttribute("Font"))
                {
                    LoadFont("Font", properties, Converter.Split(GetAttribute("Font", (string)null)));
                    font = GetFont("Font", properties);
                }
                if (ContainsAttribute("Brush"))
                {
                    LoadBrush("Brush", properties, Converter.Split(GetAttribute("Brush", (string)null)));
                    brush = GetBrush("Brush", properties);
                }
                default_style = GetStyle(font, brush);
            }
            // The font and brush entries are cleared so that the collection starts empty for the
            // block properties.
            properties.Clear();
            text.Style = default_style;
            // Heading is parsed by name through Enum.Parse, falling back to the current heading's
            // name. A name that is not a TextHeading member makes Enum.Parse throw.
            text.Heading = (TextHeading)Enum.Parse(typeof(TextHeading), GetAttribute("Heading", text.Heading.ToString()));
            text.Caption = GetAttribute("Caption", text.Caption);
            text.Interval = GetAttribute("Interval", text.Interval);
            text.Width = LoadWidth(text.Width);
            text.Height = LoadHeight(text.Height);
            text.KeepSolid = GetAttribute("KeepSolid", text.KeepSolid);
            // The value Default resets the property to a new instance and skips the shorthand; any
            // other value is parsed into properties. Dotted attributes below are read in both
            // cases, and any key they set makes stage 3 replace the reset instance.
            if (ContainsAttribute("Alignment", "Default")) text.Alignment = new TextAlignment();
            else LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", (string)null)));
            if (ContainsAttribute("Indents", "Default")) text.Indents = new Indents();
            else LoadTextIndents("Indents", properties, Converter.Split(GetAttribute("Indents", (string)null)));
            if (ContainsAttribute("Tabs", "Default")) text.Tabs = new Tabs();
            else LoadTextTabs("Tabs", properties, Converter.Split(GetAttribute("Tabs", (string)null)));
            if (ContainsAttribute("Borders", "Default")) text.Borders = new Borders();
            else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", (string)null)));
            if (ContainsAttribute("Spacings", "Default")) text.Spacings = new Spacings();
            else LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", (string)null)));
            if (ContainsAttribute("Paddings", "Default")) text.Paddings = new Paddings();
            else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", (string)null)));
            if (ContainsAttribute("Background", "Default")) text.Background = new Background();
            else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", (string)null)));
            // Dotted attributes are read after all shorthands, so they refine the values the
            // shorthands set.
            LoadAlignment("Alignment", "Alignment", properties);
            LoadTextIndents("Indents", "Indents", properties);
            LoadTextTabs("Tabs", "Tabs", properties);
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", "Background", properties);
            // 2. Load content
            if (!_reader.IsEmptyElement)
            {
                // Content is read with all whitespace kept, so spaces and line breaks between
                // inline elements become text.
                _reader.WhitespaceHandling = WhitespaceHandling.All;
                // content_error becomes true once a body element has been loaded. From then on,
                // loose text and inline elements are ignored so the body alone defines the
                // content.
                bool content_error = false;
                bool reading = true;
                while (reading)
                {
                    // The loop reads raw nodes with _reader.Read rather than Next, so text and
                    // whitespace nodes reach the switch; reaching the end of input stops it.
                    if (_reader.EOF) break;
                    _reader.Read();
                    switch (_reader.NodeType)
                    {
                        // Loose text and whitespace are added in default_style with no hyperlink.
                        case XmlNodeType.Text:
                        case XmlNodeType.Whitespace:
                            if (!content_error)
                                text.AddContent(_reader.Value, default_style, (Hyperlink)null);
                            break;
                        // Element names absent from the text symbol table are skipped, but the
                        // text nodes inside them are still added as content by the Text case.
                        case XmlNodeType.Element:
                            if (_textSymbols.ContainsKey(_reader.Name))
                            {
                                short id = _textSymbols[_reader.Name];
                                switch (id)
                                {
                                    // Ids 2 to 8 are property elements and are accepted even after
                                    // a body has been read.
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;
                                    case 3:
                                        LoadTextIndents("Indents", "", properties);
                                        break;
                                    case 4:
                                        LoadTextTabs("Tabs", "", properties);
                                        break;
                                    case 5:
                                        LoadBorders("Borders", "", properties);
                                        break;
                                    case 6:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 7:
                                        LoadPaddings("Paddings", "", properties);
                                        break;
                                    case 8:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // Ids 9 and 10 replace the line-numbering and first-letter
                                    // settings with what their loaders return.
                                    case 9:
                                        text.LineNumbering = LoadTextLineNumbering();
                                        break;
                                    case 10:
                                        text.FirstLetter = LoadTextFirstLetter();
                                        break;

                                    // Example: for Intro, then a body holding Main, then tail,
                                    // Intro is added first. The body then clears the text and
                                    // loads Main, and tail is skipped because content_error is now
                                    // true. A second body element is ignored.
                                    case 11:
                                        if (!content_error)
                                        {
                                            content_error = true;
                                            text.Clear();
                                            LoadTextBody(text);
                                        }
                                        break;
                                    // Ids 12 to 25 add inline runs, each starting from
                                    // default_style; they are skipped once a body has been loaded.
                                    case 12:
                                        if (!content_error) LoadTextLink(text, default_style);
                                        break;
                                    case 13:
                                        if (!content_error) LoadTextBlock(text, default_style, null);
                                        break;
                                    case 14:
                                        if (!content_error) LoadTextMergeCode(text, default_style, null);
                                        break;
                                    case 15:
                                        if (!content_error) LoadTextDateTime(text, default_style, null);
                                        break;
                                    case 16:
                                        if (!content_error) LoadTextPageNumber(text, default_style, null);
                                        break;
                                    case 17:
                                        if (!content_error) LoadTextLeader(text, default_style, null);
                                        break;
                                    case 18:
                                        if (!content_error) LoadTextTarget(text);
                                        break;
                                    case 19:
                                        if (!content_error) LoadTextImage(text, null);
                                        break;

                                    case 20:
                                        if (!content_error) LoadBoldText(text, default_style, null);
                                        break;
                                    case 21:
                                        if (!content_error) LoadItalicText(text, default_style, null);
                                        break;
                                    case 22:
                                        if (!content_error) LoadUnderlinedText(text, default_style, null);
                                        break;
                                    case 23:
                                        if (!content_error) LoadAllCapsText(text, default_style, null);
                                        break;
                                    case 24:
                                        if (!content_error) LoadSmallCapsText(text, default_style, null);
                                        break;
                                    case 25:
                                        if (!content_error) LoadTextInjector(text, default_style, null);
                                        break;
                                }
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the end tag mapped to id 1 ends the content; closing tags of
                            // inline and unknown elements fall through.
                            if (_textSymbols.ContainsKey(_reader.Name) && _textSymbols[_reader.Name] == 1)
                                reading = false;
                            break;
                    }
                }
                // Runs whether the loop stopped at the closing tag or at the end of input, so
                // later loaders read with whitespace skipped again.
                _reader.WhitespaceHandling = WhitespaceHandling.None;
            }
            // 3. Apply properties
            TextAlignment align = GetTextAlignment("Alignment", properties);
            // Stage 3 applies what the earlier stages gathered. Each value is assigned only when
            // non-null, so a property reset to Default and never set again keeps its fresh
            // instance.
            Indents indents = GetTextIndents("Indents", properties);
            Tabs tabs = GetTextTabs("Tabs", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            if (align != null) text.Alignment = align;
            if (indents != null) text.Indents = indents;
            if (tabs != null) text.Tabs = tabs;
            if (borders != null) text.Borders = borders;
            if (spacings != null) text.Spacings = spacings;
            if (paddings != null) text.Paddings = paddings;
            if (background != null) text.Background = background;
            return;
        }

        /// <summary>
        /// Parses the Indents shorthand. The number of values picks the layout, and each value goes
        /// through Converter.ToPoints before it is stored under category.First, category.Left or
        /// category.Right. Null input, no values or more than three values store nothing.
        /// </summary>
        private void LoadTextIndents(string category, PropertyCollection properties, string[] values)
        {
            if (values == null || values.Length == 0) return;
            category += ".";
            switch (values.Length)
            {
                // Example: a single value 12 sets First, Left and Right all to ToPoints of 12.
                case 1: // First; Left + Right
                    properties.SetValue(category + "First", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[0]));
                    break;
                // With two values, First is not written, so GetTextIndents uses 0 for it unless
                // another source sets it.
                case 2: // Left; Right
                    properties.SetValue(category + "Left", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[1]));
                    break;
                // Example: with values 10, 5 and 5, First gets ToPoints of 10, and Left and Right
                // get ToPoints of 5.
                case 3: // First; Left; Right
                    properties.SetValue(category + "First", Converter.ToPoints(values[0]));
                    properties.SetValue(category + "Left", Converter.ToPoints(values[1]));
                    properties.SetValue(category + "Right", Converter.ToPoints(values[2]));
                    break;
            }
        }

        /// <summary>
        /// Reads indent parts from individual attributes. With path Indents the names are
        /// Indents.First, Indents.Left and Indents.Right on the text element; with an empty path
        /// they are First, Left and Right on an Indents child element. Only attributes that are
        /// present write keys, so a partial set leaves the other parts from the shorthand in place.
        /// </summary>
        private void LoadTextIndents(string category, string path, PropertyCollection properties)
        {
            category += ".";
            if (path != "") path += ".";
            // These values are read as floats by GetAttribute directly, not passed through
            // Converter.ToPoints as the shorthand values are.
            if (ContainsAttribute(path + "First")) properties.SetValue(category + "First", GetAttribute(path + "First", 0f));
            if (ContainsAttribute(path + "Left")) properties.SetValue(category + "Left", GetAttribute(path + "Left", 0f));
            if (ContainsAttribute(path + "Right")) properties.SetValue(category + "Right", GetAttribute(path + "Right", 0f));
        }

        /// <summary>
        /// Builds Indents from the collected keys when at least one part was set, using 0 for the
        /// parts that were not. For example, with only Left set to 5 it returns Indents(0, 5, 0).
        /// With no part set it returns null, which LoadText treats as leaving the indents
        /// unchanged.
        /// </summary>
        private Indents GetTextIndents(string category, PropertyCollection properties)
        {
            category += ".";
            if (properties.ContainsKey(category + "First") || properties.ContainsKey(category + "Left") || properties.ContainsKey(category + "Right"))
            {
                float first = properties.GetValue<float>(category + "First", 0);
                float left = properties.GetValue<float>(category + "Left", 0);
                float right = properties.GetValue<float>(category + "Right", 0);
                return new Indents(first, left, right);
            }
            return null;
        }

        /// <summary>
        /// Parses the Tabs shorthand into the Tabs object kept under category, creating and storing
        /// one if none exists yet, so later dotted attributes and child elements edit the same
        /// object. The first value becomes the default tab offset through Converter.ToPoints, and
        /// the second names its LeaderFormat member. Any further values are ignored.
        /// </summary>
        private void LoadTextTabs(string category, PropertyCollection properties, string[] values)
        {
            if (values == null) return;
            int n = values.Length;
            if (n == 0) return;
            Tabs tabs = (Tabs)properties.GetValue<Tabs>(category, null);
            if (tabs == null) tabs = new Tabs();
            properties.SetValue(category, tabs);
            tabs.Default.Offset = Converter.ToPoints(values[0]);
            if (n == 1) return;
            // Enum.Parse throws when the second value is not a LeaderFormat name.
            tabs.Default.Leader = (LeaderFormat)Enum.Parse(typeof(LeaderFormat), values[1]);
        }

        /// <summary>
        /// Reads tab settings from attributes and, for a Tabs child element, its nested tab stops.
        /// It edits the Tabs already stored under category, or a new one when none is stored.
        /// </summary>
        private void LoadTextTabs(string category, string path, PropertyCollection properties)
        {
            if (path != "") path += ".";
            Tabs tabs = (Tabs)properties.GetValue<Tabs>(category, null);
            if (tabs == null) tabs = new Tabs();
            // With a prefixed path, the object is stored only when Offset or Leader is present. A
            // new Tabs with neither attribute therefore leaves the category unset, and GetTextTabs
            // returns null.
            if (ContainsAttribute(path + "Offset"))
            {
                // The dotted Offset is read as a float with the current offset as fallback,
                // without going through Converter.ToPoints.
                tabs.Default.Offset = GetAttribute(path + "Offset", tabs.Default.Offset);
                properties.SetValue(category, tabs);
            }
            if (ContainsAttribute(path + "Leader"))
            {
                tabs.Default.Leader = (LeaderFormat)Enum.Parse(typeof(LeaderFormat), GetAttribute(path + "Leader", tabs.Default.Leader.ToString()));
                properties.SetValue(category, tabs);
            }
            // An empty path means the reader is on a Tabs child element. The object is always
            // stored, and unless the element is self-closing its Tab children are added until the
            // closing tag with id 1.
            if (path == "")
            {
                properties.SetValue(category, tabs);
                if (!_reader.IsEmptyElement)
                    while (true)
                    {
                        if (!Next()) return;
                        if (_textTabsSymbols.ContainsKey(_reader.Name))
                        {
                            short id = _textTabsSymbols[_reader.Name];
                            switch (_reader.NodeType)
                            {
                                case XmlNodeType.Element:
                                    // Each Tab element with id 2 appends one stop to the same Tabs
                                    // object; other known names are ignored.
                                    if (id == 2) LoadTextTab(tabs);
                                    break;
                                case XmlNodeType.EndElement:
                                    if (id == 1) return;
                                    break;
                            }
                        }
                    }
            }
        }

        private void LoadTextTab(Tabs tabs)
        {
            // Primary properties
            float offset = GetAttribute("Offset", 35f); // Points
            // Leader is parsed by name with Spaces as its fallback, and the offset falls back to
            // 35 when absent. An unknown leader name makes Enum.Parse throw.
            LeaderFormat leader = (LeaderFormat)Enum.Parse(typeof(LeaderFormat), GetAttribute("Leader", "Spaces"));
            tabs.AddTab(offset, leader);
            return;
        }

        private Tabs GetTextTabs(string category, PropertyCollection properties)
        {
            // Returns the Tabs stored under category, or null when no shorthand, attribute or
            // child element stored one.
            return (Tabs)properties.GetValue<Tabs>(category, null);
        }

        /// <summary>
        /// Reads the content of a body element into text, which LoadText clears just before calling
        /// it. Text and whitespace nodes are added in text.Style, the style LoadText set before
        /// reading content. Inline elements are dispatched by the body symbol table, and property
        /// elements are not recognised here. It returns at the end tag with id 1 or stops at the
        /// end of input.
        /// </summary>
        private void LoadTextBody(IText text)
        {
            // A self-closing body adds nothing, leaving the text empty after the clear.
            if (_reader.IsEmptyElement) return;
            while (true)
            {
                if (_reader.EOF) break;
                // A raw Read is used so that whitespace between inline elements, kept by the
                // whitespace mode LoadText set, becomes content.
                _reader.Read();
                switch (_reader.NodeType)
                {
                    case XmlNodeType.Text:
                    case XmlNodeType.Whitespace:
                        text.AddContent(_reader.Value, text.Style, (Hyperlink)null);
                        break;
                    case XmlNodeType.Element:
                        if (_textBodySymbols.ContainsKey(_reader.Name))
                        {
                            short id = _textBodySymbols[_reader.Name];
                            switch (id)
                            {
                                // Inline runs here get text.Style and a null third argument,
                                // matching the calls LoadText makes with default_style.
                                case 2:
                                    LoadTextLink(text, text.Style);
                                    break;
                                case 3:
                                    LoadTextBlock(text, text.Style, null);
                                    break;
                                case 4:
                                    LoadTextMergeCode(text, text.Style, null);
                                    break;
                                case 5:
                                    LoadTextDateTime(text, text.Style, null);
                                    break;
                                case 6:
                                    LoadTextPageNumber(text, text.Style, null);
                                    break;
                                case 7:
                                    LoadTextLeader(text, text.Style, null);
                                    break;
                                case 8:
                                    LoadTextTarget(text);
                                    break;
                                case 9:
                                    LoadTextImage(text, null);
                                    break;
                                case 10:
                                    LoadBoldText(text, text.Style, null);
                                    break;
                                case 11:
                                    LoadItalicText(text, text.Style, null);
                                    break;
                                case 12:
                                    LoadUnderlinedText(text, text.Style, null);
                                    break;
                                case 13:
                                    LoadAllCapsText(text, text.Style, null);
                                    break;
                                case 14:
                                    LoadSmallCapsText(text, text.Style, null);
                                    break;
                                case 15:
                                    LoadTextInjector(text, text.Style, null);
                                    break;
                            }
                        }
                        break;
                    // Only the body's id 1 end tag returns; LoadText's loop then continues with
                    // the nodes that follow the body.
                    case XmlNodeType.EndElement:
                        if (_textBodySymbols.ContainsKey(_reader.Name) && _textBodySymbols[_reader.Name] == 1)
                            return;
                        break;
                }
            }
        }
    }
}
