/*
 * Builds grid footers, grid row templates and rows, grid cells, slots and slot cells, lists, list
 * item templates and list items from the current XML element, and recurses into nested content.
 * Each loader follows the same path. It assigns Id and calls OnLoadStart, reads scalar attributes,
 * and collects style values into a PropertyCollection from a shorthand attribute and then dotted
 * attributes. It then walks child nodes through Next(), dispatching each through a per-element
 * symbol table, and finally turns the collected properties into style objects and calls OnLoadEnd.
 * The loaders share the reader position in _reader. Each nested Load call consumes its child
 * element before control returns to the parent's loop.
 */
using System;
using System.Collections.Generic;
using Obmevel.Report.Slot;
using Obmevel.Report.Text;
using Obmevel.Utils;
using System.Collections.Generic;
using Obmevel.Report.Grid;
using Obmevel.Report.Data;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Flow;
using System.Xml;


namespace Obmevel.Report.IO
{
    /// <summary>
    /// Reader
    /// </summary>
    internal partial class Reader
    {
        #region "GRID FOOTER"
        /// <summary>
        /// Loads the grid footer.
        /// </summary>
        /// <param name="footer">The footer.</param>
        private void LoadGridFooter(Obmevel.Report.Grid.IFooter footer)
        {
            // The Id is assigned before OnLoadStart, so the start hook can already read it; a
            // missing attribute yields null.
            footer.Id = GetAttribute("Id", null);
            // OnLoadStart and OnLoadEnd bracket the whole load of this footer, including all of
            // its nested rows.
            OnLoadStart(footer);

            // A data context is assigned only when LoadDataContext returns one, so a footer
            // without one keeps whatever DataContext it already had.
            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) footer.DataContext = context;
            // The footer's current Repeat value is passed as the fallback, so an absent attribute
            // leaves the existing setting in place.
            footer.Repeat = GetAttribute("Repeat", footer.Repeat);

            // A self-closing element has no children and no end tag, so the child loop is skipped;
            // entering it would consume the parent's following nodes instead.
            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    // If the reader runs out of nodes, the method returns at once, so OnLoadEnd is
                    // not reached for this footer.
                    if (!Next()) return;
                    // Node names missing from the symbol table are passed over without action,
                    // whether they are elements, end tags or other nodes.
                    if (_gridFooterSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _gridFooterSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // Each Row child gets a fresh row from AddRow, and LoadGridRow
                                    // reads that row's own subtree before this loop resumes.
                                    case 2: LoadGridRow(footer.AddRow()); break;
                                    case 3: LoadMetadata(footer, new Metadata()); break;
                                }
                                break;
                            // Only the end tag mapped to symbol 1 stops the loop. End tags of
                            // other known names seen here, such as those of rows already consumed
                            // by their loaders, are ignored.
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            // Runs only after the loop saw the closing tag, or when the element was empty.
            OnLoadEnd(footer);
        }
        #endregion

        #region "GRID ROW TEMPLATE"
        /// <summary>
        /// Loads the grid row template.
        /// </summary>
        /// <param name="template">The template.</param>
        private void LoadGridRowTemplate(Obmevel.Report.Grid.IRowTemplate template)
        {
            template.Id = GetAttribute("Id", null);
            OnLoadStart(template);

            // LoadHeight receives null as its fallback, and its result is assigned
            // unconditionally, unlike the data context handled in the other loaders.
            template.Height = LoadHeight(null);
            template.KeepSolid = GetAttribute("KeepSolid", template.KeepSolid);
            template.KeepWithNext = GetAttribute("KeepWithNext", template.KeepWithNext);

            // Collects the spacing keys from every source in one bag. The spacings object is built
            // once, after all children are read.
            PropertyCollection properties = new PropertyCollection();
            // The order is the shorthand Spacings attribute split into parts, then dotted
            // Spacings.* attributes, then any Spacings child element in the loop below.
            LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            // The path "Spacings" makes this call read dotted attributes such as
            // Spacings.Something on the template element itself.
            LoadVerticalSpacings("Spacings", "Spacings", properties);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_gridRowTemplateSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _gridRowTemplateSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // With an empty path, the child element's own attributes are
                                    // read without a prefix, but they are stored under the same
                                    // "Spacings" category as the attribute forms.
                                    case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                                    case 3: LoadGridCell(template.AddCell()); break;
                                    case 4: LoadMetadata(template, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            // Spacings are replaced only when GetVerticalSpacings builds an object from the
            // collected keys, so a template with no spacing input keeps its existing Spacings.
            VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
            if (spacings != null) template.Spacings = spacings;
            OnLoadEnd(template);
        }
        #endregion

        #region "GRID ROW"
        /// <summary>
        /// Loads the grid row.
        /// </summary>
        /// <param name="row">The row.</param>
        private void LoadGridRow(Obmevel.Report.Grid.IRow row)
        {
            // Unlike a row template, a row also accepts a data context, but it reads the same
            // height, keep and spacing settings.
            row.Id = GetAttribute("Id", null);
            OnLoadStart(row);

            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) row.DataContext = context;
            row.Height = LoadHeight(null);
            row.KeepSolid = GetAttribute("KeepSolid", row.KeepSolid);
            row.KeepWithNext = GetAttribute("KeepWithNext", row.KeepWithNext);

            PropertyCollection properties = new PropertyCollection();
            // Same three-source spacing collection as the row template: shorthand attribute,
            // dotted attributes, then child element.
            LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            LoadVerticalSpacings("Spacings", "Spacings", properties);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_gridRowSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _gridRowSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                                    // Cells are added in document order, so their order in the
                                    // file decides their order in the row.
                                    case 3: LoadGridCell(row.AddCell()); break;
                                    case 4: LoadMetadata(row, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            VerticalSpacings spacings = GetVerticalSpacings("Spacings", properties);
            if (spacings != null) row.Spacings = spacings;
            OnLoadEnd(row);
        }
        #endregion

        #region "GRID CELL"
        /// <summary>
        /// Loads the grid cell.
        /// </summary>
        /// <param name="cell">The cell.</param>
        private void LoadGridCell(Obmevel.Report.Grid.ICell cell)
        {
            cell.Id = GetAttribute("Id", null);
            OnLoadStart(cell);

            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) cell.DataContext = context;
            // ColSpan and RowSpan fall back to the cell's current values when the attributes are
            // absent.
            cell.ColSpan = GetAttribute("ColSpan", cell.ColSpan);
            cell.RowSpan = GetAttribute("RowSpan", cell.RowSpan);

            // One bag holds alignment, borders, paddings, background and foreground keys. Each
            // category is kept apart by its prefix.
            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment")));
            LoadAlignment("Alignment", "Alignment", properties);
            // Borders, Background and Foreground shorthands are split on ';', while Alignment and
            // Paddings use Converter.Split's default separator.
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders"), ';'));
            LoadBorders("Borders", "Borders", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background"), ';'));
            LoadBackground("Background", "Background", properties);
            LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground"), ';'));
            LoadForeground("Foreground", "Foreground", properties);

            // Child elements fall into two groups: codes 2 to 5 and 24 add style values to the
            // property bag, and the other codes add content objects, each loaded recursively.
            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_gridCellSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _gridCellSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2: LoadAlignment("Alignment", "", properties); break;
                                    case 3: LoadBorders("Borders", "", properties); break;
                                    case 4: LoadPaddings("Paddings", "", properties); break;
                                    case 5: LoadBackground("Background", "", properties); break;
                                    case 6: LoadText(cell.AddText()); break;
                                    // The Source attribute is read while the reader is on the
                                    // Image child element, and the image is resolved through
                                    // GetImage before the cell element is created.
                                    case 7: LoadImage(cell.AddImage(GetImage(GetAttribute("Source")))); break;
                                    case 8: LoadGroup(cell.AddGroup()); break;
                                    case 9: LoadGrid(cell.AddGrid()); break;
                                    case 10: LoadSlot(cell.AddSlot()); break;
                                    case 11: LoadList(cell.AddList()); break;
                                    case 12: LoadTree(cell.AddTree()); break;
                                    case 13: LoadFlow(cell.AddFlow()); break;
                                    case 14: LoadSite(cell.AddSite()); break;
                                    case 15: LoadCanvas(cell.AddCanvas()); break;
                                    case 16: LoadRepeater(cell.AddRepeater()); break;
                                    case 17: LoadPageNumber(cell.AddPageNumber()); break;
                                    // The Reference attribute of the child element is passed to
                                    // AddPageReference before LoadPageReference reads the rest of
                                    // that element.
                                    case 18: LoadPageReference(cell.AddPageReference(GetAttribute("Reference"))); break;
                                    case 19: LoadPageBreak(cell.AddPageBreak()); break;
                                    case 20: LoadMetafile(cell.AddMetafile(GetMetafile(GetAttribute("Source")))); break;
                                    // FactoryId and ExtensionId are read from the Frame child
                                    // element and handed to AddFrame, which creates the frame
                                    // before it is loaded.
                                    case 21: LoadFrame(cell.AddFrame(GetAttribute("FactoryId"), GetAttribute("ExtensionId"))); break;
                                    case 22: LoadGap(cell.AddGap()); break;
                                    // For an injector element, the report's Callback takes
                                    // priority over OnInjectorDelegate. Only one of them is
                                    // called, and the element does nothing when neither is set.
                                    // Each receives the injector's Id and this cell.
                                    case 23:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), cell);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), cell);
                                        break;
                                    case 24: LoadForeground("Foreground", "", properties); break;
                                    case 25: LoadMetadata(cell, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }

            // Each Get call builds its style object only from the keys collected above and returns
            // null when nothing was supplied.
            Alignment alignment = GetAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            Foreground foreground = GetForeground("Foreground", properties);

            // Null results leave the cell's existing style values untouched, so only categories
            // given in the document overwrite anything.
            if (alignment != null) cell.Alignment = alignment;
            if (borders != null) cell.Borders = borders;
            if (paddings != null) cell.Paddings = paddings;
            if (background != null) cell.Background = background;
            if (foreground != null) cell.Foreground = foreground;
            OnLoadEnd(cell);
        }
        #endregion

        #region "SLOT"
        /// <summary>
        /// Loads the slot.
        /// </summary>
        /// <param name="slot">The slot.</param>
        private void LoadSlot(Obmevel.Report.Slot.ISlot slot)
        {
            // A slot has both width and height and accepts a data context. Its content is a
            // sequence of slot cells, not free content.
            slot.Id = GetAttribute("Id", null);
            OnLoadStart(slot);

            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) slot.DataContext = context;
            // LoadWidth and LoadHeight receive null as their fallback. Their results are assigned
            // even when no size is given.
            slot.Width = LoadWidth(null);
            slot.Height = LoadHeight(null);
            slot.KeepSolid = GetAttribute("KeepSolid", slot.KeepSolid);
            slot.KeepWithNext = GetAttribute("KeepWithNext", slot.KeepWithNext);
            // StretchOnBreak and MinHeightOnBreak keep the slot's current values when their
            // attributes are absent.
            slot.StretchOnBreak = GetAttribute("StretchOnBreak", slot.StretchOnBreak);
            slot.MinHeightOnBreak = GetAttribute("MinHeightOnBreak", slot.MinHeightOnBreak);

            // The slot collects borders, spacings, paddings, background and foreground, but not
            // alignment. Alignment is set on each slot cell instead.
            PropertyCollection properties = new PropertyCollection();
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders"), ';'));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background"), ';'));
            LoadBackground("Background", "Background", properties);
            LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground"), ';'));
            LoadForeground("Foreground", "Foreground", properties);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_slotSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _slotSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2: LoadBorders("Borders", "", properties); break;
                                    case 3: LoadSpacings("Spacings", "", properties); break;
                                    case 4: LoadPaddings("Paddings", "", properties); break;
                                    case 5: LoadBackground("Background", "", properties); break;
                                    // Each Cell child becomes a slot cell through LoadSlotCell,
                                    // which reads that element's full subtree.
                                    case 6: LoadSlotCell(slot.AddCell()); break;
                                    // The same injector rule as for grid cells applies: Callback
                                    // first, then the delegate, with the slot itself passed along
                                    // with the Id.
                                    case 7:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), slot);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), slot);
                                        break;
                                    case 8: LoadForeground("Foreground", "", properties); break;
                                    case 9: LoadMetadata(slot, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }

            // Style objects are built only after the closing tag, so child style elements and
            // attributes are both reflected in them.
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            Foreground foreground = GetForeground("Foreground", properties);

            if (borders != null) slot.Borders = borders;
            if (spacings != null) slot.Spacings = spacings;
            if (paddings != null) slot.Paddings = paddings;
            if (background != null) slot.Background = background;
            if (foreground != null) slot.Foreground = foreground;
            OnLoadEnd(slot);
        }
        #endregion

        #region "SLOT CELL"
        /// <summary>
        /// Loads the slot cell.
        /// </summary>
        /// <param name="cell">The cell.</param>
        private void LoadSlotCell(Obmevel.Report.Slot.ICell cell)
        {
            // Slot cells take width but no height. They carry the full style set, including
            // spacings, which grid cells lack.
            cell.Id = GetAttribute("Id", null);
            OnLoadStart(cell);

            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) cell.DataContext = context;
            // LoadWidth receives null as its fallback, and the result is assigned whether or not a
            // width was given.
            cell.Width = LoadWidth(null);

            PropertyCollection properties = new PropertyCollection();
            LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment")));
            LoadAlignment("Alignment", "Alignment", properties);
            LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders"), ';'));
            LoadBorders("Borders", "Borders", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            LoadSpacings("Spacings", "Spacings", properties);
            LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings")));
            LoadPaddings("Paddings", "Paddings", properties);
            LoadBackground("Background", properties, Converter.Split(GetAttribute("Background"), ';'));
            LoadBackground("Background", "Background", properties);
            LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground"), ';'));
            LoadForeground("Foreground", "Foreground", properties);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_slotCellSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _slotCellSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                // The symbol numbers are shifted by one from the grid cell table
                                // from Spacings onward, because Spacings takes code 4 here. For
                                // example, Text is 7 here but 6 in a grid cell.
                                switch (symbol)
                                {
                                    case 2: LoadAlignment("Alignment", "", properties); break;
                                    case 3: LoadBorders("Borders", "", properties); break;
                                    case 4: LoadSpacings("Spacings", "", properties); break;
                                    case 5: LoadPaddings("Paddings", "", properties); break;
                                    case 6: LoadBackground("Background", "", properties); break;
                                    case 7: LoadText(cell.AddText()); break;
                                    case 8: LoadImage(cell.AddImage(GetImage(GetAttribute("Source")))); break;
                                    case 9: LoadGroup(cell.AddGroup()); break;
                                    case 10: LoadGrid(cell.AddGrid()); break;
                                    case 11: LoadSlot(cell.AddSlot()); break;
                                    case 12: LoadList(cell.AddList()); break;
                                    case 13: LoadTree(cell.AddTree()); break;
                                    case 14: LoadFlow(cell.AddFlow()); break;
                                    case 15: LoadSite(cell.AddSite()); break;
                                    case 16: LoadCanvas(cell.AddCanvas()); break;
                                    case 17: LoadRepeater(cell.AddRepeater()); break;
                                    case 18: LoadPageNumber(cell.AddPageNumber()); break;
                                    case 19: LoadPageReference(cell.AddPageReference(GetAttribute("Reference"))); break;
                                    case 20: LoadPageBreak(cell.AddPageBreak()); break;
                                    case 21: LoadMetafile(cell.AddMetafile(GetMetafile(GetAttribute("Source")))); break;
                                    case 22: LoadFrame(cell.AddFrame(GetAttribute("FactoryId"), GetAttribute("ExtensionId"))); break;
                                    case 23: LoadGap(cell.AddGap()); break;
                                    // The injector receives this slot cell. Callback is used when
                                    // set, otherwise the delegate, and otherwise nothing happens.
                                    case 24:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), cell);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), cell);
                                        break;
                                    case 25: LoadForeground("Foreground", "", properties); break;
                                    case 26: LoadMetadata(cell, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }

            Alignment alignment = GetAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);
            Foreground foreground = GetForeground("Foreground", properties);

            if (alignment != null) cell.Alignment = alignment;
            if (borders != null) cell.Borders = borders;
            if (spacings != null) cell.Spacings = spacings;
            if (paddings != null) cell.Paddings = paddings;
            if (background != null) cell.Background = background;
            if (foreground != null) cell.Foreground = foreground;

            OnLoadEnd(cell);
        }
        #endregion

        #region "LIST"
        /// <summary>
        /// Loads the list.
        /// </summary>
        /// <param name="list">The list.</param>
        private void LoadList(Obmevel.Report.List.IList list)
        {
            list.Id = GetAttribute("Id", null);
            OnLoadStart(list);

            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) list.DataContext = context;
            // A template selector is assigned only when LoadTemplateSelector returns one, the same
            // way as the data context.
            Obmevel.Report.Data.ITemplateSelector selector = this.LoadTemplateSelector();
            if (selector != null) list.TemplateSelector = selector;
            list.Width = LoadWidth(null);

            // Indent, Interval and the keep flags fall back to the list's current values when
            // their attributes are absent.
            list.Indent = GetAttribute("Indent", list.Indent);
            list.Interval = GetAttribute("Interval", list.Interval);
            list.KeepSolid = GetAttribute("KeepSolid", list.KeepSolid);
            list.KeepWithNext = GetAttribute("KeepWithNext", list.KeepWithNext);

            // Binding is split on ';' and Spacings on the default separator. Bullets has no
            // shorthand form and is read only from dotted attributes or a child element.
            PropertyCollection properties = new PropertyCollection();
            LoadBinding("Binding", properties, Converter.Split(GetAttribute("Binding"), ';'));
            LoadBinding("Binding", "Binding", properties);
            LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings")));
            LoadSpacings("Spacings", "Spacings", properties);
            // The path "Bullets" reads Bullets.Type, Bullets.Template and Bullets.Style from the
            // list element.
            LoadListBullets("Bullets", "Bullets", properties);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_listSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _listSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    case 2: LoadBinding("Binding", "", properties); break;
                                    case 3: LoadSpacings("Spacings", "", properties); break;
                                    case 4: LoadListBullets("Bullets", "", properties); break;

                                    // Item templates and items can appear in any order. Each is
                                    // added to the list as it is met in the document.
                                    case 5: LoadListItemTemplate(list.AddItemTemplate()); break;
                                    case 6: LoadListItem(list.AddItem()); break;
                                    // Injector children receive the list itself. Callback takes
                                    // priority over OnInjectorDelegate.
                                    case 7:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), list);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), list);
                                        break;
                                    case 8: LoadMetadata(list, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            // Binding, spacings and bullets are built from the collected keys. Each replaces the
            // list's value only when it is not null.
            DataBinding binding = GetBinding("Binding", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Bullets bullets = GetListBullets("Bullets", properties);

            if (binding != null) list.Binding = binding;
            if (spacings != null) list.Spacings = spacings;
            if (bullets != null) list.Bullets = bullets;
            OnLoadEnd(list);
        }
        #endregion

        #region "LIST BULLETS"
        /// <summary>
        /// Copies only the bullet attributes that are present into the property bag. Keys are
        /// stored as the category plus a dot, and attributes are read under the path plus a dot.
        /// </summary>
        private void LoadListBullets(string category, string path, PropertyCollection properties)
        {
            // The category always gains a dot. For example, "Bullets" becomes "Bullets." and the
            // keys become Bullets.Type, Bullets.Template and Bullets.Style.
            category += ".";
            // An empty path gains no dot, so a Bullets child element is read through its plain
            // Type, Template and Style attributes.
            if (path != "") path += ".";
            // Each key is set only when its attribute exists, so a source that omits a key does
            // not write it into the bag.
            if (ContainsAttribute(path + "Type")) properties.SetValue(category + "Type", GetAttribute(path + "Type", "Circle"));
            if (ContainsAttribute(path + "Template")) properties.SetValue(category + "Template", GetAttribute(path + "Template"));
            if (ContainsAttribute(path + "Style")) properties.SetValue(category + "Style", GetAttribute(path + "Style"));
        }
        #endregion

        #region "LIST BULLETS"
        /// <summary>
        /// Builds a Bullets object from the collected keys, or returns null when none of Type,
        /// Template or Style was given, so the list keeps its current bullets.
        /// </summary>
        private Bullets GetListBullets(string category, PropertyCollection properties)
        {
            category += ".";
            // A single key is enough to build bullets. The other two then take their defaults
            // below.
            if (properties.ContainsKey(category + "Type") || properties.ContainsKey(category + "Template") || properties.ContainsKey(category + "Style"))
            {
                // A missing Type defaults to Circle. Enum.Parse is case-sensitive here and throws
                // when the text is not a BulletType name.
                BulletType type = (BulletType)Enum.Parse(typeof(BulletType), properties.GetValue(category + "Type", "Circle"));
                // The template defaults to "{0}". For example, if only Bullets.Style is given, the
                // result is Circle bullets with template "{0}" and that style.
                string template = properties.GetValue(category + "Template", "{0}");
                // When no Style key exists, null is passed to GetStyle.
                Obmevel.Report.Text.Style style = GetStyle(properties.GetValue(category + "Style", (string)null));
                return new Bullets(type, template, style);
            }
            return null;
        }
        #endregion

        #region "LIST ITEM TEMPLATE"
        /// <summary>
        /// Loads the list item template.
        /// </summary>
        /// <param name="template">The template.</param>
        private void LoadListItemTemplate(Obmevel.Report.List.IItemTemplate template)
        {
            // Item templates take no data context, unlike list items, but accept the same content
            // elements.
            template.Id = GetAttribute("Id", null);
            OnLoadStart(template);
            // KeepSolid and KeepWithNext fall back to the template's current values when absent.
            template.KeepSolid = GetAttribute("KeepSolid", template.KeepSolid);
            template.KeepWithNext = GetAttribute("KeepWithNext", template.KeepWithNext);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_listItemTemplateSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _listItemTemplateSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // The template's content codes run from 2 to 18 in the same
                                    // order as list items. There are no style elements, so there
                                    // is no property bag.
                                    case 2: LoadText(template.AddText()); break;
                                    case 3: LoadImage(template.AddImage(GetImage(GetAttribute("Source")))); break;
                                    case 4: LoadGroup(template.AddGroup()); break;
                                    case 5: LoadGrid(template.AddGrid()); break;
                                    case 6: LoadSlot(template.AddSlot()); break;
                                    case 7: LoadList(template.AddList()); break;
                                    case 8: LoadTree(template.AddTree()); break;
                                    case 9: LoadFlow(template.AddFlow()); break;
                                    case 10: LoadSite(template.AddSite()); break;
                                    case 11: LoadCanvas(template.AddCanvas()); break;
                                    case 12: LoadRepeater(template.AddRepeater()); break;
                                    case 13: LoadPageNumber(template.AddPageNumber()); break;
                                    case 14: LoadPageReference(template.AddPageReference(GetAttribute("Reference"))); break;
                                    case 15: LoadPageBreak(template.AddPageBreak()); break;
                                    case 16: LoadMetafile(template.AddMetafile(GetMetafile(GetAttribute("Source")))); break;
                                    case 17: LoadFrame(template.AddFrame(GetAttribute("FactoryId"), GetAttribute("ExtensionId"))); break;
                                    case 18: LoadGap(template.AddGap()); break;
                                    // The injector receives the item template. Callback is
                                    // preferred over the delegate, and the element does nothing
                                    // when neither is set.
                                    case 19:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), template);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), template);
                                        break;
                                    case 20: LoadMetadata(template, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            OnLoadEnd(template);
        }
        #endregion

        #region "LIST ITEM"
        /// <summary>
        /// Loads the list item.
        /// </summary>
        /// <param name="item">The item.</param>
        private void LoadListItem(Obmevel.Report.List.IItem item)
        {
            // List items assign Id before OnLoadStart and then read a data context and keep flags.
            // They hold no style properties.
            item.Id = GetAttribute("Id", null);
            OnLoadStart(item);

            // The data context is set only when one is found, otherwise the item's current one
            // stays.
            Obmevel.Report.Data.IDataContext context = this.LoadDataContext();
            if (context != null) item.DataContext = context;
            item.KeepSolid = GetAttribute("KeepSolid", item.KeepSolid);
            item.KeepWithNext = GetAttribute("KeepWithNext", item.KeepWithNext);

            if (!_reader.IsEmptyElement)
            {
                bool stop = false;
                while (!stop)
                {
                    if (!Next()) return;
                    if (_listItemSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _listItemSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // Content children are added to the item in document order,
                                    // each loaded by its own recursive loader before the loop
                                    // continues.
                                    case 2: LoadText(item.AddText()); break;
                                    case 3: LoadImage(item.AddImage(GetImage(GetAttribute("Source")))); break;
                                    case 4: LoadGroup(item.AddGroup()); break;
                                    case 5: LoadGrid(item.AddGrid()); break;
                                    case 6: LoadSlot(item.AddSlot()); break;
                                    case 7: LoadList(item.AddList()); break;
                                    case 8: LoadTree(item.AddTree()); break;
                                    case 9: LoadFlow(item.AddFlow()); break;
                                    case 10: LoadSite(item.AddSite()); break;
                                    case 11: LoadCanvas(item.AddCanvas()); break;
                                    case 12: LoadRepeater(item.AddRepeater()); break;
                                    case 13: LoadPageNumber(item.AddPageNumber()); break;
                                    case 14: LoadPageReference(item.AddPageReference(GetAttribute("Reference"))); break;
                                    case 15: LoadPageBreak(item.AddPageBreak()); break;
                                    case 16: LoadMetafile(item.AddMetafile(GetMetafile(GetAttribute("Source")))); break;
                                    case 17: LoadFrame(item.AddFrame(GetAttribute("FactoryId"), GetAttribute("ExtensionId"))); break;
                                    case 18: LoadGap(item.AddGap()); break;
                                    // The injector receives the item. Callback is used first, then
                                    // OnInjectorDelegate.
                                    case 19:
                                        if (_report.Callback != null) _report.Callback.OnInjector(GetAttribute("Id"), item);
                                        else if (_report.Delegates.OnInjectorDelegate != null) _report.Delegates.OnInjectorDelegate(GetAttribute("Id"), item);
                                        break;
                                    case 20: LoadMetadata(item, new Metadata()); break;
                                }
                                break;
                            case XmlNodeType.EndElement: if (symbol == 1) stop = true; break;
                        }
                    }
                }
            }
            // Reached after the closing tag or for an empty element. It is skipped when Next()
            // runs out of nodes inside the loop.
            OnLoadEnd(item);
        }
        #endregion
    }
}
