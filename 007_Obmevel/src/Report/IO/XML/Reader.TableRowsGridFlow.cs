/*
 * Reads table rows and cells, grids (with their headers, footers, dividers, columns, rows and
 * cells) and flows from XML into report objects, as one part of the Reader class. Each Load method
 * starts with the shared _reader on the opening element. It copies plain attributes, records
 * compound properties such as borders or spacings in a local PropertyCollection, and then pulls
 * nodes with Next() until it meets its own closing tag, sending child elements to a switch through
 * a static name-to-number table. Child content is loaded by recursive calls that consume their own
 * subtree, so each loop only sees tags at its own level. Recorded properties are turned into
 * objects and assigned only after that loop ends.
 */
using Obmevel.Report.Formulas;
using Obmevel.Report.Grid;
using Obmevel.Report.Table;
using Obmevel.Report.Flow;
using Obmevel.Utils;
using System;
using System.Collections.Generic;
using System.Drawing;

using Graphics       = System.Drawing.Graphics;
using Image          = Obmevel.Graphics.Image;
using ImageConverter = Obmevel.Graphics.Image.Converters.Converter;
using Compressor     = Obmevel.Graphics.Image.Compressors.Compressor;
using XmlTextRead    = System.Xml.XmlTextReader;
using XmlNodeType    = System.Xml.XmlNodeType;

namespace Obmevel.Report.IO.XML
{
  partial class Reader
  {
    /// <summary>
    /// Pull reader shared by every Load method here. Each method reads and advances it, so the
    /// methods must be called in document order, with the reader on the element whose content they
    /// load.
    /// </summary>
    private XmlTextRead _reader;
    /// <summary>
    /// Containers looked up by a condition element's Container attribute. The dictionary indexer
    /// throws KeyNotFoundException for an unknown name and ArgumentNullException when the attribute
    /// is absent and null is passed.
    /// </summary>
    private Dictionary<string, IContainer> _containers;
    /// <summary>
    /// Named grid patterns selected by a grid's Pattern attribute. A name that is not found here is
    /// ignored, and the grid keeps its current settings.
    /// </summary>
    private Dictionary<string, Grid.Pattern> _gridPatterns;
    /// <summary>
    /// Named flow patterns selected by a flow's Pattern attribute. They are used in the same way as
    /// _gridPatterns.
    /// </summary>
    private Dictionary<string, Flow.Pattern> _flowPatterns;

    /// <summary>
    /// Static tables that map an XML element name to a short code used by the switch in the
    /// matching Load method. In every loop here, code 1 on an end tag stops the loop. The other
    /// codes are local to one table, so the same child name can carry different numbers in
    /// different tables.
    /// </summary>
    private static Dictionary<string, short> _tableRowSymbols;
    private static Dictionary<string, short> _tableCellSymbols;
    private static Dictionary<string, short> _gridSymbols;
    private static Dictionary<string, short> _gridHeaderSymbols;
    private static Dictionary<string, short> _gridFooterSymbols;
    private static Dictionary<string, short> _gridDividerSymbols;
    /// <summary>
    /// Read by LoadGridColumn, whose switch only handles code 2 (Spacings) besides the end-tag code
    /// 1.
    /// </summary>
    private static Dictionary<string, short> _gridColumnSymbols;
    private static Dictionary<string, short> _gridRowSymbols;
    private static Dictionary<string, short> _gridCellSymbols;
    /// <summary>
    /// In the flow table, code 1 has two roles. As an opening tag it starts a nested flow, and as
    /// an end tag it ends the current flow, so one element name covers both.
    /// </summary>
    private static Dictionary<string, short> _flowSymbols;

    #region Load Table::Row

    /// <summary>
    /// Fills a table row from the current element: height and keep flags from attributes, then
    /// vertical spacings, then one cell for each matching child element.
    /// </summary>
    private void LoadTableRow(Table.IRow row)
    {
      // The current values are passed in as the defaults for the height and flag readers.
      row.Height = LoadHeight(row.Height);
      row.KeepSolid = GetAttribute("KeepSolid", row.KeepSolid);
      row.KeepWithNext = GetAttribute("KeepWithNext", row.KeepWithNext);

      // Holds spacing values gathered from the attribute and from Spacings child elements. They
      // become a VerticalSpacings object only after the closing tag is reached, so all sources
      // feed this one collection before anything is assigned.
      PropertyCollection properties = new PropertyCollection();

      // The literal value Default replaces the row's spacings at once with a new VerticalSpacings
      // and skips parsing. Any other value, including an absent attribute, is split and recorded
      // in properties instead.
      if (ContainsAttribute("Spacings", "Default"))
        row.Spacings = new VerticalSpacings();
      else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      // On the opening element this overload is called with the name repeated as its second
      // argument. Each Spacings child below calls the same overload with an empty second argument.
      LoadVerticalSpacings("Spacings", "Spacings", properties);

      // A self-closing element has no end tag, so without this check the loop would keep reading
      // past the element while waiting for one.
      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          // If the stream ends before the closing tag, the method returns at once, and the spacing
          // properties collected so far are never applied to the row.
          if (!Next()) return;
          // Nodes whose names are missing from the table are passed over. The loop still reads
          // through their content, so a matching element nested inside an unknown element is
          // handled as though it were a direct child.
          if (_tableRowSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _tableRowSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                  // AddCell creates the cell on the row first. LoadTableCell then reads the cell's
                  // subtree up to and including its end tag, so on return this loop sees the next
                  // sibling.
                  case 3: LoadTableCell(row.AddCell()); break;
                }
                break;
              case XmlNodeType.EndElement:
                // Only the end tag with code 1 stops the loop. A row nested deeper, inside a table
                // in a cell, is read by its own LoadTableRow call, so its end tag never reaches
                // this loop.
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }

      // A null result means nothing was recorded. In that case the row keeps its spacings, whether
      // they were reset by Default above or left as they were.
      VerticalSpacings spaVer = GetVerticalSpacings("Spacings", properties);
      if (spaVer != null) row.Spacings = spaVer;
    }

    /// <summary>
    /// Fills a table cell. It reads the size, then gathers alignment, borders, horizontal spacings,
    /// paddings and background into one collection, then adds any number of content items in
    /// document order.
    /// </summary>
    private void LoadTableCell(Table.ICell cell)
    {
      cell.Width = LoadWidth(cell.Width);
      cell.Height = LoadHeight(cell.Height);

      PropertyCollection properties = new PropertyCollection();
      // Alignment has no Default keyword, unlike the four properties below, so its attribute is
      // always split and recorded.
      LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      // These four blocks follow one rule. The literal Default resets the property now to a new
      // object, and any other value is split and recorded for the final step after the loop.
      if (ContainsAttribute("Borders", "Default"))
        cell.Borders = new Borders();
      else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Spacings", "Default"))
        cell.Spacings = new HorizontalSpacings();
      else LoadHorizontalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default"))
        cell.Paddings = new Paddings();
      else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default"))
        cell.Background = new Background();
      else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));


      // Second call for each of the four properties, with the name repeated as its second
      // argument. It runs after the attribute values have been recorded, in the same order as the
      // blocks above.
      LoadBorders("Borders", "Borders", properties);
      LoadHorizontalSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_tableCellSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _tableCellSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                // Codes 2 to 6 add to the property collection. Codes 7 and higher each add one
                // content item to the cell, created on the cell before its subtree is loaded, so
                // items keep the order in which they appear in the XML.
                switch (symbol)
                {
                  case 2: LoadAlignment("Alignment", "", properties); break;
                  case 3: LoadBorders("Borders", "", properties); break;
                  case 4: LoadHorizontalSpacings("Spacings", "", properties); break;
                  case 5: LoadPaddings("Paddings", "", properties); break;
                  case 6: LoadBackground("Background", "", properties); break;
                  // Content defaults to an empty string, so a quick text element without that
                  // attribute still adds a text item.
                  case 7: LoadQuickText(cell.AddQuickText(GetAttribute("Content", string.Empty))); break;
                  case 8:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadQuickImage(cell.AddQuickImage(img));
                      break;
                    }
                  case 9: LoadQuickList(cell.AddQuickList()); break;
                  case 10: LoadQuickTable(cell.AddQuickTable()); break;
                  case 11: LoadText(cell.AddText()); break;
                  // Same image-building steps as the quick image case, but the result is added
                  // with AddImage and loaded with LoadImage.
                  case 12:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadImage(cell.AddImage(img));
                      break;
                    }
                  // The Source attribute goes straight to GetMetafile, and null is passed when it
                  // is absent.
                  case 13: LoadMetafile(cell.AddMetafile(GetMetafile(GetAttribute("Source", null)))); break;
                  case 14: LoadRule(cell.AddRule()); break;
                  case 15: LoadGap(cell.AddGap()); break;
                  case 16: LoadGroup(cell.AddGroup()); break;
                  case 17: LoadChain(cell.AddChain()); break;
                  case 18: LoadBand(cell.AddBand()); break;
                  case 19: LoadTable(cell.AddTable()); break;
                  case 20: LoadGrid(cell.AddGrid()); break;
                  case 21: LoadFlow(cell.AddFlow()); break;
                  case 22: LoadList(cell.AddList()); break;
                  case 23: LoadTree(cell.AddTree()); break;
                  case 24: LoadSite(cell.AddSite()); break;
                  case 25: LoadCanvas(cell.AddCanvas()); break;
                  case 26: LoadRotator(cell.AddRotator()); break;
                  case 27: LoadContainer(cell.AddContainer(GetAttribute("Name", null))); break;
                  // The container named by the Container attribute must already be in _containers,
                  // or the indexer throws. Fit defaults to false.
                  case 28: LoadCondition(cell.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false))); break;
                  case 29: LoadStretcher(cell.AddStretcher()); break;
                  // Dummy and page break read no attributes here. If such an element had children,
                  // this loop would scan them like any other node.
                  case 30: cell.AddDummy(); break;
                  case 31: cell.AddPageBreak(); break;
                  case 32: LoadTOC(cell.AddTOC()); break;
                  case 33: LoadIndex(cell.AddIndex()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // A null result means that property had no recorded values. Only non-null results overwrite
      // the cell, so a Default reset made before the loop stays in place when nothing else was
      // given.
      ContentAlignment cellAlg = GetContentAlignment("Alignment", properties);
      Borders cellBor = GetBorders("Borders", properties);
      HorizontalSpacings cellSpa = GetHorizontalSpacings("Spacings", properties);
      Paddings cellPad = GetPaddings("Paddings", properties);
      Background cellBg = GetBackground("Background", properties);

      if (cellAlg != null) cell.Alignment = cellAlg;
      if (cellBor != null) cell.Borders = cellBor;
      if (cellSpa != null) cell.Spacings = cellSpa;
      if (cellPad != null) cell.Paddings = cellPad;
      if (cellBg != null) cell.Background = cellBg;
    }
    #endregion

    #region Load Grid

    /// <summary>
    /// Applies a named pattern first, then attributes and properties. Every assignment made here
    /// therefore comes after the pattern's own.
    /// </summary>
    private void LoadGrid(Grid.IGrid grid)
    {
      // ContainsKey throws on a null key, so the null test has to come first. An absent Pattern
      // attribute simply skips the pattern.
      string pattern = GetAttribute("Pattern", null);
      if (pattern != null && _gridPatterns.ContainsKey(pattern))
        grid.ApplyPattern(_gridPatterns[pattern]);

      // After ApplyPattern, the current values passed in as defaults are the ones the pattern
      // left.
      grid.Width = LoadWidth(grid.Width);
      grid.Height = LoadHeight(grid.Height);
      grid.KeepSolid = GetAttribute("KeepSolid", grid.KeepSolid);
      grid.Stretch = GetAttribute("Stretch", grid.Stretch);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Borders", "Default"))
        grid.Borders = new Borders();
      else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));

      // Grids and flows take full Spacings. Rows, headers, footers and dividers take
      // VerticalSpacings, and columns and table cells take HorizontalSpacings.
      if (ContainsAttribute("Spacings", "Default"))
        grid.Spacings = new Spacings();
      else LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default"))
        grid.Paddings = new Paddings();
      else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default"))
        grid.Background = new Background();
      else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));


      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);


      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  // Header, footer and divider are existing members of the grid and are loaded in
                  // place. A second Header element therefore adds its cells to the same header,
                  // while every Column or Row element adds a new one.
                  case 2: LoadGridHeader(grid.Header); break;
                  case 3: LoadGridFooter(grid.Footer); break;
                  case 4: LoadGridDivider(grid.Divider); break;
                  case 5: LoadBorders("Borders", "", properties); break;
                  case 6: LoadSpacings("Spacings", "", properties); break;
                  case 7: LoadPaddings("Paddings", "", properties); break;
                  case 8: LoadBackground("Background", "", properties); break;
                  case 9: LoadGridColumn(grid.AddColumn()); break;
                  case 10: LoadGridRow(grid.AddRow()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // The cell prefix on these names is misleading: these are the grid's own properties. A null
      // result leaves the grid's current value untouched.
      Borders cellBor = GetBorders("Borders", properties);
      Spacings cellSpa = GetSpacings("Spacings", properties);
      Paddings cellPad = GetPaddings("Paddings", properties);
      Background cellBg = GetBackground("Background", properties);

      if (cellBor != null) grid.Borders = cellBor;
      if (cellSpa != null) grid.Spacings = cellSpa;
      if (cellPad != null) grid.Paddings = cellPad;
      if (cellBg != null) grid.Background = cellBg;
    }

    /// <summary>
    /// A grid column carries only a width and horizontal spacings. Spacings is its only child
    /// element handled by the switch.
    /// </summary>
    private void LoadGridColumn(Grid.IColumn column)
    {
      column.Width = LoadWidth(column.Width);

      PropertyCollection properties = new PropertyCollection();

      // Default resets to a new HorizontalSpacings. Otherwise the attribute is split and recorded,
      // following the same pattern as the row loaders.
      if (ContainsAttribute("Spacings", "Default"))
        column.Spacings = new HorizontalSpacings();
      else LoadHorizontalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      LoadHorizontalSpacings("Spacings", "Spacings", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          // If the stream ends early, the method returns and the recorded spacings are not
          // applied.
          if (!Next()) return;
          if (_gridColumnSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridColumnSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol) { case 2: LoadHorizontalSpacings("Spacings", "", properties); break; }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // Applied only when something was recorded, so a column without spacing input keeps its
      // current value.
      HorizontalSpacings cellSpa = GetHorizontalSpacings("Spacings", properties);
      if (cellSpa != null) column.Spacings = cellSpa;
    }

    /// <summary>
    /// Repeat is read with the header's current value as its default. The rest follows
    /// LoadTableRow, except that cells are grid cells loaded by LoadGridCell.
    /// </summary>
    private void LoadGridHeader(Grid.IHeader header)
    {
      header.Repeat = GetAttribute("Repeat", header.Repeat);
      header.Height = LoadHeight(header.Height);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Spacings", "Default"))
        header.Spacings = new VerticalSpacings();
      else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      LoadVerticalSpacings("Spacings", "Spacings", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridHeaderSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridHeaderSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                  // AddCell on the header creates each cell before LoadGridCell reads that cell's
                  // subtree through its end tag.
                  case 3: LoadGridCell(header.AddCell()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // Null means no spacing values were recorded, and the header keeps its spacings.
      VerticalSpacings spaVer = GetVerticalSpacings("Spacings", properties);
      if (spaVer != null) header.Spacings = spaVer;
    }

    /// <summary>
    /// Same shape as LoadGridHeader, driven by the footer's symbol table and writing to the footer.
    /// </summary>
    private void LoadGridFooter(Grid.IFooter footer)
    {
      footer.Repeat = GetAttribute("Repeat", footer.Repeat);
      footer.Height = LoadHeight(footer.Height);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Spacings", "Default"))
        footer.Spacings = new VerticalSpacings();
      else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      LoadVerticalSpacings("Spacings", "Spacings", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridFooterSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridFooterSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                  case 3: LoadGridCell(footer.AddCell()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      VerticalSpacings spaVer = GetVerticalSpacings("Spacings", properties);
      if (spaVer != null) footer.Spacings = spaVer;
    }

    /// <summary>
    /// Same shape as LoadGridHeader, with Inner read in place of Repeat and the divider's own
    /// symbol table.
    /// </summary>
    private void LoadGridDivider(Grid.IDivider divider)
    {
      divider.Inner = GetAttribute("Inner", divider.Inner);
      divider.Height = LoadHeight(divider.Height);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Spacings", "Default"))
        divider.Spacings = new VerticalSpacings();
      else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      // Spacing attribute values are recorded before any child element is read, so child Spacings
      // elements add to the same collection afterwards.
      LoadVerticalSpacings("Spacings", "Spacings", properties);
      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridDividerSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridDividerSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                  case 3: LoadGridCell(divider.AddCell()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      VerticalSpacings spaVer = GetVerticalSpacings("Spacings", properties);
      if (spaVer != null) divider.Spacings = spaVer;
    }

    /// <summary>
    /// Grid row loader. It mirrors LoadTableRow but uses the grid row symbol table and adds grid
    /// cells.
    /// </summary>
    private void LoadGridRow(Grid.IRow row)
    {
      row.Height = LoadHeight(row.Height);
      row.KeepSolid = GetAttribute("KeepSolid", row.KeepSolid);
      row.KeepWithNext = GetAttribute("KeepWithNext", row.KeepWithNext);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Spacings", "Default"))
        row.Spacings = new VerticalSpacings();
      else LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      LoadVerticalSpacings("Spacings", "Spacings", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridRowSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridRowSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  case 2: LoadVerticalSpacings("Spacings", "", properties); break;
                  case 3: LoadGridCell(row.AddCell()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      VerticalSpacings spaVer = GetVerticalSpacings("Spacings", properties);
      if (spaVer != null) row.Spacings = spaVer;
    }

    /// <summary>
    /// Grid cells read ColSpan and RowSpan but no width, and have no Spacings property. As a
    /// result, content codes here are one lower than in LoadTableCell: for example, quick text is 6
    /// here but 7 there, and Index is 32 here but 33 there.
    /// </summary>
    private void LoadGridCell(Grid.ICell cell)
    {
      // The current span values are passed in as defaults when the attributes are absent.
      cell.ColSpan = GetAttribute("ColSpan", cell.ColSpan);
      cell.RowSpan = GetAttribute("RowSpan", cell.RowSpan);
      cell.Height = LoadHeight(cell.Height);

      PropertyCollection properties = new PropertyCollection();
      LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      // Default resets borders, paddings or background at once. Any other value is recorded and
      // applied after the loop, only if non-null.
      if (ContainsAttribute("Borders", "Default"))
        cell.Borders = new Borders();
      else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Paddings", "Default"))
        cell.Paddings = new Paddings();
      else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default"))
        cell.Background = new Background();
      else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));

      LoadBorders("Borders", "Borders", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          if (!Next()) return;
          if (_gridCellSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _gridCellSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                // Codes 2 to 5 are property children. Codes 6 and higher add content items in
                // document order, each created on the cell before its own subtree is read.
                switch (symbol)
                {
                  case 2: LoadAlignment("Alignment", "", properties); break;
                  case 3: LoadBorders("Borders", "", properties); break;
                  case 4: LoadPaddings("Paddings", "", properties); break;
                  case 5: LoadBackground("Background", "", properties); break;
                  case 6: LoadQuickText(cell.AddQuickText(GetAttribute("Content", string.Empty))); break;
                  case 7:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadQuickImage(cell.AddQuickImage(img));
                      break;
                    }
                  case 8: LoadQuickList(cell.AddQuickList()); break;
                  case 9: LoadQuickTable(cell.AddQuickTable()); break;
                  case 10: LoadText(cell.AddText()); break;
                  case 11:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadImage(cell.AddImage(img));
                      break;
                    }
                  case 12: LoadMetafile(cell.AddMetafile(GetMetafile(GetAttribute("Source", null)))); break;
                  case 13: LoadRule(cell.AddRule()); break;
                  case 14: LoadGap(cell.AddGap()); break;
                  case 15: LoadGroup(cell.AddGroup()); break;
                  case 16: LoadChain(cell.AddChain()); break;
                  case 17: LoadBand(cell.AddBand()); break;
                  case 18: LoadTable(cell.AddTable()); break;
                  case 19: LoadGrid(cell.AddGrid()); break;
                  case 20: LoadFlow(cell.AddFlow()); break;
                  case 21: LoadList(cell.AddList()); break;
                  case 22: LoadTree(cell.AddTree()); break;
                  case 23: LoadSite(cell.AddSite()); break;
                  case 24: LoadCanvas(cell.AddCanvas()); break;
                  case 25: LoadRotator(cell.AddRotator()); break;
                  case 26: LoadContainer(cell.AddContainer(GetAttribute("Name", null))); break;
                  // The referenced container must already be registered in _containers under the
                  // Container attribute, or the indexer throws. Fit defaults to false.
                  case 27: LoadCondition(cell.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false))); break;
                  case 28: LoadStretcher(cell.AddStretcher()); break;
                  case 29: cell.AddDummy(); break;
                  case 30: cell.AddPageBreak(); break;
                  case 31: LoadTOC(cell.AddTOC()); break;
                  case 32: LoadIndex(cell.AddIndex()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // Only non-null results are assigned, so resets made through Default keep their effect when
      // no other value was recorded.
      ContentAlignment cellAlg = GetContentAlignment("Alignment", properties);
      Borders cellBor = GetBorders("Borders", properties);
      Paddings cellPad = GetPaddings("Paddings", properties);
      Background cellBg = GetBackground("Background", properties);

      if (cellAlg != null) cell.Alignment = cellAlg;
      if (cellBor != null) cell.Borders = cellBor;
      if (cellPad != null) cell.Paddings = cellPad;
      if (cellBg != null) cell.Background = cellBg;
    }

    #endregion

    #region Load Flow

    /// <summary>
    /// Loads a flow. Flows can nest, since a child element with the flow's own name is loaded as a
    /// child flow through a recursive call.
    /// </summary>
    private void LoadFlow(Flow.IFlow flow)
    {
      // As in LoadGrid, the null check guards ContainsKey, and an unknown pattern name is ignored.
      string pattern = GetAttribute("Pattern", null);
      if (pattern != null && _flowPatterns.ContainsKey(pattern))
        flow.ApplyPattern(_flowPatterns[pattern]);

      // The width, height and KeepSolid values read here are assigned after any pattern has been
      // applied.
      flow.Width = LoadWidth(flow.Width);
      flow.Height = LoadHeight(flow.Height);
      flow.KeepSolid = GetAttribute("KeepSolid", flow.KeepSolid);

      // Unlike the grid, a flow also records an alignment, from both its attribute and its
      // Alignment child elements.
      PropertyCollection properties = new PropertyCollection();
      LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      if (ContainsAttribute("Borders", "Default"))
        flow.Borders = new Borders();
      else LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null)));

      // Default resets spacings to a new full Spacings object. Otherwise the attribute is split
      // and recorded.
      if (ContainsAttribute("Spacings", "Default"))
        flow.Spacings = new Spacings();
      else LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default"))
        flow.Paddings = new Paddings();
      else LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default"))
        flow.Background = new Background();
      else LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null)));

      // Second call for each recorded property, with the name repeated, made once all attribute
      // values are in the collection.
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      if (!_reader.IsEmptyElement)
      {
        bool flag = true;
        while (flag)
        {
          // If the stream ends before the flow's own end tag, the method returns at once and none
          // of the recorded properties are applied.
          if (!Next()) return;
          if (_flowSymbols.ContainsKey(_reader.Name))
          {
            short symbol = _flowSymbols[_reader.Name];
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                switch (symbol)
                {
                  // Code 1 on an opening tag is a nested flow, and the recursive call consumes
                  // everything up to its end tag. For example, with Flow > Flow > Text, the outer
                  // loop sees the inner start tag, the recursion reads Text and the inner end tag,
                  // and the next code-1 end tag the outer loop sees is its own.
                  case 1: LoadFlow(flow.AddFlow()); break;
                  case 2: LoadAlignment("Alignment", "", properties); break;
                  case 3: LoadBorders("Borders", "", properties); break;
                  case 4: LoadSpacings("Spacings", "", properties); break;
                  case 5: LoadPaddings("Paddings", "", properties); break;
                  case 6: LoadBackground("Background", "", properties); break;
                  case 7: LoadFlowColumn(flow.AddColumn()); break;
                  // Column and row breaks are markers added directly, with nothing more read for
                  // them.
                  case 8: flow.AddColumnBreak(); break;
                  case 9: flow.AddRowBreak(); break;
                  case 10: LoadQuickText(flow.AddQuickText(GetAttribute("Content", string.Empty))); break;
                  case 11:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadQuickImage(flow.AddQuickImage(img));
                      break;
                    }
                  case 12: LoadQuickList(flow.AddQuickList()); break;
                  case 13: LoadQuickTable(flow.AddQuickTable()); break;
                  case 14: LoadText(flow.AddText()); break;
                  case 15:
                    {
                      string source = GetAttribute("Source", null);
                      ImageConverter converter = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      Compressor compressor = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      Image img = GetImage(source, converter, compressor);
                      LoadImage(flow.AddImage(img));
                      break;
                    }
                  case 16: LoadMetafile(flow.AddMetafile(GetMetafile(GetAttribute("Source", null)))); break;
                  case 17: LoadRule(flow.AddRule()); break;
                  case 18: LoadGap(flow.AddGap()); break;
                  case 19: LoadGroup(flow.AddGroup()); break;
                  case 20: LoadChain(flow.AddChain()); break;
                  case 21: LoadBand(flow.AddBand()); break;
                  case 22: LoadTable(flow.AddTable()); break;
                  case 23: LoadGrid(flow.AddGrid()); break;
                  case 24: LoadList(flow.AddList()); break;
                  case 25: LoadTree(flow.AddTree()); break;
                  case 26: LoadSite(flow.AddSite()); break;
                  case 27: LoadCanvas(flow.AddCanvas()); break;
                  case 28: LoadRotator(flow.AddRotator()); break;
                  case 29: LoadContainer(flow.AddContainer(GetAttribute("Name", null))); break;
                  // The container must already exist in _containers under the Container attribute,
                  // or the indexer throws.
                  case 30: LoadCondition(flow.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false))); break;
                  case 31: LoadStretcher(flow.AddStretcher()); break;
                  case 32: flow.AddDummy(); break;
                  case 33: flow.AddPageBreak(); break;
                  case 34: LoadTOC(flow.AddTOC()); break;
                  case 35: LoadIndex(flow.AddIndex()); break;
                }
                break;
              case XmlNodeType.EndElement:
                if (symbol == 1) flag = false;
                break;
            }
          }
        }
      }


      // Properties recorded from attributes and children are applied together here. Null results
      // leave the flow's values, whether from a pattern or a Default reset, as they were.
      ContentAlignment cellAlg = GetContentAlignment("Alignment", properties);
      Borders cellBor = GetBorders("Borders", properties);
      Spacings cellSpa = GetSpacings("Spacings", properties);
      Paddings cellPad = GetPaddings("Paddings", properties);
      Background cellBg = GetBackground("Background", properties);

      if (cellAlg != null) flow.Alignment = cellAlg;
      if (cellBor != null) flow.Borders = cellBor;
      if (cellSpa != null) flow.Spacings = cellSpa;
      if (cellPad != null) flow.Paddings = cellPad;
      if (cellBg != null) flow.Background = cellBg;
    }
    #endregion
  }
}
