/*
 * Builds report pages, segments, segment headers and footers, and quick text, image, list and
 * table objects from XML by moving the shared _reader forward one node at a time. Each loader
 * first reads the current element's attributes and gathers frame settings such as borders,
 * spacings, paddings, background, alignment, font and brush into a local PropertyCollection. It
 * then loops over child nodes, mapping each node name through a symbol table for that kind of
 * object. A child either adds more settings to the collection or becomes a new object that is
 * handed to its own loader, which reads from the same _reader. When the end tag mapped to symbol 1
 * arrives, the collected settings are turned into objects and assigned only where one was
 * produced.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Security.Cryptography;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Graphics.Drawing;
using Obmevel.Graphics.Drawing.Fonts;
using Obmevel.Graphics.Drawing.Svg;
using Obmevel.Graphics.Image;
using Obmevel.Graphics.Image.Metafiles;
using Obmevel.Report.Segment;
using Obmevel.Report.Section;
namespace Obmevel.Report.IO.XML
{
    internal partial class Reader
    {
        /// <summary>
        /// Fills page from the element under the reader. On return the reader sits on that
        /// element's end tag, or on the element itself when it is self-closing. Items placed on the
        /// page take Left, Top and Angle attributes when they are added. Shapes are created through
        /// page.Shapes with no position passed.
        /// </summary>
        private void LoadPage(IPage page)
        {
            // Blank falls back to false rather than to the page's current value, so a page element
            // without the attribute clears an earlier Blank setting.
            page.Blank = GetAttribute("Blank", false);
            // Width and Height fall back to the page's current values, so an absent attribute
            // leaves the size as it was.
            page.Width = GetAttribute("Width", page.Width);
            page.Height = GetAttribute("Height", page.Height);
            // Holds every form of the frame settings read from this element and its children.
            // Nothing from it reaches the page until all children have been read.
            PropertyCollection properties = new PropertyCollection();
            // The literal value Default replaces the borders with a fresh Borders instance at
            // once. Any other value, or no attribute at all, is split into parts and recorded in
            // the collection instead. The same choice is repeated below for spacings, paddings and
            // background.
            if (ContainsAttribute("Borders", "Default"))
                page.Borders = new Borders();
            else LoadBorders("Borders", properties, Utils.Converter.Split(GetAttribute("Borders", null)));

            if (ContainsAttribute("Spacings", "Default"))
                page.Spacings = new Spacings();
            else LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));

            if (ContainsAttribute("Paddings", "Default"))
                page.Paddings = new Paddings();
            else LoadPaddings("Paddings", properties, Utils.Converter.Split(GetAttribute("Paddings", null)));

            if (ContainsAttribute("Background", "Default"))
                page.Background = new Background();
            else LoadBackground("Background", properties, Utils.Converter.Split(GetAttribute("Background", null)));

            // Reads each setting again with its name as the second argument. Child elements below
            // call the same overloads with an empty second argument, after the reader has moved
            // onto that child.
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", "Background", properties);

            // A self-closing element produces no end tag in XmlReader. Skipping the loop here
            // keeps it from waiting for an end tag that never comes.
            if (!_reader.IsEmptyElement)
            {
                // Cleared only by the end tag mapped to 1, which closes the loop after that node
                // is handled.
                bool loaded = true;

                while (loaded)
                {
                    // If input ends before the page's end tag, the method returns at once. The
                    // settings gathered in properties are then never assigned to the page.
                    if (!Next())
                        return;

                    // Names missing from _pageSymbols are passed over. Node types other than start
                    // and end tags, such as text or comments, fall through the switch below
                    // without effect.
                    if (_pageSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _pageSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start tags either add frame settings to the collection (2 to 5) or
                            // create a child object and pass it to a loader that reads the child's
                            // own subtree.
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // The empty second argument reads the setting from the child
                                    // element now under the reader. It goes into the same
                                    // collection as the attribute forms read earlier.
                                    case 2:
                                        LoadBorders("Borders", "", properties);
                                        break;
                                    case 3:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 4:
                                        LoadPaddings("Paddings", "", properties);
                                        break;
                                    case 5:
                                        LoadBackground("Background", "", properties);
                                        break;
                                    case 6:
                                        // Position and rotation come from Left, Top and Angle on
                                        // the child element, each 0 when absent, and are fixed at
                                        // the moment the item is added to the page.
                                        LoadText(page.AddText(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 7:
                                        // Source is null when absent. The converter and compressor
                                        // are resolved from their split attribute values first, so
                                        // GetImage builds the image with both already known.
                                        string src = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter converter = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image image = GetImage(src, converter, compressor);
                                        // The finished image is then placed like the other items,
                                        // with the same Left, Top and Angle defaults.
                                        LoadImage(page.AddImage(image, GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 8:
                                        // Metafiles take only a Source; no converter or compressor
                                        // is read for them.
                                        LoadMetafile(page.AddMetafile(GetMetafile(GetAttribute("Source", null)), GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 9:
                                        LoadRule(page.AddRule(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 10:
                                        // Groups, bands, tables, grids, flows, lists, trees and
                                        // sites are all added at a position and then read by their
                                        // own loaders, which consume the rest of their element.
                                        LoadGroup(page.AddGroup(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 11:
                                        LoadBand(page.AddBand(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 12:
                                        LoadTable(page.AddTable(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 13:
                                        LoadGrid(page.AddGrid(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 14:
                                        LoadFlow(page.AddFlow(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 15:
                                        LoadList(page.AddList(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 16:
                                        LoadTree(page.AddTree(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 17:
                                        LoadSite(page.AddSite(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                    case 18:
                                        // Labels and the other shapes up to path (18 to 26) are
                                        // created with no arguments. Nothing about their placement
                                        // is read here, so anything they need must come from their
                                        // own loaders.
                                        LoadLabel(page.Shapes.AddLabel());
                                        break;
                                    case 19:
                                        LoadLine(page.Shapes.AddLine());
                                        break;
                                    case 20:
                                        LoadPolyline(page.Shapes.AddPolyline());
                                        break;
                                    case 21:
                                        LoadPolygon(page.Shapes.AddPolygon());
                                        break;
                                    case 22:
                                        LoadRectangle(page.Shapes.AddRectangle());
                                        break;
                                    case 23:
                                        LoadEllipse(page.Shapes.AddEllipse());
                                        break;
                                    case 24:
                                        LoadArc(page.Shapes.AddArc());
                                        break;
                                    case 25:
                                        LoadPie(page.Shapes.AddPie());
                                        break;
                                    case 26:
                                        LoadPath(page.Shapes.AddPath());
                                        break;
                                    case 27:
                                        // Unlike the shapes, a canvas is added at Left, Top and
                                        // Angle like the other placed items.
                                        LoadCanvas(page.AddCanvas(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                                        break;
                                }
                                // Ends handling of this start tag. A mapped start tag with a
                                // symbol not listed above, such as 1, creates nothing.
                                break;
                            // Only the end tag mapped to 1 stops the loop. Any other mapped end
                            // tag that reaches this loop is ignored.
                            case XmlNodeType.EndElement:
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Converts the collected settings into objects after all children are read, so child
            // elements and attributes both count.
            Borders local_borders = GetBorders("Borders", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            Paddings local_paddings = GetPaddings("Paddings", properties);
            Background local_background = GetBackground("Background", properties);

            // Each setting is assigned only when non-null. A null result leaves the page's current
            // value in place, including a fresh instance set for Default above.
            if (local_borders != null) page.Borders = local_borders;
            if (local_spacings != null) page.Spacings = local_spacings;
            if (local_paddings != null) page.Paddings = local_paddings;
            if (local_background != null) page.Background = local_background;
        }

        /// <summary>
        /// Reads a segment element into segment and recurses for nested segments. Unlike a page,
        /// there is no Default keyword, and an alignment setting is added to the frame settings.
        /// Children are added in document order with no position arguments.
        /// </summary>
        private void LoadSegment(ISegment segment)
        {
            // Stretch falls back to the segment's current value when the attribute is absent.
            segment.Stretch = GetAttribute("Stretch", segment.Stretch);
            // Collects alignment and frame settings from attributes and child elements. They are
            // applied only after the segment's end tag.
            PropertyCollection properties = new PropertyCollection();
            // Each setting is read twice into the same collection: first from its compact
            // attribute split into parts, then through the named overload.
            LoadAlignment("Alignment", properties, Utils.Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Utils.Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Utils.Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Utils.Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // A self-closing segment has no children and no end tag, so the loop is skipped.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying the
                    // collected settings.
                    if (!Next())
                        return;

                    // Unmapped names and node types other than start and end tags are skipped.
                    if (_segmentSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _segmentSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // Symbol 1 names both a nested segment's start tag and this
                                    // segment's end tag. A nested start tag recurses, and that
                                    // call reads up to and including its own end tag. The end tag
                                    // mapped to 1 that this loop later sees therefore belongs to
                                    // the current segment. For example, in Segment, Segment,
                                    // /Segment, /Segment, the inner call consumes the first
                                    // /Segment and the outer loop stops at the second.
                                    case 1:
                                        LoadSegment(segment.AddSegment());
                                        break;
                                    case 2:
                                        // Headers and footers are read by their own loaders
                                        // against their own symbol tables.
                                        LoadSegmentHeader(segment.AddHeader());
                                        break;
                                    case 3:
                                        LoadSegmentFooter(segment.AddFooter());
                                        break;
                                    case 4:
                                        // Settings given as child elements are read into the same
                                        // collection as the attribute forms above.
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
                                    case 9:
                                        // Quick text gets its content from the Content attribute,
                                        // an empty string when absent and never null, before its
                                        // formatting is read.
                                        LoadQuickText(segment.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 10:
                                        // The converter and compressor are resolved before
                                        // GetImage so the image is built with both; Source is null
                                        // when absent.
                                        string src = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter converter = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image image = GetImage(src, converter, compressor);
                                        LoadQuickImage(segment.AddQuickImage(image));
                                        break;
                                    case 11:
                                        LoadQuickList(segment.AddQuickList());
                                        break;
                                    case 12:
                                        LoadQuickTable(segment.AddQuickTable());
                                        break;
                                    case 13:
                                        LoadText(segment.AddText());
                                        break;
                                    case 14:
                                        // Same steps as the quick image case but produces a full
                                        // image item. Separate local names are needed because all
                                        // sections of a C# switch share one scope, so reusing src
                                        // or converter would not compile.
                                        string ssrc = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter conv = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image img = GetImage(ssrc, conv, comp);
                                        LoadImage(segment.AddImage(img));
                                        break;
                                    case 15:
                                        // Metafiles are built from Source alone.
                                        LoadMetafile(segment.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;
                                    case 16:
                                        LoadRule(segment.AddRule());
                                        break;
                                    case 17:
                                        LoadGap(segment.AddGap());
                                        break;
                                    case 18:
                                        LoadGroup(segment.AddGroup());
                                        break;
                                    case 19:
                                        LoadBand(segment.AddBand());
                                        break;
                                    case 20:
                                        LoadChain(segment.AddChain());
                                        break;
                                    case 21:
                                        LoadTable(segment.AddTable());
                                        break;
                                    case 22:
                                        LoadGrid(segment.AddGrid());
                                        break;
                                    case 23:
                                        LoadFlow(segment.AddFlow());
                                        break;
                                    case 24:
                                        LoadList(segment.AddList());
                                        break;
                                    case 25:
                                        LoadTree(segment.AddTree());
                                        break;
                                    case 26:
                                        LoadSite(segment.AddSite());
                                        break;
                                    case 27:
                                        LoadCanvas(segment.AddCanvas());
                                        break;
                                    case 28:
                                        LoadRotator(segment.AddRotator());
                                        break;
                                    case 29:
                                        // The container is created under its Name attribute, null
                                        // when absent, and then read by its own loader.
                                        LoadContainer(segment.AddContainer(GetAttribute("Name", null)));
                                        break;
                                    case 30:
                                        // The Container attribute is used as a key into
                                        // _containers when this element is read, so the entry it
                                        // names must already be there. Fit defaults to false.
                                        LoadCondition(segment.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                                        break;
                                    case 31:
                                        LoadStretcher(segment.AddStretcher());
                                        break;
                                    case 32:
                                        // Dummies and page breaks have no loader, so their
                                        // attributes are not read. Any child nodes they have reach
                                        // this loop and are handled by name like other nodes.
                                        segment.AddDummy();
                                        break;
                                    case 33:
                                        segment.AddPageBreak();
                                        break;
                                    case 34:
                                        // Tables of contents and indexes are added like other
                                        // items and read by their own loaders.
                                        LoadTOC(segment.AddTOC());
                                        break;
                                    case 35:
                                        LoadIndex(segment.AddIndex());
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // Only the end tag mapped to 1 ends the loop; see the nested
                                // segment case for why this is the segment's own tag.
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Segment alignment is built with GetContentAlignment, while quick text uses
            // GetTextAlignment for the same key.
            ContentAlignment local_callignment = GetContentAlignment("Alignment", properties);
            Borders local_borders = GetBorders("Borders", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            Paddings local_paddings = GetPaddings("Paddings", properties);
            Background local_background = GetBackground("Background", properties);

            // Each value is assigned only when non-null, so settings that produced nothing leave
            // the segment's current values untouched.
            if (local_callignment != null) segment.Alignment = local_callignment;
            if (local_borders != null) segment.Borders = local_borders;
            if (local_spacings != null) segment.Spacings = local_spacings;
            if (local_paddings != null) segment.Paddings = local_paddings;
            if (local_background != null) segment.Background = local_background;
        }

        /// <summary>
        /// Reads a segment header the same way as a segment, using _segmentHeaderSymbols, after
        /// setting layout, repeat and height. There are no branches for nested segments, headers,
        /// footers, chains, conditions, stretchers, dummies, page breaks, tables of contents or
        /// indexes, so such elements are not created here.
        /// </summary>
        private void LoadSegmentHeader(IHeader header)
        {
            // Layout is parsed with Enum.Parse, case-sensitive, from a member name or number,
            // defaulting to Vertical. A value that matches no Layout member throws
            // ArgumentException and stops the whole read.
            header.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
            // Repeat keeps the header's current value when the attribute is absent.
            header.Repeat = GetAttribute("Repeat", header.Repeat);
            // LoadHeight receives the current height and its result replaces it.
            header.Height = LoadHeight(header.Height);
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Utils.Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Utils.Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Utils.Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Utils.Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // A self-closing header skips the child loop; there is no end tag to wait for.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying the
                    // collected settings.
                    if (!Next())
                        return;

                    // Names missing from _segmentHeaderSymbols and non-tag nodes are skipped.
                    if (_segmentHeaderSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _segmentHeaderSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // Settings start at 2 here because 1 is used only for the
                                    // header's own end tag; no nested element shares it.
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
                                        // Content defaults to an empty string, so a quick text
                                        // without it is still created.
                                        LoadQuickText(header.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 8:
                                        // Same image path as in a segment: converter and
                                        // compressor first, then GetImage with both.
                                        string src = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter converter = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image image = GetImage(src, converter, compressor);
                                        LoadQuickImage(header.AddQuickImage(image));
                                        break;
                                    case 9:
                                        LoadQuickList(header.AddQuickList());
                                        break;
                                    case 10:
                                        LoadQuickTable(header.AddQuickTable());
                                        break;
                                    case 11:
                                        LoadText(header.AddText());
                                        break;
                                    case 12:
                                        // Full image item built the same way; the names differ
                                        // from the quick image case because switch sections share
                                        // one scope.
                                        string ssrc = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter conv = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image img = GetImage(ssrc, conv, comp);
                                        LoadImage(header.AddImage(img));
                                        break;
                                    case 13:
                                        LoadMetafile(header.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;
                                    case 14:
                                        LoadRule(header.AddRule());
                                        break;
                                    case 15:
                                        LoadGap(header.AddGap());
                                        break;
                                    case 16:
                                        LoadGroup(header.AddGroup());
                                        break;
                                    case 17:
                                        LoadBand(header.AddBand());
                                        break;
                                    case 18:
                                        LoadTable(header.AddTable());
                                        break;
                                    case 19:
                                        LoadGrid(header.AddGrid());
                                        break;
                                    case 20:
                                        LoadFlow(header.AddFlow());
                                        break;
                                    case 21:
                                        LoadList(header.AddList());
                                        break;
                                    case 22:
                                        LoadTree(header.AddTree());
                                        break;
                                    case 23:
                                        LoadSite(header.AddSite());
                                        break;
                                    case 24:
                                        LoadCanvas(header.AddCanvas());
                                        break;
                                    case 25:
                                        LoadRotator(header.AddRotator());
                                        break;
                                    case 26:
                                        // The container is created under its Name attribute, null
                                        // when absent.
                                        LoadContainer(header.AddContainer(GetAttribute("Name", null)));
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // The end tag mapped to 1 closes the header and ends the loop.
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Converts the collected settings after all children are read.
            ContentAlignment local_callignment = GetContentAlignment("Alignment", properties);
            Borders local_borders = GetBorders("Borders", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            Paddings local_paddings = GetPaddings("Paddings", properties);
            Background local_background = GetBackground("Background", properties);

            // Only non-null results replace the header's values.
            if (local_callignment != null) header.Alignment = local_callignment;
            if (local_borders != null) header.Borders = local_borders;
            if (local_spacings != null) header.Spacings = local_spacings;
            if (local_paddings != null) header.Paddings = local_paddings;
            if (local_background != null) header.Background = local_background;
        }

        /// <summary>
        /// Mirrors the header loader for footers, using _segmentFooterSymbols with the same
        /// numbering and the same set of children.
        /// </summary>
        private void LoadSegmentFooter(IFooter footer)
        {
            // Parsed case-sensitively by Enum.Parse, defaulting to Vertical. An unknown name
            // throws ArgumentException.
            footer.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);
            // LoadHeight receives the current height and its result replaces it.
            footer.Height = LoadHeight(footer.Height);
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Utils.Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Utils.Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Utils.Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Utils.Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // A self-closing footer skips the child loop.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying the
                    // collected settings.
                    if (!Next())
                        return;

                    // Names missing from _segmentFooterSymbols and non-tag nodes are skipped.
                    if (_segmentFooterSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _segmentFooterSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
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
                                        LoadQuickText(footer.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;
                                    case 8:
                                        // The converter and compressor are resolved before
                                        // GetImage so the image is built with both.
                                        string src = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter converter = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image image = GetImage(src, converter, compressor);
                                        LoadQuickImage(footer.AddQuickImage(image));
                                        break;
                                    case 9:
                                        LoadQuickList(footer.AddQuickList());
                                        break;
                                    case 10:
                                        LoadQuickTable(footer.AddQuickTable());
                                        break;
                                    case 11:
                                        LoadText(footer.AddText());
                                        break;
                                    case 12:
                                        // Separate local names from the quick image case because
                                        // switch sections share one scope.
                                        string ssrc = GetAttribute("Source", null);
                                        Graphics.Image.Converters.Converter conv = LoadImageConverter(Utils.Converter.Split(GetAttribute("Converter", null)));
                                        Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Utils.Converter.Split(GetAttribute("Compressor", null)));
                                        Graphics.Image img = GetImage(ssrc, conv, comp);
                                        LoadImage(footer.AddImage(img));
                                        break;
                                    case 13:
                                        LoadMetafile(footer.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;
                                    case 14:
                                        LoadRule(footer.AddRule());
                                        break;
                                    case 15:
                                        LoadGap(footer.AddGap());
                                        break;
                                    case 16:
                                        LoadGroup(footer.AddGroup());
                                        break;
                                    case 17:
                                        LoadBand(footer.AddBand());
                                        break;
                                    case 18:
                                        LoadTable(footer.AddTable());
                                        break;
                                    case 19:
                                        LoadGrid(footer.AddGrid());
                                        break;
                                    case 20:
                                        LoadFlow(footer.AddFlow());
                                        break;
                                    case 21:
                                        LoadList(footer.AddList());
                                        break;
                                    case 22:
                                        LoadTree(footer.AddTree());
                                        break;
                                    case 23:
                                        LoadSite(footer.AddSite());
                                        break;
                                    case 24:
                                        LoadCanvas(footer.AddCanvas());
                                        break;
                                    case 25:
                                        LoadRotator(footer.AddRotator());
                                        break;
                                    case 26:
                                        LoadContainer(footer.AddContainer(GetAttribute("Name", null)));
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // The end tag mapped to 1 closes the footer and ends the loop.
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Converts the collected settings after all children are read.
            ContentAlignment local_callignment = GetContentAlignment("Alignment", properties);
            Borders local_borders = GetBorders("Borders", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            Paddings local_paddings = GetPaddings("Paddings", properties);
            Background local_background = GetBackground("Background", properties);

            // Only non-null results replace the footer's values.
            if (local_callignment != null) footer.Alignment = local_callignment;
            if (local_borders != null) footer.Borders = local_borders;
            if (local_spacings != null) footer.Spacings = local_spacings;
            if (local_paddings != null) footer.Paddings = local_paddings;
            if (local_background != null) footer.Background = local_background;
        }

        /// <summary>
        /// Reads quick text formatting. Indent, Interval and KeepSolid keep their current values
        /// when absent. Font, brush, alignment and spacings are gathered like segment frame
        /// settings. Child elements only supply these settings, since the text content was passed
        /// in when the object was added.
        /// </summary>
        private void LoadQuickText(QuickText.IQuickText text)
        {
            PropertyCollection properties = new PropertyCollection();
            text.Indent = GetAttribute("Indent", text.Indent);
            text.Interval = GetAttribute("Interval", text.Interval);
            text.KeepSolid = GetAttribute("KeepSolid", text.KeepSolid);
            LoadFont("Font", properties, Utils.Converter.Split(GetAttribute("Font", null)));
            LoadFont("Font", "Font", properties);
            LoadBrush("Brush", properties, Utils.Converter.Split(GetAttribute("Brush", null)));
            LoadBrush("Brush", "Brush", properties);
            LoadAlignment("Alignment", properties, Utils.Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            // A self-closing quick text skips the child loop.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying font,
                    // brush, alignment or spacings.
                    if (!Next())
                        return;

                    if (_quickTextSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _quickTextSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                // Every branch here adds a setting to the collection. No child
                                // objects are created under quick text.
                                switch (symbol)
                                {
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
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            Graphics.Font local_font = GetFont("Font", properties);
            Graphics.Brush local_brush = GetBrush("Brush", properties);
            // Alignment here is built as a TextAlignment rather than the ContentAlignment used for
            // segments.
            TextAlignment local_alignment = GetTextAlignment("Alignment", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            // Each value is assigned only when non-null, so unset formatting keeps the quick
            // text's current values.
            if (local_font != null) text.Font = local_font;
            if (local_brush != null) text.Brush = local_brush;
            if (local_alignment != null) text.Alignment = local_alignment;
            if (local_spacings != null) text.Spacings = local_spacings;
        }

        /// <summary>
        /// Reads quick image settings: transparent color, alpha, stretch and spacings. The image
        /// itself was supplied when the object was added.
        /// </summary>
        private void LoadQuickImage(IQuickImage image)
        {
            string color = GetAttribute("TransparentColor", null);

            // SetTransparentColor is called only when the attribute is present, so an absent
            // attribute leaves any existing transparent color as it was.
            if (color != null)
                image.SetTransparentColor(color);
            // Alpha and Stretch keep their current values when absent.
            image.Alpha = GetAttribute("Alpha", image.Alpha);
            image.Stretch = GetAttribute("Stretch", image.Stretch);
            PropertyCollection properties = new PropertyCollection();
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            // A self-closing quick image skips the child loop.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying spacings.
                    if (!Next())
                        return;

                    if (_quickImageSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _quickImageSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                // Spacings is the only child setting read. Other mapped start tags
                                // are ignored.
                                if (symbol == 2)
                                    LoadSpacings("Spacings", "", properties);
                                break;
                            case XmlNodeType.EndElement:
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Spacings are applied only when the collection produced them.
            Spacings local_spacings = GetSpacings("Spacings", properties);
            if (local_spacings != null) image.Spacings = local_spacings;
        }

        /// <summary>
        /// Reads a quick list: Numbered, Interval and KeepSolid keep their current values when
        /// absent. Font, brush and spacings are gathered from attributes and children. Items are
        /// added in document order.
        /// </summary>
        private void LoadQuickList(QuickList.IQuickList list)
        {
            PropertyCollection properties = new PropertyCollection();
            list.Numbered = GetAttribute("Numbered", list.Numbered);
            list.Interval = GetAttribute("Interval", list.Interval);
            list.KeepSolid = GetAttribute("KeepSolid", list.KeepSolid);
            LoadFont("Font", properties, Utils.Converter.Split(GetAttribute("Font", null)));
            LoadFont("Font", "Font", properties);
            LoadBrush("Brush", properties, Utils.Converter.Split(GetAttribute("Brush", null)));
            LoadBrush("Brush", "Brush", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            // A self-closing quick list has no items and skips the loop.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying font, brush
                    // or spacings.
                    if (!Next())
                        return;

                    if (_quickListSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _quickListSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2:
                                        LoadFont("Font", "", properties);
                                        break;
                                    case 3:
                                        LoadBrush("Brush", "", properties);
                                        break;
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;
                                    case 5:
                                        // Each item is created with its Content attribute, an
                                        // empty string when absent, and then given its own flags.
                                        LoadQuickListItem(list.AddItem(GetAttribute("Content", string.Empty)));
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }

            // Converts the collected settings after all items are read.
            Graphics.Font local_font = GetFont("Font", properties);
            Graphics.Brush local_brush = GetBrush("Brush", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            // Only non-null results replace the list's values.
            if (local_font != null) list.Font = local_font;
            if (local_brush != null) list.Brush = local_brush;
            if (local_spacings != null) list.Spacings = local_spacings;
        }

        /// <summary>
        /// Reads only KeepSolid and KeepWithNext, each keeping its current value when absent. It
        /// does not move the reader, so the list's loop continues from the item's start tag.
        /// </summary>
        private void LoadQuickListItem(QuickList.IItem item)
        {
            item.KeepSolid = GetAttribute("KeepSolid", item.KeepSolid);
            item.KeepWithNext = GetAttribute("KeepWithNext", item.KeepWithNext);
        }

        /// <summary>
        /// Reads a quick table. Header, Footer and Divider are existing parts of the table that are
        /// filled in place rather than added. Columns and rows are added in document order.
        /// </summary>
        private void LoadQuickTable(QuickTable.IQuickTable table)
        {
            // KeepSolid and Stretch keep their current values when absent.
            table.KeepSolid = GetAttribute("KeepSolid", table.KeepSolid);
            table.Stretch = GetAttribute("Stretch", table.Stretch);
            // Collects frame settings; they are applied only after the table's end tag.
            PropertyCollection properties = new PropertyCollection();
            LoadBorders("Borders", properties, Utils.Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Utils.Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Utils.Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);
            // A self-closing quick table has no columns or rows and skips the loop.
            if (!_reader.IsEmptyElement)
            {
                bool loaded = true;

                while (loaded)
                {
                    // Running out of input before the end tag returns without applying the frame
                    // settings.
                    if (!Next())
                        return;

                    if (_quickTableSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _quickTableSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2:
                                        // Loads into the existing table.Header. A second Header
                                        // element loads into the same object again rather than
                                        // creating another.
                                        LoadQuickTableHeader(table.Header);
                                        break;
                                    case 3:
                                        LoadQuickTableFooter(table.Footer);
                                        break;
                                    case 4:
                                        // The divider is also an existing part loaded in place.
                                        LoadQuickTableDivider(table.Divider);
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
                                    case 9:
                                        // Each column element adds one column with its Width, 0
                                        // when absent. No loader follows, so the element's other
                                        // attributes are not read here.
                                        table.AddColumn(GetAttribute("Width", 0F));
                                        break;
                                    case 10:
                                        // Rows are added in document order and read by their own
                                        // loader.
                                        LoadQuickTableRow(table.AddRow());
                                        break;
                                }
                                break;
                            case XmlNodeType.EndElement:
                                // The end tag mapped to 1 closes the table and ends the loop.
                                if (symbol == 1)
                                    loaded = false;
                                break;
                        }
                    }
                }
            }
            // Converts the collected settings after all columns and rows are read.
            Borders local_borders = GetBorders("Borders", properties);
            Spacings local_spacings = GetSpacings("Spacings", properties);
            Paddings local_paddings = GetPaddings("Paddings", properties);
            Background local_background = GetBackground("Background", properties);
            // Only non-null results replace the table's values.
            if (local_borders != null) table.Borders = local_borders;
            if (local_spacings != null) table.Spacings = local_spacings;
            if (local_paddings != null) table.Paddings = local_paddings;
            if (local_background != null) table.Background = local_background;
        }
    }

}
