/*
 * Reads the body and section parts of an XML report definition and builds the matching report
 * objects. Each Load method advances the shared `_reader` with `Next()` and looks up the current
 * tag name in its own symbol table. On an opening tag it adds a child to the current target and
 * hands the cursor to that child's loader. It returns when a closing tag whose symbol is 1
 * arrives. A section's page settings are gathered into a `PropertyCollection` from a shorthand
 * attribute, dotted attributes and child elements, and are applied to the section only by
 * `UpdateProperties`. Attributes must be read before the cursor moves, because `GetAttribute`
 * reads whatever node `_reader` is on.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Security.Cryptography.X509Certificates;
using Obmevel.AGraph.PDF.Special;
using Obmevel.Graphics.Math;
using Obmevel.Report.Chart.Hot;
using Obmevel.Report.Geometry;
using Obmevel.Report.Page;
using Obmevel.Report.Section;
using PageOrientation=Obmevel.Report.Section.PageOrientation;
using Obmevel.Utils;
using Converter=Obmevel.Utils.Converter;
using Container=Obmevel.Report.Container.Container;
using IContainer=Obmevel.Report.Container.IContainer;
using IGap=Obmevel.Report.Container.IGap;
using IGroup=Obmevel.Report.Container.IGroup;
using IChain=Obmevel.Report.Container.IChain;
using IBand=Obmevel.Report.Container.IBand;
using ITable=Obmevel.Report.Container.ITable;
using IGrid=Obmevel.Report.Container.IGrid;
using IFlow=Obmevel.Report.Container.IFlow;
using IList=Obmevel.Report.Container.IList;
using ITree=Obmevel.Report.Container.ITree;
using ISite=Obmevel.Report.Container.ISite;
using ICanvas=Obmevel.Report.Container.ICanvas;
using IRotator=Obmevel.Report.Container.IRotator;
using ICondition=Obmevel.Report.Container.ICondition;
using IStretcher=Obmevel.Report.Container.IStretcher;
using IText=Obmevel.Report.Graph.IText;
using IImage=Obmevel.Report.Graph.IImage;
using IMetafile=Obmevel.Report.Graph.IMetafile;
using IRule=Obmevel.Report.Graph.IRule;
using ILegend=Obmevel.Report.Chart.ILegend;
using IBar=Obmevel.Report.Chart.IBar;
using ILine=Obmevel.Report.Chart.ILine;
using IRadar=Obmevel.Report.Chart.IRadar;
using IPie=Obmevel.Report.Chart.IPie;
using IScatterPlot=Obmevel.Report.Chart.IScatterPlot;
using IBubbleChart=Obmevel.Report.Chart.IBubbleChart;
using IOhlc=Obmevel.Report.Chart.IOhlc;
using ICandlestick=Obmevel.Report.Chart.ICandlestick;
using ILabel=Obmevel.Report.Shapes.ILabel;
using ILine2D=Obmevel.Report.Shapes.ILine2D;
using IPolyline=Obmevel.Report.Shapes.IPolyline;
using IPolygon=Obmevel.Report.Shapes.IPolygon;
using IRectangle=Obmevel.Report.Shapes.IRectangle;
using IEllipse=Obmevel.Report.Shapes.IEllipse;
using IArc=Obmevel.Report.Shapes.IArc;
using IPie2D=Obmevel.Report.Shapes.IPie2D;
using IPath=Obmevel.Report.Shapes.IPath;
using IQuickText=Obmevel.Report.Bareboned.IQuickText;
using IQuickImage=Obmevel.Report.Bareboned.IQuickImage;
using IQuickList=Obmevel.Report.Bareboned.IQuickList;
using IQuickTable=Obmevel.Report.Bareboned.IQuickTable;
using IBox=Obmevel.Report.Shapes.Decorators.IBox;
using IStroke=Obmevel.Report.Shapes.Decorators.IStroke;
using IWater=Obmevel.Report.Shapes.Decorators.IWater;
using IGuilloche=Obmevel.Report.Shapes.Decorators.IGuilloche;
using Obmevel.Report.Framed;
using Obmevel.Graphics;
using Obmevel.Graphics.Barcodes;
using Obmevel.Graphics.Image.Converters;
using Obmevel.Graphics.Image.Compressors;
using Obmevel.Report.Chart.Modeling;
using Obmevel.Report.Chart.Organization;
using Obmevel.Report.Body;
using Obmevel.Report.Body.Table;
using Obmevel.Report.Bareboned.Text;
using Obmevel.Report.Body.Decoration;
using Obmevel.Report.Content;
using Obmevel.Security.Cryptography;
using Obmevel.Report.Provider;
using Obmevel.Report.Section.Numbering;
using Obmevel.Graphics.DataTransfer;


namespace Obmevel.Report.IO.XML
{
    internal partial class Reader
    {
        #region Body
        /// <summary>
        /// Fills `_container` with the items nested in the current body element. It dispatches each
        /// known opening tag to an `Add...` call on `_container`, then passes the new item to its
        /// loader, which reads the rest of that item's subtree. Because each loader consumes its
        /// own subtree, the loop sees only direct children, plus any tags the loaders leave behind.
        /// Tags missing from `_bodySymbols` are passed over, so unknown markup inside a body is
        /// ignored, not rejected.
        /// </summary>
        private void LoadBody()
        {
            // With no target container the method returns before moving the cursor, so the body's
            // children are not consumed here and are met by the caller's loop instead.
            if (_container==null) return;
            // A self-closing body tag has no end tag, so the loop below would never see the
            // symbol-1 closing element. Returning here keeps the cursor on the body tag.
            if (_reader.IsEmptyElement) return;

            // Returns when the closing body tag is reached. If `Next()` reports no more input
            // first, the loop also stops.
            while (Next())
            {
                // The symbol-table check comes before the indexer use further down, so the
                // dictionary lookups in both switch branches only run for known names.
                if (!_bodySymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        // Symbol 1 is the body tag itself and is handled only on its closing tag.
                        // Values 2 to 23 each select one kind of child item.
                        switch(_bodySymbols[_reader.Name])
                        {
                            case 2:
                                LoadText(_container.AddText());
                                break;
                            case 3:
                                // An image is built before it is added. The `Source` path plus the
                                // converter and compressor, each parsed from an attribute split by
                                // `Converter.Split`, go to `GetImage`. The image is passed to
                                // `AddImage` and then loaded.
                                string path=GetAttribute("Source",(string)null);
                                Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                Image image=GetImage(path,converter,compressor);
                                LoadImage(_container.AddImage(image));
                                break;
                            case 4:
                                LoadMetafile(_container.AddMetafile(GetMetafile(GetAttribute("Source",(string)null))));
                                break;
                            case 5:
                                LoadRule(_container.AddRule());
                                break;
                            case 6:
                                LoadGap(_container.AddGap());
                                break;
                            case 7:
                                LoadGroup(_container.AddGroup());
                                break;
                            case 8:
                                LoadChain(_container.AddChain());
                                break;
                            case 9:
                                LoadBand(_container.AddBand());
                                break;
                            case 10:
                                LoadTable(_container.AddTable());
                                break;
                            case 11:
                                LoadGrid(_container.AddGrid());
                                break;
                            case 12:
                                LoadFlow(_container.AddFlow());
                                break;
                            case 13:
                                LoadList(_container.AddList());
                                break;
                            case 14:
                                LoadTree(_container.AddTree());
                                break;
                            case 15:
                                LoadSite(_container.AddSite());
                                break;
                            case 16:
                                LoadCanvas(_container.AddCanvas());
                                break;
                            case 17:
                                LoadRotator(_container.AddRotator());
                                break;
                            case 18:
                                // The `Name` attribute is passed when the container is created. It
                                // is read before `LoadContainer` moves the cursor into the
                                // element.
                                LoadContainer(_container.AddContainer(GetAttribute("Name",(string)null)));
                                break;
                            case 19:
                                // The target of a condition is fetched from `_containers` by the
                                // `Container` attribute's value. That name must already be present
                                // in `_containers` when this tag is read. `Fit` defaults to false.
                                LoadCondition(_container.AddCondition(_containers[GetAttribute("Container",(string)null)],GetAttribute("Fit",false)));
                                break;
                            case 20:
                                LoadStretcher(_container.AddStretcher());
                                break;
                            case 21:
                                // A page break carries no further data, so no loader is called and
                                // the cursor stays on this tag.
                                _container.AddPageBreak();
                                break;
                            case 22:
                                LoadTOC(_container.AddTOC());
                                break;
                            case 23:
                                LoadIndex(_container.AddIndex());
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only the body's own closing tag ends the method. Closing tags of other
                        // known names are passed over.
                        if (_bodySymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }
		#endregion


        #region Sections
        /// <summary>
        /// Walks the children of the sections element and loads one section for each child whose
        /// symbol is 2. It stops at the sections closing tag (symbol 1).
        /// </summary>
        private void LoadSections()
        {

            // A self-closing sections tag holds no sections, and it produces no closing tag for
            // the loop to stop on.
            if (_reader.IsEmptyElement) return;

            while (Next())
            {
                if (!_sectionsSymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch(_sectionsSymbols[_reader.Name])
                        {
                            // `LoadSection` reads the section's attributes and children and leaves
                            // the cursor on that section's closing tag.
                            case 2: LoadSection();
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // The closing tag of a nested section has symbol 1 in `_sectionSymbols`,
                        // not here, so only the sections closing tag ends this loop.
                        if (_sectionsSymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }

        /// <summary>
        /// Adds one section to `_report` and fills it from the current element. Attributes are read
        /// first; child elements follow. Page settings build up in a local `PropertyCollection`,
        /// which is applied before each page and once more at the end.
        /// </summary>
        private void LoadSection()
        {
            ISection section=_report.AddSection();
            // `Flip` defaults to false when the attribute is absent.
            section.Flip=GetAttribute("Flip",false);

            // `Enum.Parse` is case-sensitive here and throws `ArgumentException` for a value that
            // is not a `PageOrientation` member name. With no attribute, "Portrait" is parsed.
            section.PageOrientation=(PageOrientation)Enum.Parse(typeof(PageOrientation),GetAttribute("PageOrientation","Portrait"));

            // Collects page settings under keys such as "PageSize.Width" until `UpdateProperties`
            // copies them to the section. Only categories that got at least one key are applied
            // there.
            PropertyCollection properties=new PropertyCollection();

            // Each page setting is read in two steps. The shorthand attribute, split into parts,
            // comes first. The dotted attributes on the same element, such as `PageSize.Width`,
            // come second, so they are written after the shorthand values for the same keys.
            LoadPageSize("PageSize",properties,Converter.Split(GetAttribute("PageSize",(string)null)));
            LoadPageSize("PageSize","PageSize",properties);

            // Same two-step pattern as the page size: shorthand attribute first, then
            // `PageAlignment.` prefixed attributes.
            LoadAlignment("PageAlignment",properties,Converter.Split(GetAttribute("PageAlignment",(string)null)));
            LoadAlignment("PageAlignment","PageAlignment",properties);

            // Borders follow the same shorthand-then-dotted order into the `PageBorders.` keys.
            LoadBorders("PageBorders",properties,Converter.Split(GetAttribute("PageBorders",(string)null)));
            LoadBorders("PageBorders","PageBorders",properties);

            // Spacings follow the same shorthand-then-dotted order into the `PageSpacings.` keys.
            LoadSpacings("PageSpacings",properties,Converter.Split(GetAttribute("PageSpacings",(string)null)));
            LoadSpacings("PageSpacings","PageSpacings",properties);

            // Paddings follow the same shorthand-then-dotted order into the `PagePaddings.` keys.
            LoadPaddings("PagePaddings",properties,Converter.Split(GetAttribute("PagePaddings",(string)null)));
            LoadPaddings("PagePaddings","PagePaddings",properties);

            // Background follows the same shorthand-then-dotted order. It is the last page setting
            // read from the section's own attributes.
            LoadBackground("PageBackground",properties,Converter.Split(GetAttribute("PageBackground",(string)null)));
            LoadBackground("PageBackground","PageBackground",properties);

            // A self-closing section has no children. It falls through to the final
            // `UpdateProperties`, so its attribute settings still reach the section.
            if (!_reader.IsEmptyElement) 
            {
                // Loop flag, cleared on the section's closing tag. Using a flag lets the method
                // reach the trailing `UpdateProperties` instead of returning from inside the
                // switch.
                bool bEnd=true;
                while (bEnd)
                {
                    // When the input ends before the closing tag, the method returns here, so the
                    // trailing `UpdateProperties` call is not reached.
                    if (!Next()) return;
                    if (!_sectionSymbols.ContainsKey(_reader.Name)) continue;

                    switch(_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch(_sectionSymbols[_reader.Name])
                            {
                                // Cases 2 to 7 are page-setting child elements. An empty path
                                // makes the loader read plain attribute names such as `Width` from
                                // the child tag. These go into the same keys as the section
                                // attributes and are written after them.
                                case 2: LoadPageSize("PageSize","",properties);
                                    break;
                                case 3: LoadAlignment("PageAlignment","",properties);
                                    break;
                                case 4: LoadBorders("PageBorders","",properties);
                                    break;
                                case 5: LoadSpacings("PageSpacings","",properties);
                                    break;
                                case 6: LoadPaddings("PagePaddings","",properties);
                                    break;
                                case 7: LoadBackground("PageBackground","",properties);
                                    break;

                                // Page numbering is built from this child element and replaces any
                                // earlier value, so the last such child wins.
                                case 8: section.PageNumbering=LoadPageNumbering();
                                    break;
                                // Line numbering reads only attributes and leaves the cursor on
                                // its tag. Any children it has are met by this loop and ignored
                                // unless their names are in `_sectionSymbols`.
                                case 9: section.LineNumbering=LoadLineNumbering();
                                    break;
                                // Headers, footers, stationery and decorations are added to the
                                // section. Each loader consumes its element's subtree.
                                case 10: LoadHeader(section.AddHeader());
                                    break;
                                case 11: LoadFooter(section.AddFooter());
                                    break;
                                case 12: LoadStationery(section.AddStationery());
                                    break;
                                case 13: LoadDecoration(section.AddDecoration());
                                    break;
                                // The page settings gathered so far are pushed onto the section
                                // before the page is added. A page therefore follows settings that
                                // appear before it. Settings after it reach the section only at
                                // the next page or at the end.
                                case 14:
                                    UpdateProperties(section,properties);
                                    LoadPage(section.AddPage());
                                    break;
                                case 15: LoadSegment(section.AddSegment());
                                    break;
                                // Quick text takes its text from the `Content` attribute, with an
                                // empty string as the default.
                                case 16: LoadQuickText(section.AddQuickText(GetAttribute("Content",string.Empty)));
                                    break;
                                case 17:
                                    // The same image-building steps as in the body are used here
                                    // for a quick image.
                                    string path=GetAttribute("Source",(string)null);
                                    Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                    Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                    Image image=GetImage(path,converter,compressor);
                                    LoadQuickImage(section.AddQuickImage(image));
                                    break;
                                case 18: LoadQuickList(section.AddQuickList());
                                    break;
                                case 19: LoadQuickTable(section.AddQuickTable());
                                    break;

                                // Cases 20 to 41 match `LoadBody`'s cases 2 to 23 in the same
                                // order, shifted by 18, but add items straight to the section.
                                case 20: LoadText(section.AddText());
                                    break;
                                case 21:
                                    // Suffixed names keep these locals apart from those declared
                                    // in case 17, since all cases share one switch scope.
                                    string path1=GetAttribute("Source",(string)null);
                                    Graphics.Image.Converters.Converter converter1=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                    Compressor compressor1=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                    Image image1=GetImage(path1,converter1,compressor1);
                                    LoadImage(section.AddImage(image1));
                                    break;
                                case 22: LoadMetafile(section.AddMetafile(GetMetafile(GetAttribute("Source",(string)null))));
                                    break;
                                case 23: LoadRule(section.AddRule());
                                    break;
                                case 24: LoadGap(section.AddGap());
                                    break;
                                case 25: LoadGroup(section.AddGroup());
                                    break;
                                case 26: LoadChain(section.AddChain());
                                    break;
                                case 27: LoadBand(section.AddBand());
                                    break;
                                case 28: LoadTable(section.AddTable());
                                    break;
                                case 29: LoadGrid(section.AddGrid());
                                    break;
                                case 30: LoadFlow(section.AddFlow());
                                    break;
                                case 31: LoadList(section.AddList());
                                    break;
                                case 32: LoadTree(section.AddTree());
                                    break;
                                case 33: LoadSite(section.AddSite());
                                    break;
                                case 34: LoadCanvas(section.AddCanvas());
                                    break;
                                case 35: LoadRotator(section.AddRotator());
                                    break;
                                case 36: LoadContainer(section.AddContainer(GetAttribute("Name",(string)null)));
                                    break;
                                // As in the body, the condition's target is looked up in
                                // `_containers` by name. It must already be known when this tag is
                                // read.
                                case 37: LoadCondition(section.AddCondition(_containers[GetAttribute("Container",(string)null)],GetAttribute("Fit",false)));
                                    break;
                                case 38: LoadStretcher(section.AddStretcher());
                                    break;
                                case 39: section.AddPageBreak();
                                    break;
                                case 40: LoadTOC(section.AddTOC());
                                    break;
                                case 41: LoadIndex(section.AddIndex());
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                            // Only the section's own closing tag clears the flag. Closing tags of
                            // the page-setting children (symbols 2 to 7) have no action here.
                            if (_sectionSymbols[_reader.Name]==1) bEnd=false;
                            break;
                    }
                }
            }
            // Applies the final state of the collected page settings, including any that came
            // after the last page.
            UpdateProperties(section,properties);
        }

        /// <summary>
        /// Turns the collected keys into typed page-setting objects and assigns only those that are
        /// not null. A section keeps its current value for any category the XML never mentioned.
        /// </summary>
        private void UpdateProperties(ISection section, PropertyCollection properties)
        {
            // Each `Get...` call returns null when none of its category's keys was set. For
            // example, a section with only a `PageBorders` attribute changes only `PageBorders`.
            PageSize pagesize=GetPageSize("PageSize",properties);
            ContentAlignment contentalignment=GetContentAlignment("PageAlignment",properties);
            Borders borders=GetBorders("PageBorders",properties);
            Spacings spacings=GetSpacings("PageSpacings",properties);
            Paddings paddings=GetPaddings("PagePaddings",properties);
            Background background=GetBackground("PageBackground",properties);

            // The null checks stop an absent setting from overwriting the section's existing
            // value.
            if (pagesize!=null) section.PageSize=pagesize;
            if (contentalignment!=null) section.PageAlignment=contentalignment;
            if (borders!=null) section.PageBorders=borders;
            if (spacings!=null) section.PageSpacings=spacings;
            if (paddings!=null) section.PagePaddings=paddings;
            if (background!=null) section.PageBackground=background;
        }
		#endregion


        #region Page attributes
        /// <summary>
        /// Stores a page size given as split shorthand parts. One part is a named size looked up in
        /// `PageSizes`. Two parts are width and height, each converted by `Converter.ToPoints`. Any
        /// other count stores nothing.
        /// </summary>
        private void LoadPageSize(string category, PropertyCollection properties, string[] values)
        {
            // A missing attribute reaches here as null or empty parts and leaves the collection
            // unchanged.
            if (values==null || values.Length==0) return;

            // The category becomes a key prefix, so "PageSize" yields keys "PageSize.Width" and
            // "PageSize.Height".
            category+=".";

            switch(values.Length)
            {
                case 1:

                    // Only a name that `PageSizes.GetPageSize` recognises stores values. For an
                    // unknown name it returns null here and nothing is stored.
                    PageSize pagesize=PageSizes.GetPageSize(values[0]);
                    if (pagesize!=null)
                    {
                        properties.SetValue(category+"Width",pagesize.Width);
                        properties.SetValue(category+"Height",pagesize.Height);
                    }
                    break;

                // Two parts are taken in order as width, then height. Three or more parts match no
                // case and are ignored.
                case 2:
                    properties.SetValue(category+"Width",Converter.ToPoints(values[0]));
                    properties.SetValue(category+"Height",Converter.ToPoints(values[1]));
                    break;
            }
        }

        /// <summary>
        /// Stores a page size from separate width and height attributes on the current node. The
        /// `path` argument selects the attribute names, for example "PageSize" gives
        /// `PageSize.Width`, while an empty path gives plain `Width` for a child element.
        /// </summary>
        private void LoadPageSize(string category, string path, PropertyCollection properties)
        {
            category+=".";
            // An empty path adds no dot, so attribute names stay unprefixed instead of becoming
            // ".Width".
            if (path!="") path+=".";

            // A key is written only when its attribute exists. An absent attribute therefore never
            // overwrites a value stored earlier from the shorthand.
            if (ContainsAttribute(path+"Width")) properties.SetValue(category+"Width",GetAttribute(path+"Width",PageSizes.Letter.Width));
            if (ContainsAttribute(path+"Height")) properties.SetValue(category+"Height",GetAttribute(path+"Height",PageSizes.Letter.Height));
        }

        /// <summary>
        /// Builds a `PageSize` from the "Width" and "Height" keys under `category`, or returns null
        /// when neither key was stored.
        /// </summary>
        private PageSize GetPageSize(string category, PropertyCollection properties)
        {
            category+=".";
            // One dimension is enough to produce a size. The missing one comes from
            // `PageSizes.Letter`.
            if (properties.ContainsKey(category+"Width") || properties.ContainsKey(category+"Height"))
            {
                // For example, if only "PageSize.Height" is 500, the result is Letter width by
                // 500.
                float width=properties.GetValue(category+"Width",PageSizes.Letter.Width);
                float height=properties.GetValue(category+"Height",PageSizes.Letter.Height);
                return new PageSize(width,height);
            }
            // Null tells `UpdateProperties` to leave the section's page size as it is.
            return null;
        }
        #endregion


        #region Page Numbering
        /// <summary>
        /// Builds a page-numbering object from the current element's attributes and from any
        /// `Alignment` child elements. Each attribute falls back to the new object's own default
        /// when absent. The collected alignment is applied only after the element has been fully
        /// read.
        /// </summary>
        private PageNumbering LoadPageNumbering()
        {
            PageNumbering pagenumbering=new PageNumbering();
            // `LoadStyle` receives the default style, and its result replaces it.
            pagenumbering.Style=LoadStyle(pagenumbering.Style);
            pagenumbering.Template=GetAttribute("Template",pagenumbering.Template);
            // The format is parsed by member name, case-sensitively, with "Decimal" as the
            // default. A value that is not a `PageNumberFormat` member name makes `Enum.Parse`
            // throw.
            pagenumbering.Format=(Obmevel.Report.Section.Numbering.PageNumberFormat)Enum.Parse(typeof(Obmevel.Report.Section.Numbering.PageNumberFormat),GetAttribute("Format","Decimal"));
            pagenumbering.First=GetAttribute("First",pagenumbering.First);
            pagenumbering.Continue=GetAttribute("Continue",pagenumbering.Continue);
            pagenumbering.SkipFirst=GetAttribute("SkipFirst",pagenumbering.SkipFirst);
            pagenumbering.OffsetX=GetAttribute("OffsetX",pagenumbering.OffsetX);
            pagenumbering.OffsetY=GetAttribute("OffsetY",pagenumbering.OffsetY);

            // The alignment uses the same two-step pattern as section page settings: split
            // shorthand first, then `Alignment.` prefixed attributes.
            PropertyCollection properties=new PropertyCollection();
            LoadAlignment("Alignment",properties,Converter.Split(GetAttribute("Alignment",(string)null)));
            LoadAlignment("Alignment","Alignment",properties);

            // A self-closing numbering tag skips the loop and goes straight to applying the
            // alignment from its attributes.
            if (!_reader.IsEmptyElement) 
            {
                bool bEnd=true;
                while (bEnd)
                {
                    // If the input ends early, the object is returned as it stands, without the
                    // alignment step below.
                    if (!Next()) return pagenumbering;
                    if (!_pageNumberingSymbols.ContainsKey(_reader.Name)) continue;

                    switch(_reader.NodeType)
                    {
                        case XmlNodeType.Element:
                            switch(_pageNumberingSymbols[_reader.Name])
                            {
                                // An `Alignment` child is read with an empty path, so its plain
                                // attribute names feed the same "Alignment." keys and are written
                                // after the ones taken from attributes.
                                case 2: LoadAlignment("Alignment","",properties);
                                    break;
                            }
                            break;
                        case XmlNodeType.EndElement:
                             if (_pageNumberingSymbols[_reader.Name]==1) bEnd=false;
                            break;
                    }
                }
            }

            // A null result means no alignment key was stored. The numbering then keeps its
            // default alignment.
            PageNumberAlignment pagenumberalignment=GetPageNumberAlignment("Alignment",properties);
            if (pagenumberalignment!=null) pagenumbering.Alignment=pagenumberalignment;

            // The cursor now rests on the numbering's closing tag, or on the tag itself if it was
            // self-closing, which suits the caller's loop.
            return pagenumbering;
        }
		#endregion


        #region Line Numbering
        /// <summary>
        /// Builds line numbering from attributes only, with each value defaulting to the new
        /// object's own. Unlike page numbering it reads no child elements and does not move the
        /// cursor.
        /// </summary>
        private Obmevel.Report.Section.LineNumbering LoadLineNumbering()
        {
            Obmevel.Report.Section.LineNumbering linenumbering=new Obmevel.Report.Section.LineNumbering();
            // `LoadStyle` starts from the object's default style and returns the style to keep.
            linenumbering.Style=LoadStyle(linenumbering.Style);
            linenumbering.First=GetAttribute("First",linenumbering.First);
            linenumbering.Continue=GetAttribute("Continue",linenumbering.Continue);
            linenumbering.OffsetX=GetAttribute("OffsetX",linenumbering.OffsetX);
            linenumbering.OffsetY=GetAttribute("OffsetY",linenumbering.OffsetY);

            // The caller's loop carries on from the line-numbering tag. Any children it has are
            // seen there and skipped if unknown.
            return linenumbering;
        }
        #endregion


        #region Headers
        /// <summary>
        /// Fills a header with positioned items and shapes until the header's closing tag. Items
        /// take `Left`, `Top` and `Angle` attributes, each defaulting to 0, as placement arguments.
        /// Shapes are added through `header.Shapes` with no placement, and their own loaders read
        /// their geometry.
        /// </summary>
        private void LoadHeader(IHeader header)
        {
            // `Height` defaults to 0, not to the header's current value, so a header without the
            // attribute gets height 0. `Repeat` below keeps its current value instead.
            header.Height=GetAttribute("Height",0f);
            header.Repeat=GetAttribute("Repeat",header.Repeat);

            // The height and repeat flag are set even for a self-closing header. Such a header has
            // no closing tag for the loop to stop on, so the method returns here.
            if (_reader.IsEmptyElement) return;

            while (Next())
            {
                if (!_headerSymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch(_headerSymbols[_reader.Name])
                        {
                            // Placement attributes are read from the item's own tag before its
                            // loader moves the cursor into it.
                            case 2: LoadText(header.AddText(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 3:
                                string path=GetAttribute("Source",(string)null);
                                Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                Image image=GetImage(path,converter,compressor);
                                // The image is built from source, converter and compressor first,
                                // then added with its placement.
                                LoadImage(header.AddImage(image,GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 4: LoadMetafile(header.AddMetafile(GetMetafile(GetAttribute("Source",(string)null)),GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 5: LoadRule(header.AddRule(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 6: LoadGroup(header.AddGroup(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 7: LoadBand(header.AddBand(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 8: LoadTable(header.AddTable(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 9: LoadGrid(header.AddGrid(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 10: LoadFlow(header.AddFlow(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 11: LoadList(header.AddList(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 12: LoadTree(header.AddTree(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 13: LoadSite(header.AddSite(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;

                            // Cases 14 to 22 add shapes. Canvas, at 23, comes after them and is a
                            // positioned item again.
                            case 14: LoadLabel(header.Shapes.AddLabel());
                                break;
                            case 15: LoadLine(header.Shapes.AddLine());
                                break;
                            case 16: LoadPolyline(header.Shapes.AddPolyline());
                                break;
                            case 17: LoadPolygon(header.Shapes.AddPolygon());
                                break;
                            case 18: LoadRectangle(header.Shapes.AddRectangle());
                                break;
                            case 19: LoadEllipse(header.Shapes.AddEllipse());
                                break;
                            case 20: LoadArc(header.Shapes.AddArc());
                                break;
                            case 21: LoadPie(header.Shapes.AddPie());
                                break;
                            case 22: LoadPath(header.Shapes.AddPath());
                                break;
                            case 23: LoadCanvas(header.AddCanvas(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only the header's own closing tag ends the method. Closing tags of other
                        // known names are passed over.
                        if (_headerSymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }

        /// <summary>
        /// Uses the same layout and symbol numbering as `LoadHeader`, but takes its names from
        /// `_footerSymbols` and adds everything to the footer.
        /// </summary>
        private void LoadFooter(IFooter footer)
        {
            // As with headers, a footer without a `Height` attribute gets height 0.
            footer.Height=GetAttribute("Height",0f);
            footer.Repeat=GetAttribute("Repeat",footer.Repeat);

            // A self-closing footer keeps its height and repeat values and returns without
            // looping.
            if (_reader.IsEmptyElement) return;

            while (Next())
            {
                if (!_footerSymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch(_footerSymbols[_reader.Name])
                        {
                            case 2: LoadText(footer.AddText(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 3:
                                string path=GetAttribute("Source",(string)null);
                                Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                Image image=GetImage(path,converter,compressor);
                                LoadImage(footer.AddImage(image,GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 4: LoadMetafile(footer.AddMetafile(GetMetafile(GetAttribute("Source",(string)null)),GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 5: LoadRule(footer.AddRule(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 6: LoadGroup(footer.AddGroup(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 7: LoadBand(footer.AddBand(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 8: LoadTable(footer.AddTable(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 9: LoadGrid(footer.AddGrid(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 10: LoadFlow(footer.AddFlow(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 11: LoadList(footer.AddList(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 12: LoadTree(footer.AddTree(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 13: LoadSite(footer.AddSite(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;

                            case 14: LoadLabel(footer.Shapes.AddLabel());
                                break;
                            case 15: LoadLine(footer.Shapes.AddLine());
                                break;
                            case 16: LoadPolyline(footer.Shapes.AddPolyline());
                                break;
                            case 17: LoadPolygon(footer.Shapes.AddPolygon());
                                break;
                            case 18: LoadRectangle(footer.Shapes.AddRectangle());
                                break;
                            case 19: LoadEllipse(footer.Shapes.AddEllipse());
                                break;
                            case 20: LoadArc(footer.Shapes.AddArc());
                                break;
                            case 21: LoadPie(footer.Shapes.AddPie());
                                break;
                            case 22: LoadPath(footer.Shapes.AddPath());
                                break;
                            case 23: LoadCanvas(footer.AddCanvas(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Stops at the footer's closing tag, leaving the cursor there for the
                        // section loop.
                        if (_footerSymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }
        #endregion


        #region Stationeries
        /// <summary>
        /// Fills a stationery element with positioned items and shapes, using the same case numbers
        /// as headers and footers. Stationery has no height; only its `Repeat` flag is read from
        /// attributes.
        /// </summary>
        private void LoadStationery(IStationery stationery)
        {
            // `Repeat` keeps the stationery's current value when the attribute is absent.
            stationery.Repeat=GetAttribute("Repeat",stationery.Repeat);

            // A self-closing stationery tag has no children and no closing tag to wait for.
            if (_reader.IsEmptyElement) return;

            while (Next())
            {
                if (!_stationerySymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch(_stationerySymbols[_reader.Name])
                        {
                            // Placement defaults to left 0, top 0 and angle 0 when the attributes
                            // are missing.
                            case 2: LoadText(stationery.AddText(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 3:
                                string path=GetAttribute("Source",(string)null);
                                Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                Image image=GetImage(path,converter,compressor);
                                LoadImage(stationery.AddImage(image,GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 4: LoadMetafile(stationery.AddMetafile(GetMetafile(GetAttribute("Source",(string)null)),GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 5: LoadRule(stationery.AddRule(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 6: LoadGroup(stationery.AddGroup(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 7: LoadBand(stationery.AddBand(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 8: LoadTable(stationery.AddTable(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 9: LoadGrid(stationery.AddGrid(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 10: LoadFlow(stationery.AddFlow(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 11: LoadList(stationery.AddList(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 12: LoadTree(stationery.AddTree(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 13: LoadSite(stationery.AddSite(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;

                            case 14: LoadLabel(stationery.Shapes.AddLabel());
                                break;
                            case 15: LoadLine(stationery.Shapes.AddLine());
                                break;
                            case 16: LoadPolyline(stationery.Shapes.AddPolyline());
                                break;
                            case 17: LoadPolygon(stationery.Shapes.AddPolygon());
                                break;
                            case 18: LoadRectangle(stationery.Shapes.AddRectangle());
                                break;
                            case 19: LoadEllipse(stationery.Shapes.AddEllipse());
                                break;
                            case 20: LoadArc(stationery.Shapes.AddArc());
                                break;
                            case 21: LoadPie(stationery.Shapes.AddPie());
                                break;
                            case 22: LoadPath(stationery.Shapes.AddPath());
                                break;
                            case 23: LoadCanvas(stationery.AddCanvas(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only the stationery's own closing tag ends the method. Closing tags of
                        // other known names are passed over.
                        if (_stationerySymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }
		#endregion


        #region Decorations
        /// <summary>
        /// Fills a decoration with page ranges, positioned items and shapes. Range takes symbol 2,
        /// so each later case number is one higher than in `LoadHeader`. For example, text is 3
        /// here and canvas is 24.
        /// </summary>
        private void LoadDecoration(IDecoration decoration)
        {
            // `Rear` defaults to false when the attribute is absent.
            decoration.Rear=GetAttribute("Rear",false);
            // The master range is parsed by member name with "All" as the default. A name that is
            // not a `MasterRange` member makes `Enum.Parse` throw.
            decoration.MasterRange=(Obmevel.Report.Section.MasterRange)Enum.Parse(typeof(Obmevel.Report.Section.MasterRange),GetAttribute("MasterRange","All"));

            // A self-closing decoration keeps its `Rear` and `MasterRange` values and adds no
            // ranges or items.
            if (_reader.IsEmptyElement) return;

            while (Next())
            {
                if (!_decorationSymbols.ContainsKey(_reader.Name)) continue;

                switch(_reader.NodeType)
                {
                    case XmlNodeType.Element:
                        switch(_decorationSymbols[_reader.Name])
                        {
                            // A decoration may hold several ranges, each added and filled from its
                            // own tag's attributes.
                            case 2: LoadRange(decoration.AddRange());
                                break;
                            // From here on, the positioned items match the header's list in the
                            // same order, but are numbered one higher.
                            case 3: LoadText(decoration.AddText(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 4:
                                string path=GetAttribute("Source",(string)null);
                                Graphics.Image.Converters.Converter converter=LoadImageConverter(Converter.Split(GetAttribute("Converter",(string)null)));
                                Compressor compressor=LoadImageCompressor(Converter.Split(GetAttribute("Compressor",(string)null)));
                                Image image=GetImage(path,converter,compressor);
                                LoadImage(decoration.AddImage(image,GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 5: LoadMetafile(decoration.AddMetafile(GetMetafile(GetAttribute("Source",(string)null)),GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 6: LoadRule(decoration.AddRule(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 7: LoadGroup(decoration.AddGroup(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 8: LoadBand(decoration.AddBand(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 9: LoadTable(decoration.AddTable(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 10: LoadGrid(decoration.AddGrid(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 11: LoadFlow(decoration.AddFlow(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 12: LoadList(decoration.AddList(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 13: LoadTree(decoration.AddTree(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                            case 14: LoadSite(decoration.AddSite(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;

                            // Shapes are added through `decoration.Shapes` without placement
                            // arguments, as in headers.
                            case 15: LoadLabel(decoration.Shapes.AddLabel());
                                break;
                            case 16: LoadLine(decoration.Shapes.AddLine());
                                break;
                            case 17: LoadPolyline(decoration.Shapes.AddPolyline());
                                break;
                            case 18: LoadPolygon(decoration.Shapes.AddPolygon());
                                break;
                            case 19: LoadRectangle(decoration.Shapes.AddRectangle());
                                break;
                            case 20: LoadEllipse(decoration.Shapes.AddEllipse());
                                break;
                            case 21: LoadArc(decoration.Shapes.AddArc());
                                break;
                            case 22: LoadPie(decoration.Shapes.AddPie());
                                break;
                            case 23: LoadPath(decoration.Shapes.AddPath());
                                break;
                            // Canvas is positioned like the other items, so it takes the three
                            // placement attributes.
                            case 24: LoadCanvas(decoration.AddCanvas(GetAttribute("Left",0f),GetAttribute("Top",0f),GetAttribute("Angle",0f)));
                                break;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only the decoration's own closing tag ends the method, leaving the
                        // cursor on it for the section loop.
                        if (_decorationSymbols[_reader.Name]==1) return;
                        break;
                }
            }
        }

        /// <summary>
        /// Reads only the `Start` and `End` attributes and leaves the cursor on the range tag.
        /// </summary>
        private void LoadRange(IRange range)
        {
            // When the attributes are absent, `Start` defaults to 1 and `End` to -1.
            range.Start=GetAttribute("Start",1);
            range.End=GetAttribute("End",-1);
        }
        #endregion
    }
}
