/*
 * Builds the report's in-memory structure from a forward-moving XML reader. Each loader gets an
 * object that its caller has just added or fetched: a chain, band, band header, footer or divider,
 * table, or table header, footer or divider. It reads any attributes of the current element onto
 * that object, then steps through the element's children with Next() until its own closing tag.
 * Each child name is mapped to a short through a per-loader symbol table and dispatched to an
 * Add... call on the parent plus the matching Load... method, so nested bands, chains and tables
 * are read by recursion. The band and table loaders gather property groups such as borders or
 * paddings in a PropertyCollection, from both attribute text and child elements, and assign them
 * only after the content loop. All loaders share the _reader position, so attributes must be read
 * before the loop moves it.
 */
using System;
using System.Xml;
using Obmevel.Report.Band;
using Obmevel.Report.Table;
using Obmevel.Utils;

namespace Obmevel.Report.IO.XML
{
    #region Reader

    /// <summary>
    /// Reads a document description from XML.
    /// </summary>
    internal partial class Reader
    {
        #region Chain
        /// <summary>
        /// Reads the children of the current Chain element into chain. The reader is expected to be
        /// on the chain's start tag. On return it is on an end tag that maps to symbol 1, or at the
        /// point where Next() reported no more input. A self-closing chain returns at once and
        /// leaves the reader where it was.
        /// </summary>
        private void LoadChain(IChain chain)
        {
            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                return;
            }

            // The loop may only run for elements that have content. A self-closing tag produces no
            // separate EndElement node, so looping on an empty chain would keep reading past it
            // and take the parent's later children as chain content until some closing Chain tag
            // appeared.
            while (true)
            {
                // When Next() reports no more input, the chain ends without an error, and the
                // children added so far stay in chain.
                if (!Next())
                {
                    return;
                }

                // Nodes whose name is not a key of _chainSymbols are passed over, and the loop
                // moves on to the next node. Nothing here skips the unknown element as a whole.
                if (!_chainSymbols.ContainsKey(_reader.Name))
                {
                    continue;
                }

                // The symbol is looked up once for each known name. What it means depends on the
                // node type: on a start tag it selects what to add, and on an end tag only symbol
                // 1 has an effect.
                short symbol = _chainSymbols[_reader.Name];
                // Node types other than Element and EndElement match neither case and are ignored,
                // even when their name is in the table.
                switch (_reader.NodeType)
                {
                    // CHAIN
                    // Start of element
                    case XmlNodeType.Element:
                        // Each case adds a new child to chain through its Add... method and hands
                        // the returned object to the matching Load... method. Symbol 1 has no
                        // start-tag case, so an opening tag mapped to 1 adds nothing here, and
                        // symbols absent from this switch are ignored in the same way.
                        switch (symbol)
                        {
                            // QUICKTEXT
                            case 2:
                                // <QuickText Content="">...</QuickText>
                                LoadQuickText(chain.AddQuickText(GetAttribute("Content", string.Empty)));
                                break;

                            // QUICKIMAGE
                            case 3:
                                {
                                    // <QuickImage Source="image from file.[ext]" Converter="gray,77" Compressor="gzip|bzip2|lzma" />
                                    // <QuickImage Source="image from file.[ext]" />

                                    string imagesource = GetAttribute("Source", null);
                                    // Converter and Compressor attribute text goes through
                                    // Converter.Split before the image helpers see it; the example
                                    // above shows the comma-separated form. Source, Converter and
                                    // Compressor are all read here, before GetImage and
                                    // LoadQuickImage run, so that they come from the QuickImage
                                    // start tag the reader is on now.
                                    Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                    Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));
                                    
                                    // The image is built from the Source text together with the
                                    // converter and compressor resolved just above. The result is
                                    // then passed to AddQuickImage, so the chain receives an Image
                                    // object rather than the source text.
                                    Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                    LoadQuickImage(chain.AddQuickImage(image));
                                    
                                    break;
                                }

                            // QUICKLIST
                            case 4:
                                LoadQuickList(chain.AddQuickList());
                                break;

                            // QUICKTABLE
                            case 5:
                                LoadQuickTable(chain.AddQuickTable());
                                break;

                            // TEXT
                            case 6:
                                LoadText(chain.AddText());
                                break;

                            // IMAGE
                            case 7:
                                {
                                    // <Image Source="image from file.[ext]" Converter="gray,77" Compressor="gzip|bzip2|lzma" />
                                    // <Image Source="image from file.[ext]" />
                                    
                                    string imagesource = GetAttribute("Source", null);
                                    // The Image case reads the same three attributes as QuickImage
                                    // and differs only in calling AddImage and LoadImage. The same
                                    // block recurs in the band, header, footer and divider
                                    // loaders, so a change to image attribute handling has to be
                                    // made in each copy.
                                    Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                    Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                    Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                    LoadImage(chain.AddImage(image));
                                    
                                    break;
                                }

                            // TAGGEDIMAGE
                            case 8:
                                // The Source attribute goes straight to GetMetafile, with no
                                // converter or compressor step, and the resulting object goes to
                                // AddMetafile.
                                LoadMetafile(chain.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                break;

                            // RULE
                            case 9:
                                LoadRule(chain.AddRule());
                                break;

                            // GAP
                            case 10:
                                LoadGap(chain.AddGap());
                                break;

                            // GROUP
                            case 11:
                                LoadGroup(chain.AddGroup());
                                break;

                            // BAND
                            case 12:
                                // <Band Width="100" Height="50" KeepSolid="true" Stretch="true" Alignment="MiddleCenter" Borders="All" Paddings="2">...band content...</Band>
                                LoadBand(chain.AddBand());
                                break;

                            // TABLE
                            case 13:
                                // <Table Width="120" Height="30">...</Table>
                                LoadTable(chain.AddTable());
                                break;

                            // GRID
                            case 14:
                                LoadGrid(chain.AddGrid());
                                break;

                            // FLOW
                            case 15:
                                LoadFlow(chain.AddFlow());
                                break;

                            // LIST
                            case 16:
                                LoadList(chain.AddList());
                                break;

                            // TREE
                            case 17:
                                LoadTree(chain.AddTree());
                                break;

                            // SITE
                            case 18:
                                LoadSite(chain.AddSite());
                                break;

                            // CANVAS
                            case 19:
                                LoadCanvas(chain.AddCanvas());
                                break;

                            // CONTAINER
                            case 20:
                                // A Container is added under its Name attribute. A Condition,
                                // handled in the next case, uses its Container attribute as a key
                                // into _containers, so the container it names has to be in that
                                // lookup by the time the Condition start tag is read. Its Fit
                                // attribute is read with false as the second argument.
                                LoadContainer(chain.AddContainer(GetAttribute("Name", null)));
                                break;

                            // CONDITION
                            case 21:
                                // <Condition Container="Header" Fit="false">...</Condition>
                                LoadCondition(chain.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                                break;

                            // STRETCHER
                            case 22:
                                // <Stretcher>...</Stretcher>
                                LoadStretcher(chain.AddStretcher());
                                break;

                            // TOC
                            case 23:
                                LoadTOC(chain.AddTOC());
                                break;
                            
                            // INDEX
                            case 24:
                                LoadIndex(chain.AddIndex());
                                break;
                        }
                        break;

                    // CHAIN
                    // End of element
                    case XmlNodeType.EndElement:

                        // Only the end tag mapped to symbol 1 ends the method. End tags of
                        // children, including those of skipped elements, do not stop the loop. A
                        // Chain nested in band content is read by its own LoadChain call, which
                        // consumes the inner closing tag before control comes back here.
                        switch (symbol)
                        {
                            // CHAIN
                            case 1:
                                // </Chain>
                                return;
                        }
                        break;
                }
            }
        }
        #endregion

        #region Band
        /// <summary>
        /// Reads a Band element: its size and flags, its five property groups, and its children.
        /// Children include nested bands, the band's header, footer and divider, every kind of
        /// content LoadChain accepts, chains themselves, rotators, dummies and page breaks. The
        /// reader is expected to be on the band's start tag.
        /// </summary>
        private void LoadBand(IBand band)
        {
            // Width and height go through LoadWidth and LoadHeight with the current values passed
            // in. The two flags pass their current values as the second argument of GetAttribute.
            // All four are read before the content loop moves the reader off the start tag.
            band.Width = LoadWidth(band.Width);
            band.Height = LoadHeight(band.Height);
            band.KeepSolid = GetAttribute("KeepSolid", band.KeepSolid);
            band.Stretch = GetAttribute("Stretch", band.Stretch);

            // The collection gathers each property group from two sources. One is the attribute
            // text split by Converter.Split. The other is the second overload, called here with
            // the group name twice and, for child elements, with an empty second argument. Nothing
            // is assigned to band until after the loop, so child elements such as Borders land in
            // the same collection as the attributes before GetBorders and its siblings resolve
            // them.
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                // inbranch is cleared only by an end tag mapped to 1. That tag belongs to this
                // band because every nested Band is read by a recursive LoadBand call that
                // consumes its own closing tag. A self-closing nested band skips its loop and has
                // no end tag, so nothing stray is left for this loop to mistake.
                bool inbranch = true;
                while (inbranch)
                {
                    // Running out of input returns straight away, so the property assignments at
                    // the end of the method are not made for this band.
                    if (!Next()) return;
                    // Names not in _bandSymbols are passed over, as are node types other than
                    // Element and EndElement.
                    if (_bandSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _bandSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // BAND->BAND
                                    case 1:
                                        // A nested band is read completely by recursion, including
                                        // its own header, footer, divider and properties, before
                                        // this loop continues with the next sibling.
                                        LoadBand(band.AddBand());
                                        break;

                                    // BAND->HEADER
                                    case 2:
                                        // Header, Footer and Divider are not added but taken from
                                        // the band, so each of these elements writes into the
                                        // band's one existing object. A second Header element
                                        // would be loaded into that same object again.
                                        LoadBandHeader(band.Header);
                                        break;

                                    // BAND->FOOTER
                                    case 3:
                                        LoadBandFooter(band.Footer);
                                        break;

                                    // BAND->DIVIDER
                                    case 4:
                                        LoadBandDivider(band.Divider);
                                        break;

                                    // BAND->ALIGNMENT
                                    case 5:
                                        // A child property element passes an empty second
                                        // argument, unlike the attribute calls before the loop. It
                                        // writes into the same collection, so its values are
                                        // resolved together with the attribute values after the
                                        // loop.
                                        LoadAlignment("Alignment", "", properties);
                                        break;

                                    // BAND->BORDERS
                                    case 6:
                                        LoadBorders("Borders", "", properties);
                                        break;

                                    // BAND->SPACINGS
                                    case 7:
                                        LoadSpacings("Spacings", "", properties);
                                        break;

                                    // BAND->PADDINGS
                                    case 8:
                                        LoadPaddings("Paddings", "", properties);
                                        break;

                                    // BAND->BACKGROUND
                                    case 9:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // BAND->QUICKTEXT
                                    case 10:
                                        LoadQuickText(band.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;

                                    // BAND->QUICKIMAGE
                                    case 11:
                                        {
                                            // Same attribute handling as the chain's QuickImage
                                            // case: Source, Converter and Compressor are read off
                                            // the start tag before GetImage builds the image and
                                            // AddQuickImage attaches it.
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadQuickImage(band.AddQuickImage(image));

                                            break;
                                        }

                                    // BAND->QUICKLIST
                                    case 12:
                                        LoadQuickList(band.AddQuickList());
                                        break;

                                    // BAND->QUICKTABLE
                                    case 13:
                                        LoadQuickTable(band.AddQuickTable());
                                        break;

                                    // BAND->TEXT
                                    case 14:
                                        LoadText(band.AddText());
                                        break;

                                    // BAND->IMAGE
                                    case 15:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadImage(band.AddImage(image));

                                            break;
                                        }

                                    // BAND->TAGGEDIMAGE
                                    case 16:
                                        LoadMetafile(band.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;

                                    // BAND->RULE
                                    case 17:
                                        LoadRule(band.AddRule());
                                        break;

                                    // BAND->GAP
                                    case 18:
                                        LoadGap(band.AddGap());
                                        break;

                                    // BAND->GROUP
                                    case 19:
                                        LoadGroup(band.AddGroup());
                                        break;

                                    // BAND->CHAIN
                                    case 20:
                                        // A Chain inside a band is read by LoadChain, which
                                        // returns on the closing Chain tag. Since a chain can in
                                        // turn hold bands, the recursion can alternate between the
                                        // two loaders to whatever depth the document has.
                                        LoadChain(band.AddChain());
                                        break;

                                    // BAND->TABLE
                                    case 21:
                                        LoadTable(band.AddTable());
                                        break;

                                    // BAND->GRID
                                    case 22:
                                        LoadGrid(band.AddGrid());
                                        break;

                                    // BAND->FLOW
                                    case 23:
                                        LoadFlow(band.AddFlow());
                                        break;

                                    // BAND->LIST
                                    case 24:
                                        LoadList(band.AddList());
                                        break;

                                    // BAND->TREE
                                    case 25:
                                        LoadTree(band.AddTree());
                                        break;

                                    // BAND->SITE
                                    case 26:
                                        LoadSite(band.AddSite());
                                        break;

                                    // BAND->CANVAS
                                    case 27:
                                        LoadCanvas(band.AddCanvas());
                                        break;

                                    // BAND->ROTATOR
                                    case 28:
                                        // Rotators are accepted in bands and in band headers,
                                        // footers and dividers. LoadChain has no case for them, so
                                        // a Rotator placed directly in a chain is skipped.
                                        LoadRotator(band.AddRotator());
                                        break;

                                    // BAND->CONTAINER
                                    case 29:
                                        LoadContainer(band.AddContainer(GetAttribute("Name", null)));
                                        break;

                                    // BAND->CONDITION
                                    case 30:
                                        // The Container attribute selects an entry of _containers,
                                        // so the container it names must already be in that lookup
                                        // when this Condition start tag is read. Fit is read with
                                        // false as the second argument.
                                        LoadCondition(band.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                                        break;

                                    // BAND->STRETCHER
                                    case 31:
                                        LoadStretcher(band.AddStretcher());
                                        break;

                                    // BAND->DUMMY
                                    case 32:
                                        // Dummy and PageBreak are only added and no loader runs,
                                        // so the reader stays on their start tag. If such an
                                        // element has content, the nodes inside are seen by this
                                        // loop as band children. Its end tag maps to 32 or 33, not
                                        // 1, and is ignored.
                                        band.AddDummy();
                                        break;

                                    // BAND->PAGEBREAK
                                    case 33:
                                        band.AddPageBreak();
                                        break;

                                    // BAND->TOC
                                    case 34:
                                        LoadTOC(band.AddTOC());
                                        break;
                                    
                                    // BAND->INDEX
                                    case 35:
                                        LoadIndex(band.AddIndex());
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Only symbol 1, the Band end tag, stops the loop. End tags of
                                // Dummy, PageBreak or elements whose start tags were skipped leave
                                // inbranch set.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // The collected groups are resolved into typed values here, after both the attributes
            // and any child property elements have been added.
            ContentAlignment alignment = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            // Each resolved group is assigned only when non-null. A group given neither as an
            // attribute nor as a child element therefore leaves the band's existing value in
            // place.
            if (alignment != null) band.Alignment = alignment;
            if (borders != null) band.Borders = borders;
            if (spacings != null) band.Spacings = spacings;
            if (paddings != null) band.Paddings = paddings;
            if (background != null) band.Background = background;
        }

        /// <summary>
        /// Loads a band header into the object the band already holds. Layout is parsed with
        /// Enum.Parse from the attribute text, with "Vertical" passed as the second argument of
        /// GetAttribute. Enum.Parse in this form is case-sensitive and throws ArgumentException for
        /// a name that is not a Layout member, so a misspelt layout stops loading with an
        /// exception.
        /// </summary>
        private void LoadBandHeader(Obmevel.Report.Band.IHeader header)
        {
            // <Header Layout="Vertical" Repeat="true" Height="12" ...other...>
            header.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
            // Repeat and Height pass the header's current values in. Like the layout, they are
            // read before the loop while the reader is still on the Header start tag.
            header.Repeat = GetAttribute("Repeat", header.Repeat);
            header.Height = LoadHeight(header.Height);

            // Property groups are collected the same way as in LoadBand: attribute text first,
            // then the second overload. They are applied only after the content loop.
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                // The header's own end tag maps to 1 in _bandHeaderSymbols. Bands inside this
                // header are read by LoadBand, and any Header of theirs by a further
                // LoadBandHeader call, so inner closing tags are consumed before this loop can see
                // them.
                bool inbranch = true;
                while (inbranch)
                {
                    // Early end of input returns before the header's collected properties are
                    // applied.
                    if (!Next()) return;
                    if (_bandHeaderSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _bandHeaderSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // Symbols 2 to 6 add property groups to the collection, and 7 to
                                // 26 add content to the header. There is no case for Chain,
                                // Condition, Stretcher, Dummy, PageBreak, TOC or Index, so those
                                // elements are skipped inside a header even if their names are in
                                // the table.
                                switch (symbol)
                                {
                                    // HEADER->ALIGNMENT
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;

                                    // HEADER->BORDERS
                                    case 3:
                                        LoadBorders("Borders", "", properties);
                                        break;

                                    // HEADER->SPACINGS
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;

                                    // HEADER->PADDINGS
                                    case 5:
                                        LoadPaddings("Paddings", "", properties);
                                        break;

                                    // HEADER->BACKGROUND
                                    case 6:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // HEADER->QUICKTEXT
                                    case 7:
                                        LoadQuickText(header.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;

                                    // HEADER->QUICKIMAGE
                                    case 8:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadQuickImage(header.AddQuickImage(image));

                                            break;
                                        }

                                    // HEADER->QUICKLIST
                                    case 9:
                                        LoadQuickList(header.AddQuickList());
                                        break;

                                    // HEADER->QUICKTABLE
                                    case 10:
                                        LoadQuickTable(header.AddQuickTable());
                                        break;

                                    // HEADER->TEXT
                                    case 11:
                                        LoadText(header.AddText());
                                        break;

                                    // HEADER->IMAGE
                                    case 12:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadImage(header.AddImage(image));

                                            break;
                                        }

                                    // HEADER->TAGGEDIMAGE
                                    case 13:
                                        LoadMetafile(header.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;

                                    // HEADER->RULE
                                    case 14:
                                        LoadRule(header.AddRule());
                                        break;

                                    // HEADER->GAP
                                    case 15:
                                        LoadGap(header.AddGap());
                                        break;

                                    // HEADER->GROUP
                                    case 16:
                                        LoadGroup(header.AddGroup());
                                        break;

                                    // HEADER->BAND
                                    case 17:
                                        // A header can hold whole bands, and each one goes through
                                        // LoadBand. That band may bring its own header, so the
                                        // recursion nests as deep as the document does.
                                        LoadBand(header.AddBand());
                                        break;

                                    // HEADER->TABLE
                                    case 18:
                                        LoadTable(header.AddTable());
                                        break;

                                    // HEADER->GRID
                                    case 19:
                                        LoadGrid(header.AddGrid());
                                        break;

                                    // HEADER->FLOW
                                    case 20:
                                        LoadFlow(header.AddFlow());
                                        break;

                                    // HEADER->LIST
                                    case 21:
                                        LoadList(header.AddList());
                                        break;

                                    // HEADER->TREE
                                    case 22:
                                        LoadTree(header.AddTree());
                                        break;

                                    // HEADER->SITE
                                    case 23:
                                        LoadSite(header.AddSite());
                                        break;

                                    // HEADER->CANVAS
                                    case 24:
                                        LoadCanvas(header.AddCanvas());
                                        break;

                                    // HEADER->ROTATOR
                                    case 25:
                                        LoadRotator(header.AddRotator());
                                        break;

                                    // HEADER->CONTAINER
                                    case 26:
                                        LoadContainer(header.AddContainer(GetAttribute("Name", null)));
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Only symbol 1, the Header end tag, stops the loop. Headers of
                                // nested bands end inside their own LoadBandHeader call.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // As in LoadBand, only non-null resolved groups replace the header's existing values.
            ContentAlignment alignment = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            if (alignment != null) header.Alignment = alignment;
            if (borders != null) header.Borders = borders;
            if (spacings != null) header.Spacings = spacings;
            if (paddings != null) header.Paddings = paddings;
            if (background != null) header.Background = background;
        }

        /// <summary>
        /// Loads a band footer. It mirrors LoadBandHeader step for step, with _bandFooterSymbols as
        /// the name table and footer as the target, so a change made to one of these loaders is not
        /// picked up by the other. Layout follows the same Enum.Parse rules, so an unknown name
        /// throws.
        /// </summary>
        private void LoadBandFooter(Obmevel.Report.Band.IFooter footer)
        {
            // <Footer Layout="Vertical" Repeat="true" Height="12" ...other...>
            footer.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
            // Repeat and Height take the footer's current values as input and are read before the
            // loop moves the reader.
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);
            footer.Height = LoadHeight(footer.Height);

            // Attribute text and, later, child property elements feed this collection. It is
            // resolved only after the loop.
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // Early end of input returns without applying the footer properties.
                    if (!Next()) return;
                    if (_bandFooterSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _bandFooterSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // Same case set as the band header: 2 to 6 are property groups and
                                // 7 to 26 are content. Anything else is passed over.
                                switch (symbol)
                                {
                                    // FOOTER->ALIGNMENT
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;

                                    // FOOTER->BORDERS
                                    case 3:
                                        LoadBorders("Borders", "", properties);
                                        break;

                                    // FOOTER->SPACINGS
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;

                                    // FOOTER->PADDINGS
                                    case 5:
                                        LoadPaddings("Paddings", "", properties);
                                        break;

                                    // FOOTER->BACKGROUND
                                    case 6:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // FOOTER->QUICKTEXT
                                    case 7:
                                        LoadQuickText(footer.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;

                                    // FOOTER->QUICKIMAGE
                                    case 8:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadQuickImage(footer.AddQuickImage(image));

                                            break;
                                        }

                                    // FOOTER->QUICKLIST
                                    case 9:
                                        LoadQuickList(footer.AddQuickList());
                                        break;

                                    // FOOTER->QUICKTABLE
                                    case 10:
                                        LoadQuickTable(footer.AddQuickTable());
                                        break;

                                    // FOOTER->TEXT
                                    case 11:
                                        LoadText(footer.AddText());
                                        break;

                                    // FOOTER->IMAGE
                                    case 12:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadImage(footer.AddImage(image));

                                            break;
                                        }

                                    // FOOTER->TAGGEDIMAGE
                                    case 13:
                                        LoadMetafile(footer.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;

                                    // FOOTER->RULE
                                    case 14:
                                        LoadRule(footer.AddRule());
                                        break;

                                    // FOOTER->GAP
                                    case 15:
                                        LoadGap(footer.AddGap());
                                        break;

                                    // FOOTER->GROUP
                                    case 16:
                                        LoadGroup(footer.AddGroup());
                                        break;

                                    // FOOTER->BAND
                                    case 17:
                                        // Bands inside a footer are read fully by LoadBand, which
                                        // may load footers of their own.
                                        LoadBand(footer.AddBand());
                                        break;

                                    // FOOTER->TABLE
                                    case 18:
                                        LoadTable(footer.AddTable());
                                        break;

                                    // FOOTER->GRID
                                    case 19:
                                        LoadGrid(footer.AddGrid());
                                        break;

                                    // FOOTER->FLOW
                                    case 20:
                                        LoadFlow(footer.AddFlow());
                                        break;

                                    // FOOTER->LIST
                                    case 21:
                                        LoadList(footer.AddList());
                                        break;

                                    // FOOTER->TREE
                                    case 22:
                                        LoadTree(footer.AddTree());
                                        break;

                                    // FOOTER->SITE
                                    case 23:
                                        LoadSite(footer.AddSite());
                                        break;

                                    // FOOTER->CANVAS
                                    case 24:
                                        LoadCanvas(footer.AddCanvas());
                                        break;

                                    // FOOTER->ROTATOR
                                    case 25:
                                        LoadRotator(footer.AddRotator());
                                        break;

                                    // FOOTER->CONTAINER
                                    case 26:
                                        LoadContainer(footer.AddContainer(GetAttribute("Name", null)));
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Symbol 1 is the Footer end tag here. Footers of nested bands are
                                // consumed by their own LoadBandFooter call.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // Footer property groups, like the others, replace current values only when they
            // resolve to non-null.
            ContentAlignment alignment = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            if (alignment != null) footer.Alignment = alignment;
            if (borders != null) footer.Borders = borders;
            if (spacings != null) footer.Spacings = spacings;
            if (paddings != null) footer.Paddings = paddings;
            if (background != null) footer.Background = background;
        }

        /// <summary>
        /// Loads a band divider with the same structure as the header and footer loaders, reading
        /// Inner where they read Repeat. Layout again comes from Enum.Parse, so its text must name
        /// a Layout member exactly, with matching case.
        /// </summary>
        private void LoadBandDivider(Obmevel.Report.Band.IDivider divider)
        {
            // <Divider Layout="Vertical" Inner="true" Height="12" ...other...>
            divider.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", "Vertical"));
            // Inner and Height pass the divider's current values in and are read while the reader
            // is still on the Divider start tag.
            divider.Inner = GetAttribute("Inner", divider.Inner);
            divider.Height = LoadHeight(divider.Height);

            // Properties from attributes go into the collection first, and child property elements
            // are added during the loop.
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // End of input returns before the divider's properties are applied.
                    if (!Next()) return;
                    if (_bandDividerSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _bandDividerSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // The divider accepts the same children as band headers and
                                // footers, numbered 2 to 26 in _bandDividerSymbols.
                                switch (symbol)
                                {
                                    // DIVIDER->ALIGNMENT
                                    case 2:
                                        LoadAlignment("Alignment", "", properties);
                                        break;

                                    // DIVIDER->BORDERS
                                    case 3:
                                        LoadBorders("Borders", "", properties);
                                        break;

                                    // DIVIDER->SPACINGS
                                    case 4:
                                        LoadSpacings("Spacings", "", properties);
                                        break;

                                    // DIVIDER->PADDINGS
                                    case 5:
                                        LoadPaddings("Paddings", "", properties);
                                        break;

                                    // DIVIDER->BACKGROUND
                                    case 6:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // DIVIDER->QUICKTEXT
                                    case 7:
                                        LoadQuickText(divider.AddQuickText(GetAttribute("Content", string.Empty)));
                                        break;

                                    // DIVIDER->QUICKIMAGE
                                    case 8:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadQuickImage(divider.AddQuickImage(image));

                                            break;
                                        }

                                    // DIVIDER->QUICKLIST
                                    case 9:
                                        LoadQuickList(divider.AddQuickList());
                                        break;

                                    // DIVIDER->QUICKTABLE
                                    case 10:
                                        LoadQuickTable(divider.AddQuickTable());
                                        break;

                                    // DIVIDER->TEXT
                                    case 11:
                                        LoadText(divider.AddText());
                                        break;

                                    // DIVIDER->IMAGE
                                    case 12:
                                        {
                                            string imagesource = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter conv = LoadImageConverter(Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor comp = LoadImageCompressor(Converter.Split(GetAttribute("Compressor", null)));

                                            Obmevel.Graphics.Image image = GetImage(imagesource, conv, comp);
                                            LoadImage(divider.AddImage(image));

                                            break;
                                        }

                                    // DIVIDER->TAGGEDIMAGE
                                    case 13:
                                        LoadMetafile(divider.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                        break;

                                    // DIVIDER->RULE
                                    case 14:
                                        LoadRule(divider.AddRule());
                                        break;

                                    // DIVIDER->GAP
                                    case 15:
                                        LoadGap(divider.AddGap());
                                        break;

                                    // DIVIDER->GROUP
                                    case 16:
                                        LoadGroup(divider.AddGroup());
                                        break;

                                    // DIVIDER->BAND
                                    case 17:
                                        // Bands inside a divider are read fully by LoadBand, which
                                        // may load further dividers of their own.
                                        LoadBand(divider.AddBand());
                                        break;

                                    // DIVIDER->TABLE
                                    case 18:
                                        LoadTable(divider.AddTable());
                                        break;

                                    // DIVIDER->GRID
                                    case 19:
                                        LoadGrid(divider.AddGrid());
                                        break;

                                    // DIVIDER->FLOW
                                    case 20:
                                        LoadFlow(divider.AddFlow());
                                        break;

                                    // DIVIDER->LIST
                                    case 21:
                                        LoadList(divider.AddList());
                                        break;

                                    // DIVIDER->TREE
                                    case 22:
                                        LoadTree(divider.AddTree());
                                        break;

                                    // DIVIDER->SITE
                                    case 23:
                                        LoadSite(divider.AddSite());
                                        break;

                                    // DIVIDER->CANVAS
                                    case 24:
                                        LoadCanvas(divider.AddCanvas());
                                        break;

                                    // DIVIDER->ROTATOR
                                    case 25:
                                        LoadRotator(divider.AddRotator());
                                        break;

                                    // DIVIDER->CONTAINER
                                    case 26:
                                        LoadContainer(divider.AddContainer(GetAttribute("Name", null)));
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Symbol 1 is the Divider end tag. Dividers belonging to nested
                                // bands end inside their own calls.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // Resolved groups are applied last, so child property elements read in the loop are
            // included, and null results keep the divider's current values.
            ContentAlignment alignment = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            if (alignment != null) divider.Alignment = alignment;
            if (borders != null) divider.Borders = borders;
            if (spacings != null) divider.Spacings = spacings;
            if (paddings != null) divider.Paddings = paddings;
            if (background != null) divider.Background = background;
        }
        #endregion

        #region Table
        /// <summary>
        /// Reads a Table element into table. Unlike the band loaders it has no Alignment group, and
        /// it can reset each property group to a freshly constructed object with the value Default.
        /// It can also start from a named pattern in _tablePatterns. Rows are added through
        /// table.AddRow, while header, footer and divider are the table's existing objects.
        /// </summary>
        private void LoadTable(Obmevel.Report.Table.ITable table)
        {
            // <Table Pattern="p" Width="120" Height="30" Borders="All" Spacings="2">...Content...</Table>

            string patternname = GetAttribute("Pattern", null);
            // A missing Pattern attribute, or a name not found in _tablePatterns, is ignored and
            // the table keeps its current settings. The pattern is applied before any other
            // attribute, so Width, Height and the rest are assigned after it and replace any
            // values it gave those properties.
            if (patternname != null && _tablePatterns.ContainsKey(patternname))
            {
                table.ApplyPattern(_tablePatterns[patternname]);
            }
            
            // LoadWidth and LoadHeight receive the current values, which at this point may come
            // from the pattern just applied.
            table.Width = LoadWidth(table.Width);
            table.Height = LoadHeight(table.Height);
            table.KeepSolid = GetAttribute("KeepSolid", table.KeepSolid);
            table.Stretch = GetAttribute("Stretch", table.Stretch);

            PropertyCollection properties = new PropertyCollection();
            // The value Default on a group attribute replaces that group with a new object at once
            // and skips parsing the attribute text. The three-argument calls below still run for
            // every group, and after the loop any non-null result is assigned. So a group reset
            // here is replaced again if GetBorders or its siblings return a value from the
            // collection.
            if (ContainsAttribute("Borders", "Default")) table.Borders = new Borders(); else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));
            if (ContainsAttribute("Spacings", "Default")) table.Spacings = new Spacings(); else LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            if (ContainsAttribute("Paddings", "Default")) table.Paddings = new Paddings(); else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
            if (ContainsAttribute("Background", "Default")) table.Background = new Background(); else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", "Background", properties);

            // A self-closing table has no EndElement, so the loop is skipped. The attribute values
            // gathered above are still applied below.
            if (!_reader.IsEmptyElement)
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // Early end of input returns before the table's collected properties are
                    // assigned.
                    if (!Next()) return;
                    if (_tableSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _tableSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // TABLE->HEADER
                                    case 2:
                                        // Header, Footer and Divider load into the table's
                                        // existing objects, as the band sections do, while each
                                        // Row element adds a new row.
                                        LoadTableHeader(table.Header);
                                        break;

                                    // TABLE->FOOTER
                                    case 3:
                                        LoadTableFooter(table.Footer);
                                        break;

                                    // TABLE->DIVIDER
                                    case 4:
                                        LoadTableDivider(table.Divider);
                                        break;

                                    // TABLE->BORDERS
                                    case 5:
                                        // Property child elements pass an empty second argument
                                        // and add to the same collection as the attributes.
                                        LoadBorders("Borders", "", properties);
                                        break;

                                    // TABLE->SPACINGS
                                    case 6:
                                        LoadSpacings("Spacings", "", properties);
                                        break;

                                    // TABLE->PADDINGS
                                    case 7:
                                        LoadPaddings("Paddings", "", properties);
                                        break;

                                    // TABLE->BACKGROUND
                                    case 8:
                                        LoadBackground("Background", "", properties);
                                        break;

                                    // TABLE->ROW
                                    case 9:
                                        // Each Row start tag adds one row through AddRow before
                                        // LoadTableRow reads it.
                                        LoadTableRow(table.AddRow());
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Only the Table end tag, symbol 1, ends the loop. End tags of
                                // Header, Footer, Divider and Row map to other symbols and are
                                // passed over.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // Table groups are resolved last. Alignment is neither collected nor applied for
            // tables.
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            if (borders != null) table.Borders = borders;
            if (spacings != null) table.Spacings = spacings;
            if (paddings != null) table.Paddings = paddings;
            if (background != null) table.Background = background;
        }

        /// <summary>
        /// Loads a table header into the table's existing header object: Repeat, Height, a vertical
        /// spacings group and cells. Spacings is the only property group, and it uses the vertical
        /// variants of the spacings helpers.
        /// </summary>
        private void LoadTableHeader(Obmevel.Report.Table.IHeader header)
        {
            // <Header Repeat="true" Height="25" Spacings="4">...</Header>
            header.Repeat = GetAttribute("Repeat", header.Repeat);
            header.Height = LoadHeight(header.Height);

            PropertyCollection properties = new PropertyCollection();
            // Spacings="Default" resets the header's spacings to a new VerticalSpacings and skips
            // parsing the attribute text. The call on the next line and any Spacings child still
            // feed the collection, and a non-null result is assigned after the loop.
            if (ContainsAttribute("Spacings", "Default")) header.Spacings = new VerticalSpacings(); else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadVerticalSpacings("Spacings", "Spacings", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // End of input returns before the header's spacings are applied.
                    if (!Next()) return;
                    if (_tableHeaderSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _tableHeaderSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // Symbol 2 is a Spacings child and 3 is a Cell. Each Cell adds a
                                // new cell through AddCell before LoadTableCell reads it, and
                                // other names are passed over.
                                switch (symbol)
                                {
                                    // HEADER->SPACINGS
                                    case 2:
                                        LoadVerticalSpacings("Spacings", "", properties);
                                        break;

                                    // HEADER->CELL
                                    case 3:
                                        LoadTableCell(header.AddCell());
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // The table header's end tag is symbol 1 in _tableHeaderSymbols.
                                // Cell end tags map to 3 and do not stop the loop.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // Spacings replace the header's current value only when they resolve to non-null.
            VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
            if (spacings != null) header.Spacings = spacings;
        }

        /// <summary>
        /// Loads a table footer exactly like LoadTableHeader, with footer as the target and
        /// _tableFooterSymbols as the name table.
        /// </summary>
        private void LoadTableFooter(Obmevel.Report.Table.IFooter footer)
        {
            // <Footer Repeat="true" Height="25" Spacings="4">...</Footer>
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);
            footer.Height = LoadHeight(footer.Height);

            PropertyCollection properties = new PropertyCollection();
            // Default handling for Spacings matches the table header: an immediate reset, which a
            // non-null value from the collection can still replace after the loop.
            if (ContainsAttribute("Spacings", "Default")) footer.Spacings = new VerticalSpacings(); else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadVerticalSpacings("Spacings", "Spacings", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // End of input returns before the footer's spacings are applied.
                    if (!Next()) return;
                    if (_tableFooterSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _tableFooterSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // Symbol 2 feeds the spacings collection and 3 adds a cell.
                                // Nothing else is handled inside a table footer.
                                switch (symbol)
                                {
                                    // FOOTER->SPACINGS
                                    case 2:
                                        LoadVerticalSpacings("Spacings", "", properties);
                                        break;

                                    // FOOTER->CELL
                                    case 3:
                                        LoadTableCell(footer.AddCell());
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // The end tag mapped to 1 closes the footer. Cell end tags do not.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // Non-null spacings replace the footer's current spacings.
            VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
            if (spacings != null) footer.Spacings = spacings;
        }

        /// <summary>
        /// Loads a table divider. It reads Inner where the table header and footer read Repeat, and
        /// otherwise follows the same steps.
        /// </summary>
        private void LoadTableDivider(Obmevel.Report.Table.IDivider divider)
        {
            // <Divider Inner="true" Height="25" Spacings="2">...</Divider>
            divider.Inner = GetAttribute("Inner", divider.Inner);
            divider.Height = LoadHeight(divider.Height);

            PropertyCollection properties = new PropertyCollection();
            // Spacings="Default" resets the divider's spacings to a new VerticalSpacings. The
            // collection may still supply a value, which is assigned after the loop.
            if (ContainsAttribute("Spacings", "Default")) divider.Spacings = new VerticalSpacings(); else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
            LoadVerticalSpacings("Spacings", "Spacings", properties);

            // Does the element contain content?
            if (_reader.IsEmptyElement)
            {
                // Empty element; no content.
                // Use default values.
            }
            else
            {
                bool inbranch = true;
                while (inbranch)
                {
                    // End of input returns before the divider's spacings are applied.
                    if (!Next()) return;
                    if (_tableDividerSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _tableDividerSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            // Start Of Element
                            case XmlNodeType.Element:
                                // Spacings children and Cell children are the only contents
                                // handled for a table divider.
                                switch (symbol)
                                {
                                    // DIVIDER->SPACINGS
                                    case 2:
                                        LoadVerticalSpacings("Spacings", "", properties);
                                        break;

                                    // DIVIDER->CELL
                                    case 3:
                                        LoadTableCell(divider.AddCell());
                                        break;
                                }
                                break;

                            // End Of Element
                            case XmlNodeType.EndElement:
                                // Only the Divider end tag, symbol 1, ends the loop.
                                if (symbol == 1)
                                {
                                    inbranch = false;
                                }
                                break;
                        }
                    }
                }
            }

            // The resolved spacings, if non-null, become the divider's spacings. Otherwise the
            // value from the reset or the earlier one stays.
            VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
            if (spacings != null) divider.Spacings = spacings;
        }
        #endregion
    }
    #endregion
}
