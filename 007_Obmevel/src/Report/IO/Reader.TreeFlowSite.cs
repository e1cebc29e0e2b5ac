/*
 * Builds report tree, tree node, flow, flow column and site objects from the XML under the shared
 * `_reader`, as part of the `Reader` class. Each loader follows the same steps: it sets the Id,
 * calls OnLoadStart, applies the data context and scalar attributes, and collects style values
 * into a local PropertyCollection. It then walks child elements through a per-element symbol table
 * until that element's own end tag, calling the loader for each child (some recursively). Finally
 * it turns the collected properties into style objects and calls OnLoadEnd. Every child loader
 * must consume input through its own end tag so the parent loop can resume at the right place.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Flow;
using Obmevel.Report.Tree;
using Obmevel.Utils;
using Brush = Obmevel.Graphics.Brush;
using Font = System.Drawing.Font;
using Image = Obmevel.Graphics.Image;
using Matrix = Obmevel.Graphics.Matrix;
using Pen = Obmevel.Graphics.Pen;

namespace Obmevel.Report.IO {
  internal partial class Reader {

    #region Tree

    /// <summary>
    /// Fills an already created tree from the current element; the caller chooses where the tree
    /// lives, e.g. tree.AddTree() for a nested one. Style values are gathered into one collection
    /// while the whole element is read and are applied only after the child loop ends.
    /// </summary>
    private void LoadTree(ITree tree) {
      // The Id is set before OnLoadStart is called, so the object passed to that hook already
      // carries its identifier.
      tree.Id = GetAttribute("Id", null);

      OnLoadStart(tree);

      // A null result leaves any data context the tree already has unchanged, rather than clearing
      // it.
      IDataContext dataContext = LoadDataContext();
      if (dataContext != null) {
        tree.DataContext = dataContext;
      }

      tree.Width = LoadWidth(null);
      // Each of these passes the tree's current value as the fallback argument to GetAttribute.
      tree.Indent = GetAttribute("Indent", tree.Indent);
      tree.Interval = GetAttribute("Interval", tree.Interval);
      tree.KeepSolid = GetAttribute("KeepSolid", tree.KeepSolid);
      tree.KeepWithNext = GetAttribute("KeepWithNext", tree.KeepWithNext);

      // The same Spacings category is loaded three ways into this one collection: from the
      // attribute value split into parts, from the call given the category name as path, and from
      // each <spacings> child with an empty path inside the loop; Lines is loaded the same way.
      // Nothing is read back out until after the loop.
      PropertyCollection properties = new PropertyCollection();
      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
      LoadSpacings("Spacings", "Spacings", properties);

      LoadTreeLines("Lines", properties, Converter.Split(GetAttribute("Lines", null)));
      LoadTreeLines("Lines", "Lines", properties);

      // An empty element such as <tree/> produces no EndElement node in XmlReader, so the child
      // loop is skipped entirely; entering the loop would run on into the siblings.
      if (!_reader.IsEmptyElement) {
        Boolean finded = true;
        while (finded) {
          // Running out of input returns at once, so OnLoadEnd is not called and the collected
          // spacings and lines are never assigned.
          if (!Next()) {
            return;
          }

          // Children whose names are not in the tree symbol table are skipped, including their end
          // tags, so they never end the loop.
          if (!_treeSymbols.ContainsKey(_reader.Name)) {
            continue;
          }

          Int16 symbol = _treeSymbols[_reader.Name];
          switch (_reader.NodeType) {
            case XmlNodeType.Element: {
              switch (symbol) {
                  //[BEGIN]: Tree nested elements
                  case 1: //tree
                  // The recursive call reads through the nested tree's own closing tag. Without
                  // that, the outer loop would see that tag as symbol 1 and stop too early.
                  LoadTree(tree.AddTree());
                  break;
                  case 2: //spacings
                  // A <spacings> child adds to the same collection as the attribute and path
                  // loads, so its position among the children does not matter.
                  LoadSpacings("Spacings", "", properties);
                  break;
                  case 3: //lines
                  LoadTreeLines("Lines", "", properties);
                  break;
                  case 4: //text
                  LoadText(tree.AddText());
                  break;
                  case 5: //image
                  // The Source attribute is resolved to an image by GetImage before the image is
                  // added. AddImage receives whatever GetImage returns.
                  LoadImage(tree.AddImage(GetImage(GetAttribute("Source", null))));
                  break;
                  case 6: //group
                  LoadGroup(tree.AddGroup());
                  break;
                  case 7: //grid
                  LoadGrid(tree.AddGrid());
                  break;
                  case 8: //slot
                  LoadSlot(tree.AddSlot());
                  break;
                  case 9: //list
                  LoadList(tree.AddList());
                  break;
                  case 10: //flow
                  LoadFlow(tree.AddFlow());
                  break;
                  case 11: //site
                  LoadSite(tree.AddSite());
                  break;
                  case 12: //canvas
                  LoadCanvas(tree.AddCanvas());
                  break;
                  case 13: //repeater
                  LoadRepeater(tree.AddRepeater());
                  break;
                  case 14: //pagenumber
                  LoadPageNumber(tree.AddPageNumber());
                  break;
                  case 15: //pagereference
                  // The Reference attribute is read from the child element and given to
                  // AddPageReference before LoadPageReference reads the rest.
                  LoadPageReference(tree.AddPageReference(GetAttribute("Reference", null)));
                  break;
                  case 16: //pagebreak
                  LoadPageBreak(tree.AddPageBreak());
                  break;
                  case 17: //node
                  // Nodes go through LoadTreeNode, which uses its own symbol table, so a node's
                  // children are matched against a different set of names than a tree's.
                  LoadTreeNode(tree.AddNode());
                  break;
                  case 18: //metafile
                  LoadMetafile(tree.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                  break;
                  case 19: //frame
                  // Frames are created from FactoryId and ExtensionId before the loader reads the
                  // rest of the element.
                  LoadFrame(tree.AddFrame(GetAttribute("FactoryId", null), GetAttribute("ExtensionId", null)));
                  break;
                  case 20: //gap
                  LoadGap(tree.AddGap());
                  break;
                  case 21: //injector
                  // An injector creates no element of its own. It hands its Id and the tree to the
                  // report's Callback if one is set; otherwise it uses OnInjectorDelegate; if
                  // neither is set, it is ignored.
                  if (_report.Callback != null) {
                    _report.Callback.OnInjector(GetAttribute("Id", null), tree);
                  } else if (_report.Delegates.OnInjectorDelegate != null) {
                    _report.Delegates.OnInjectorDelegate(GetAttribute("Id", null), tree);
                  }

                  break;
                  case 22: //metadata
                  // A fresh Metadata instance is passed for each <metadata> child, along with the
                  // tree it belongs to.
                  LoadMetadata(tree, new Metadata());
                  break;

                default:
                  break;
                //[END]
              }
            }
              break;

            case XmlNodeType.EndElement: {
              // Only the tree end tag stops the loop. Because nested trees consume their own end
              // tags, the one seen here belongs to this element.
              if (symbol == 1) {//tree (nested)
                finded = false;
              }
            }
              break;
            // Text, whitespace and other node types are skipped, even when their name appears in
            // the table.
            default:
              continue;
          }
        }
      }

      // Each Get call builds one object from everything gathered; a null result keeps the tree's
      // existing Spacings or Lines.
      Spacings spacings = GetSpacings("Spacings", properties);
      Lines lines = GetTreeLines("Lines", properties);

      if (spacings != null) {
        tree.Spacings = spacings;
      }

      if (lines != null) {
        tree.Lines = lines;
      }

      // OnLoadEnd is reached only when the element's end tag was found or the element was empty.
      OnLoadEnd(tree);
    }

    /// <summary>
    /// Fills a tree node the same way as LoadTree, with a Node-specific symbol table. It has no
    /// Width, Indent, Interval or style collections; only KeepSolid and the data context are read
    /// before its children.
    /// </summary>
    private void LoadTreeNode(INode node) {
      node.Id = GetAttribute("Id", null);

      OnLoadStart(node);

      IDataContext dataContext = LoadDataContext();
      if (dataContext != null) {
        node.DataContext = dataContext;
      }

      // The node's current KeepSolid is the fallback passed to GetAttribute.
      node.KeepSolid = GetAttribute("KeepSolid", node.KeepSolid);

      if (!_reader.IsEmptyElement) {
        Boolean finded = true;
        while (finded) {
          // As in LoadTree, end of input returns early and skips OnLoadEnd.
          if (!Next()) {
            return;
          }

          // Names outside the node table are ignored, so they cannot end the node loop.
          if (!_treeNodeSymbols.ContainsKey(_reader.Name)) {
            continue;
          }

          Int16 symbol = _treeNodeSymbols[_reader.Name];
          switch (_reader.NodeType) {
            case XmlNodeType.Element: {
              switch (symbol) {
                  //[BEGIN]: Tree:node nested elements

                  case 1: //node (nested)
                  // Recursion here reads through the nested node's end tag, so the end tag matched
                  // below is this node's own.
                  LoadTreeNode(node.AddNode());
                  break;
                  case 2: //text
                  LoadText(node.AddText());
                  break;
                  case 3: //image
                  LoadImage(node.AddImage(GetImage(GetAttribute("Source", null))));
                  break;
                  case 4: //group
                  LoadGroup(node.AddGroup());
                  break;
                  case 5: //grid
                  LoadGrid(node.AddGrid());
                  break;
                  case 6: //slot
                  LoadSlot(node.AddSlot());
                  break;
                  case 7: //list
                  LoadList(node.AddList());
                  break;
                  case 8: //tree
                  // A tree inside a node is loaded by LoadTree, which consumes its closing tag. In
                  // this table that tag would be symbol 8 anyway, so it could not end the node
                  // loop.
                  LoadTree(node.AddTree());
                  break;
                  case 9: //flow
                  LoadFlow(node.AddFlow());
                  break;
                  case 10: //site
                  LoadSite(node.AddSite());
                  break;
                  case 11: //canvas
                  LoadCanvas(node.AddCanvas());
                  break;
                  case 12: //repeater
                  LoadRepeater(node.AddRepeater());
                  break;
                  case 13: //pagenumber
                  LoadPageNumber(node.AddPageNumber());
                  break;
                  case 14: //pagereference
                  LoadPageReference(node.AddPageReference(GetAttribute("Reference", null)));
                  break;
                  case 15: //pagebreak
                  LoadPageBreak(node.AddPageBreak());
                  break;
                  case 16: //metafile
                  LoadMetafile(node.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                  break;
                  case 17: //frame
                  LoadFrame(node.AddFrame(GetAttribute("FactoryId", null), GetAttribute("ExtensionId", null)));
                  break;
                  case 18: //gap
                  LoadGap(node.AddGap());
                  break;
                  case 19: //injector
                  // Injectors go to Callback first and fall back to OnInjectorDelegate. With
                  // neither set, nothing happens.
                  if (_report.Callback != null) {
                    _report.Callback.OnInjector(GetAttribute("Id", null), node);
                  } else if (_report.Delegates.OnInjectorDelegate != null) {
                    _report.Delegates.OnInjectorDelegate(GetAttribute("Id", null), node);
                  }

                  break;
                  case 20: //metadata
                  LoadMetadata(node, new Metadata());
                  break;

                default:
                  break;
                  //[END]
              }
            }
              break;
            case XmlNodeType.EndElement: {
              // Symbol 1 is node here, so only the closing tag of this node, reached after all
              // nested nodes returned, sets the exit flag.
              if (symbol == 1) {//node (nested)
                finded = false;
              }
            }
              break;
            default:
              continue;
          }
        }
      }

      OnLoadEnd(node);
    }

    /// <summary>
    /// Tree lines are stored as pen values under the given category, so an attribute list feeds the
    /// same property keys that LoadPen uses.
    /// </summary>
    private void LoadTreeLines(String category, PropertyCollection properties, String[] values) {
      LoadPen(category, properties, values);
    }

    /// <summary>
    /// Same as the overload above, but reads the pen from the element path instead of an attribute
    /// value list.
    /// </summary>
    private void LoadTreeLines(String category, String path, PropertyCollection properties) {
      LoadPen(category, path, properties);
    }

    /// <summary>
    /// Builds the pen from the collected properties and wraps it in Lines. A null pen gives null,
    /// which makes LoadTree keep the tree's existing Lines.
    /// </summary>
    private Lines GetTreeLines(String category, PropertyCollection properties) {
      Pen pen = GetPen(category, properties);
      return pen != null ? new Lines(pen) : null;
    }

    #endregion Tree

    #region Flow

    #region Flow

    /// <summary>
    /// Loads a flow and its children. Compared with a tree, it also reads Height, has no Lines or
    /// Indent, and accepts column and columnbreak children.
    /// </summary>
    private void LoadFlow(IFlow flow) {
      flow.Id = GetAttribute("Id", null);

      OnLoadStart(flow);

      IDataContext dataContext = LoadDataContext();
      if (dataContext != null) {
        flow.DataContext = dataContext;
      }

      // Width and Height are both read with a null argument before any children are processed.
      flow.Width = LoadWidth(null);
      flow.Height = LoadHeight(null);
      flow.KeepSolid = GetAttribute("KeepSolid", flow.KeepSolid);
      flow.KeepWithNext = GetAttribute("KeepWithNext", flow.KeepWithNext);

      // Spacings are the only style collected for a flow: attribute list first, then the path
      // load, then any <spacings> children inside the loop.
      PropertyCollection properties = new PropertyCollection();
      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
      LoadSpacings("Spacings", "Spacings", properties);

      if (!_reader.IsEmptyElement) {
        Boolean finded = true;
        while (finded) {
          // Returning early at end of input leaves the flow's Spacings unset and OnLoadEnd
          // uncalled.
          if (!Next()) {
            return;
          }

          if (!_flowSymbols.ContainsKey(_reader.Name)) {
            continue;
          }

          Int16 symbol = _flowSymbols[_reader.Name];
          switch (_reader.NodeType) {
            case XmlNodeType.Element: {
              switch (symbol) {
                  //[BEGIN]: Flow nested elements

                  case 1: //flow
                  // The recursive flow load reads through its own closing tag, so the check for
                  // symbol 1 below only matches this flow's end.
                  LoadFlow(flow.AddFlow());
                  break;
                  case 2: //spacings
                  LoadSpacings("Spacings", "", properties);
                  break;
                  case 3: //column
                  // Columns use LoadFlowColumn, whose table also numbers its own closing tag as 1.
                  // The column's end tag is consumed there and never reaches this loop.
                  LoadFlowColumn(flow.AddColumn());
                  break;
                  case 4: //text
                  LoadText(flow.AddText());
                  break;
                  case 5: //image
                  LoadImage(flow.AddImage(GetImage(GetAttribute("Source", null))));
                  break;
                  case 6: //group
                  LoadGroup(flow.AddGroup());
                  break;
                  case 7: //grid
                  LoadGrid(flow.AddGrid());
                  break;
                  case 8: //slot
                  LoadSlot(flow.AddSlot());
                  break;
                  case 9: //list
                  LoadList(flow.AddList());
                  break;
                  case 10: //tree
                  LoadTree(flow.AddTree());
                  break;
                  case 11: //site
                  LoadSite(flow.AddSite());
                  break;
                  case 12: //canvas
                  LoadCanvas(flow.AddCanvas());
                  break;
                  case 13: //repeater
                  LoadRepeater(flow.AddRepeater());
                  break;
                  case 14: //pagenumber
                  LoadPageNumber(flow.AddPageNumber());
                  break;
                  case 15: //pagereference
                  LoadPageReference(flow.AddPageReference(GetAttribute("Reference", null)));
                  break;
                  case 16: //pagebreak
                  LoadPageBreak(flow.AddPageBreak());
                  break;
                  case 17: //columnbreak
                  // A column break carries nothing to load, so it is only added and no loader is
                  // called for it.
                  flow.AddColumnBreak();
                  break;
                  case 18: //metafile
                  LoadMetafile(flow.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                  break;
                  case 19: //frame
                  LoadFrame(flow.AddFrame(GetAttribute("FactoryId", null), GetAttribute("ExtensionId", null)));
                  break;
                  case 20: //gap
                  LoadGap(flow.AddGap());
                  break;
                  case 21: //injector
                  // Callback wins over OnInjectorDelegate when both are set; the flow itself is
                  // passed as the target.
                  if (_report.Callback != null) {
                    _report.Callback.OnInjector(GetAttribute("Id", null), flow);
                  } else if (_report.Delegates.OnInjectorDelegate != null) {
                    _report.Delegates.OnInjectorDelegate(GetAttribute("Id", null), flow);
                  }

                  break;
                  case 22: //metadata
                  LoadMetadata(flow, new Metadata());
                  break;

                default:
                  break;
                  //[END]
              }
            }
              break;
            case XmlNodeType.EndElement: {
              // Ends the loop on this flow's closing tag only; nested flows have already consumed
              // theirs.
              if (symbol == 1) {//flow (nested)
                finded = false;
              }
            }
              break;
            default:
              continue;
          }
        }
      }

      // A null result means no spacings were collected, and the flow keeps its current Spacings.
      Spacings spacings = GetSpacings("Spacings", properties);

      if (spacings != null) {
        flow.Spacings = spacings;
      }

      OnLoadEnd(flow);
    }

    #endregion Flow

    #region Column

    /// <summary>
    /// Loads one flow column. It only collects styles and metadata and adds no content children. It
    /// gathers six style categories into one collection and assigns each non-null result once the
    /// column's end tag is reached.
    /// </summary>
    private void LoadFlowColumn(IColumn column) {
      column.Id = GetAttribute("Id", null);

      OnLoadStart(column);

      IDataContext dataContext = LoadDataContext();
      if (dataContext != null) {
        column.DataContext = dataContext;
      }

      column.Width = LoadWidth(null);

      PropertyCollection properties = new PropertyCollection();
      // Alignment, spacings and paddings attributes are split with Converter.Split's default
      // separator. Borders, background and foreground below are split on ';'.
      LoadAlignment("Alignment", properties, Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null), ';'));
      LoadBorders("Borders", "Borders", properties);

      // Columns use HorizontalSpacings instead of the full Spacings used by trees, flows and
      // sites, both here and for the <spacings> child.
      LoadHorizontalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null))); //use Horizontal
      LoadHorizontalSpacings("Spacings", "Spacings", properties);

      LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
      LoadPaddings("Paddings", "Paddings", properties);

      LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null), ';'));
      LoadBackground("Background", "Background", properties);

      LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground", null), ';'));
      LoadForeground("Foreground", "Foreground", properties);

      if (!_reader.IsEmptyElement) {
        Boolean finded = true;
        while (finded) {
          if (!Next()) {
            // End of input returns early, so none of the six styles are assigned and OnLoadEnd is
            // skipped.
            return;
          }

          if (!_flowColumnSymbols.ContainsKey(_reader.Name)) {
            continue;
          }

          Int16 symbol = _flowColumnSymbols[_reader.Name];
          switch (_reader.NodeType) {
            case XmlNodeType.Element: {
              // Symbol 1 is the column's own name. It has no Element case, so a nested <column>
              // start tag is ignored, and only the EndElement branch uses it.
              switch (symbol) {
                  //[BEGIN]: Flow:column nested elements
                  case 2:  //alignment
                  LoadAlignment("Alignment", "", properties);
                  break;
                  case 3:  //borders
                  LoadBorders("Borders", "", properties);
                  break;
                  case 4: //spacings
                  LoadHorizontalSpacings("Spacings", "", properties); //use Horizontal
                  break;
                  case 5:  //paddings
                  LoadPaddings("Paddings", "", properties);
                  break;
                  case 6: //background
                  LoadBackground("Background", "", properties);
                  break;
                  case 7: //foreground
                  LoadForeground("Foreground", "", properties);
                  break;
                  case 8: //metadata
                  LoadMetadata(column, new Metadata());
                  break;

                default:
                  break;
                  //[END]
              }
            }
              break;
            case XmlNodeType.EndElement: {
              // The first column end tag seen ends the loop, because nothing inside a column
              // consumes one.
              if (symbol == 1) { //column
                finded = false;
              }
            }
              break;

            default:
              continue;
          }
        }
      }

      // Every style is built from the combined collection after the loop. Any category that yields
      // null leaves the column's current value in place.
      Alignment alignment = GetAlignment("Alignment", properties);
      Borders borders = GetBorders("Borders", properties);
      HorizontalSpacings spacings = GetHorizontalSpacings("Spacings", properties);

      Paddings paddings = GetPaddings("Paddings", properties);
      Background background = GetBackground("Background", properties);
      Foreground foreground = GetForeground("Foreground", properties);

      if (alignment != null) {
        column.Alignment = alignment;
      }

      if (borders != null) {
        column.Borders = borders;
      }

      if (spacings != null) {
        column.Spacings = spacings;
      }

      if (paddings != null) {
        column.Paddings = paddings;
      }

      if (background != null) {
        column.Background = background;
      }

      if (foreground != null) {
        column.Foreground = foreground;
      }


      OnLoadEnd(column);
    }

    #endregion Column

    #endregion Flow

    #region Site

    #region Site

    /// <summary>
    /// Loads a site, which places children at explicit positions. Most content children are added
    /// with Left, Top and Angle attributes. Shapes go into site.Shapes. Borders, spacings,
    /// paddings, background and foreground are collected like a column's but use full Spacings.
    /// </summary>
    private void LoadSite(ISite site) {
      site.Id = GetAttribute("Id", null);

      OnLoadStart(site);

      IDataContext dataContext = LoadDataContext();
      if (dataContext != null) {
        site.DataContext = dataContext;
      }

      site.Width = LoadWidth(null);
      site.Height = LoadHeight(null);

      // Unlike trees and flows, a site reads KeepWithNext but not KeepSolid.
      site.KeepWithNext = GetAttribute("KeepWithNext", site.KeepWithNext);

      PropertyCollection properties = new PropertyCollection();
      // Borders, Background and Foreground attribute values are split on ';', while Spacings and
      // Paddings use Converter.Split's default separator.
      LoadBorders("Borders", properties, Converter.Split(GetAttribute("Borders", null), ';'));
      LoadBorders("Borders", "Borders", properties);

      LoadSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
      LoadSpacings("Spacings", "Spacings", properties);

      LoadPaddings("Paddings", properties, Converter.Split(GetAttribute("Paddings", null)));
      LoadPaddings("Paddings", "Paddings", properties);

      LoadBackground("Background", properties, Converter.Split(GetAttribute("Background", null), ';'));
      LoadBackground("Background", "Background", properties);

      LoadForeground("Foreground", properties, Converter.Split(GetAttribute("Foreground", null), ';'));
      LoadForeground("Foreground", "Foreground", properties);

      if (!_reader.IsEmptyElement) {
        Boolean finded = true;
        while (finded) {
          // End of input returns early, leaving all collected styles unassigned and OnLoadEnd
          // uncalled.
          if (!Next()) {
            return;
          }

          if (!_siteSymbols.ContainsKey(_reader.Name)) {
            continue;
          }

          Int16 symbol = _siteSymbols[_reader.Name];
          switch (_reader.NodeType) {
            case XmlNodeType.Element: {
              switch (symbol) {
                  //[BEGIN]: Site nested elements
                  case 1: //site
                  // Each positioned child reads Left, Top and Angle with 0F as the fallback. A
                  // child with none of them is placed at 0,0 with angle 0.
                  LoadSite(site.AddSite(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  //shape
                  case 2:  //borders
                  LoadBorders("Borders", "", properties);
                  break;
                  case 3: //spacings
                  LoadSpacings("Spacings", "", properties);
                  break;
                  case 4:  //paddings
                  LoadPaddings("Paddings", "", properties);
                  break;
                  case 5: //background
                  LoadBackground("Background", "", properties);
                  break;
                //data
                  case 6: //text
                  // Text and the other content children below take the same three position
                  // attributes, read from the child element before its loader runs.
                  LoadText(site.AddText(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 7: //image
                  // For images, the Source is resolved by GetImage first, and the position follows
                  // it in AddImage's arguments.
                  LoadImage(site.AddImage(GetImage(GetAttribute("Source", null)), GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 8: //group
                  LoadGroup(site.AddGroup(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 9: //grid
                  LoadGrid(site.AddGrid(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 10: //slot
                  LoadSlot(site.AddSlot(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 11: //list
                  LoadList(site.AddList(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 12: //tree
                  LoadTree(site.AddTree(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 13: //flow
                  LoadFlow(site.AddFlow(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 14: //canvas
                  LoadCanvas(site.AddCanvas(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 15: //repeater
                  LoadRepeater(site.AddRepeater(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 16: //pagenumber
                  LoadPageNumber(site.AddPageNumber(GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 17: //pagereference
                  LoadPageReference(site.AddPageReference(GetAttribute("Reference", null), GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                //shapes
                  case 18: //label
                  // Shapes are added through site.Shapes and are not given the Left, Top and Angle
                  // attributes here. Their own loaders read whatever geometry they need.
                  LoadLabel(site.Shapes.AddLabel());
                  break;
                  case 19: //line
                  LoadLine(site.Shapes.AddLine());
                  break;
                  case 20: //polyline
                  LoadPolyline(site.Shapes.AddPolyline());
                  break;
                  case 21: //polygon
                  LoadPolygon(site.Shapes.AddPolygon());
                  break;
                  case 22: //rectangle
                  LoadRectangle(site.Shapes.AddRectangle());
                  break;
                  case 23: //ellipse
                  LoadEllipse(site.Shapes.AddEllipse());
                  break;
                  case 24: //arc
                  LoadArc(site.Shapes.AddArc());
                  break;
                  case 25: //pie
                  LoadPie(site.Shapes.AddPie());
                  break;
                  case 26: //path
                  LoadPath(site.Shapes.AddPath());
                  break;
                //extended
                  case 27: //metafile
                  // A metafile's Source is resolved through GetMetafile and is then positioned
                  // like the other content children.
                  LoadMetafile(site.AddMetafile(GetMetafile(GetAttribute("Source", null)), GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                  case 28: //frame
                  // A frame takes FactoryId and ExtensionId as well as the three position
                  // attributes.
                  LoadFrame(site.AddFrame(GetAttribute("FactoryId", null), GetAttribute("ExtensionId", null), GetAttribute("Left", 0F), GetAttribute("Top", 0F), GetAttribute("Angle", 0F)));
                  break;
                //hooks
                  case 29://injector
                  // An injector passes its Id and the site to Callback, or to OnInjectorDelegate
                  // when there is no Callback.
                  if (_report.Callback != null) {
                    _report.Callback.OnInjector(GetAttribute("Id", null), site);
                  } else if (_report.Delegates.OnInjectorDelegate != null) {
                    _report.Delegates.OnInjectorDelegate(GetAttribute("Id", null), site);
                  }

                  break;
                  // The <foreground> child is listed after the hooks in the table but feeds the
                  // same collection as the Foreground attribute.
                  case 30: //foreground
                  LoadForeground("Foreground", "", properties);
                  break;
                  case 31: //metadata
                  LoadMetadata(site, new Metadata());
                  break;

                default:
                  break;
                  //[END]
              }
            }
              break;
            case XmlNodeType.EndElement: {
              // Only this site's own closing tag ends the loop, because nested sites consume
              // theirs through the recursive call.
              if (symbol == 1) { // site
                finded = false;
              }
            }
              break;

            default:
              continue;
          }
        }
      }

      // All five styles are built from the one collection after the loop. Each non-null result
      // replaces the site's current value, and a null one leaves it as it was.
      Borders borders = GetBorders("Borders", properties);
      Spacings spacings = GetSpacings("Spacings", properties);
      Paddings paddings = GetPaddings("Paddings", properties);
      Background background = GetBackground("Background", properties);
      Foreground foreground = GetForeground("Foreground", properties);

      if (borders != null) {
        site.Borders = borders;
      }

      if (spacings != null) {
        site.Spacings = spacings;
      }

      if (paddings != null) {
        site.Paddings = paddings;
      }

      if (background != null) {
        site.Background = background;
      }

      if (foreground != null) {
        site.Foreground = foreground;
      }

      // Reached only when the site's end tag was found or the element was empty.
      OnLoadEnd(site);
    }

    #endregion Site
    #endregion Site
  }
}
