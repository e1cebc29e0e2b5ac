/*
 * Reads report layout elements from XML into the report object model: flow columns, lists and list
 * items, trees with their nodes and captions, sites, and the label, line, polyline and polygon
 * shapes. Each loader first reads the current element's attributes from the shared _reader and
 * gathers style settings into a local PropertyCollection. It then walks the child nodes with
 * Next(), dispatching on the number that a per-element symbol table assigns to each tag name,
 * until the end tag mapped to index 1 is reached. Container loaders call the loaders for the
 * content they hold, including themselves, so the reader position is the state every method
 * shares: a call starts on its element's start tag and, when the element is not self-closing,
 * returns with the reader on that element's end tag. Gathered styles are resolved by Get* helpers
 * and applied only after all children have been read.
 */
using System;
using System.Xml;
using System.Drawing;
using System.Security.Cryptography;
using System.Collections.Generic;

using Obmevel.Utils;
using Obmevel.Report.IO;
using Obmevel.Report.Flow;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Shapes;

namespace Obmevel.Report.IO.XML
{
  using Graphics;
  using Graphics.Image;
  using Graphics.Image.Converters;
  using Graphics.Image.Compressors;

  internal partial class Reader
  {
    /// <summary>
    /// Reads a flow column element: width, alignment, borders, spacings, paddings and background.
    /// Each style can come from three sources on the same element, all gathered into one
    /// PropertyCollection under the style's name: the compact attribute value split into parts,
    /// attributes that carry the style name as a prefix, and child elements. The gathered values
    /// are resolved and copied onto the column only after the end tag is reached.
    /// </summary>
    private void LoadFlowColumn(IColumn column)
    {
      // The column's current width is passed to LoadWidth as the fallback, and the result is
      // assigned back directly.
      column.Width = LoadWidth(column.Width);

      PropertyCollection properties = new PropertyCollection();

      // Alignment has no "Default" reset, unlike the styles below. The compact attribute, split by
      // Converter.Split, and the Alignment-prefixed attributes both feed the same "Alignment"
      // entry, with null passed as the fallback when the attribute is absent.
      LoadAlignment("Alignment", properties, Obmevel.Utils.Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      // An attribute value of "Default" puts a fresh instance on the column and skips parsing the
      // compact value. Prefixed attributes and child elements are still read below, so a non-null
      // result from them replaces that fresh instance at the end. For example, Borders="Default"
      // combined with a Borders child element ends with the child's borders.
      if (ContainsAttribute("Borders", "Default") == true)
        column.Borders = new Borders();
      else
        LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Spacings", "Default") == true)
        column.Spacings = new Spacings();
      else
        LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default") == true)
        column.Paddings = new Paddings();
      else
        LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default") == true)
        column.Background = new Background();
      else
        LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));

      // The prefixed attribute forms are read after the compact forms, into the same property
      // entries, and before any child element.
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      // A self-closing element has no child nodes and no end tag, so the loop is skipped and only
      // the attribute values gathered above are applied.
      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          // When Next() reports false the method returns at once, which skips the final step that
          // copies the gathered styles onto the column.
          if (Next() == false)
            return;

          // Tag names that are not in _flowColumnSymbols match nothing here and are ignored.
          if (_flowColumnSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                // Indices 2 to 6 select the style child elements. These calls pass an empty
                // prefix, whereas the attribute forms above pass the style name.
                Int16 index = _flowColumnSymbols[_reader.Name];
                switch (index)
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
                // Index 1 is the column's own tag, and only its end tag stops the loop. A start
                // tag with index 1 matches no case and is ignored.
                index = _flowColumnSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Each Get* helper resolves what was gathered under its name. A null result leaves the
      // column's current value in place, including a fresh instance set from "Default".
      ContentAlignment      alignment;
      Borders               borders;
      Spacings              spacings;
      Paddings              paddings;
      Background            background;

                            alignment = GetContentAlignment("Alignment", properties);
                            borders = GetBorders("Borders", properties);
                            spacings = GetSpacings("Spacings", properties);
                            paddings = GetPaddings("Paddings", properties);
                            background = GetBackground("Background", properties);

      if (alignment != null)
        column.Alignment = alignment;

      if (borders != null)
        column.Borders = borders;

      if (spacings != null)
        column.Spacings = spacings;

      if (paddings != null)
        column.Paddings = paddings;

      if (background != null)
        column.Background = background;
    }

    /// <summary>
    /// Reads a list element: pattern, numbering, size, KeepSolid, bullets and box styles, and its
    /// items. Styles follow the same three-source gathering as flow columns, with bullets as an
    /// extra entry.
    /// </summary>
    private void LoadList(IList list)
    {
      // The named pattern is applied first, and every later attribute uses the list's current
      // value as its fallback. Explicit attributes therefore override the pattern, and absent ones
      // keep it: after a pattern that sets StartNumber to 5, no attribute leaves 5, while
      // StartNumber="1" gives 1. A pattern name missing from _listPatterns is skipped without
      // error.
      String name = GetAttribute("Pattern", null);
      if ((name != null) && (_listPatterns.ContainsKey(name) == true))
        list.ApplyPattern(_listPatterns[name]);

      list.StartNumber = GetAttribute("StartNumber", list.StartNumber);
      list.Interval = GetAttribute("Interval", list.Interval);

      list.Width = LoadWidth(list.Width);
      list.Height = LoadHeight(list.Height);

      list.KeepSolid = GetAttribute("KeepSolid", list.KeepSolid);

      PropertyCollection properties = new PropertyCollection();

      // Bullets use the same "Default" rule as the box styles: a fresh Bullets instance, with
      // prefixed and child forms still able to replace it.
      if (ContainsAttribute("Bullets", "Default") == true)
        list.Bullets = new Bullets();
      else
        LoadListBullets("Bullets", properties, Obmevel.Utils.Converter.Split(GetAttribute("Bullets", null)));

      if (ContainsAttribute("Borders", "Default") == true)
        list.Borders = new Borders();
      else
        LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Spacings", "Default") == true)
        list.Spacings = new Spacings();
      else
        LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default") == true)
        list.Paddings = new Paddings();
      else
        LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default") == true)
        list.Background = new Background();
      else
        LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));

      LoadListBullets("Bullets", "Bullets", properties);
      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      // A self-closing list gets only its attribute settings and no items.
      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          // Returning here skips applying the gathered bullets and box styles to the list.
          if (Next() == false)
            return;

          if (_listSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _listSymbols[_reader.Name];
                switch (index)
                {
                  case 2:
                    LoadListBullets("Bullets", "", properties);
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
                  // Index 7 adds a new item and reads it at once, so items follow their document
                  // order. LoadListItem returns on the item's end tag, which leaves the reader
                  // ready for the list's next child.
                  case 7:
                    LoadListItem(list.AddItem());
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _listSymbols[_reader.Name];
                switch (index)
                {
                  // The list's own end tag stops the loop. Items were already added during the
                  // loop and need no step after it.
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Bullets and box styles are resolved from every gathered source and assigned only when
      // non-null.
      Bullets               bullets;
      Borders               borders;
      Spacings              spacings;
      Paddings              paddings;
      Background            background;

                            bullets = GetListBullets("Bullets", properties);
                            borders = GetBorders("Borders", properties);
                            spacings = GetSpacings("Spacings", properties);
                            paddings = GetPaddings("Paddings", properties);
                            background = GetBackground("Background", properties);

      if (bullets != null)
        list.Bullets = bullets;

      if (borders != null)
        list.Borders = borders;

      if (spacings != null)
        list.Spacings = spacings;

      if (paddings != null)
        list.Paddings = paddings;

      if (background != null)
        list.Background = background;
    }

    /// <summary>
    /// Reads one list item: its two keep flags, then its content, with each recognised child tag
    /// adding one block in document order. The item gathers no styles, so it returns directly on
    /// its end tag or when Next() reports false.
    /// </summary>
    private void LoadListItem(IItem item)
    {
      // The current flag values serve as fallbacks, so flags that are absent keep whatever the
      // item already had.
      item.KeepSolid = GetAttribute("KeepSolid", item.KeepSolid);
      item.KeepWithNext = GetAttribute("KeepWithNext", item.KeepWithNext);

      // A self-closing item has no content and no end tag.
      if (_reader.IsEmptyElement == true)
        return;

      while (true)
      {
        if (Next() == false)
          return;

        if (_listItemSymbols.ContainsKey(_reader.Name))
        {
          switch (_reader.NodeType)
          {
            case XmlNodeType.Element:
              Int16 index = _listItemSymbols[_reader.Name];
              switch (index)
              {
                // The quick text takes its content from the Content attribute, which falls back to
                // an empty string rather than null.
                case 2:
                  LoadQuickText(item.AddQuickText(GetAttribute("Content", String.Empty)));
                  break;
                // An image is built from three attributes of the same tag. Source is the image
                // source; the compact Converter and Compressor values are split and turned into
                // objects by LoadImageConverter and LoadImageCompressor. GetImage combines the
                // three, and the tag's remaining settings are read after the image has been added.
                case 3:
                  {
                    String                source;
                    Converter             converter;
                    Compressor            compressor;
                    Graphics.Image        image;

                    source                  = GetAttribute("Source", null);
                    converter               = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                    compressor              = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                    image                   = GetImage(source, converter, compressor);

                    LoadQuickImage(item.AddQuickImage(image));
                  }
                  break;
                case 4:
                  LoadQuickList(item.AddQuickList());
                  break;
                case 5:
                  LoadQuickTable(item.AddQuickTable());
                  break;
                case 6:
                  LoadText(item.AddText());
                  break;
                // Index 7 builds the image exactly as index 3 does, but adds a full image block
                // instead of a quick image.
                case 7:
                  {
                    String                source;
                    Converter             converter;
                    Compressor            compressor;
                    Graphics.Image        image;

                    source                  = GetAttribute("Source", null);
                    converter               = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                    compressor              = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                    image                   = GetImage(source, converter, compressor);

                    LoadImage(item.AddImage(image));
                  }
                  break;
                // The metafile is obtained from the Source attribute before it is added, and
                // LoadMetafile then reads the rest of the tag.
                case 8:
                  LoadMetafile(item.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                  break;
                case 9:
                  LoadRule(item.AddRule());
                  break;
                case 10:
                  LoadGap(item.AddGap());
                  break;
                // Nested blocks recurse into their own loaders, which read up to their own end
                // tags, so this loop resumes on the item's next child.
                case 11:
                  LoadGroup(item.AddGroup());
                  break;
                case 12:
                  LoadChain(item.AddChain());
                  break;
                case 13:
                  LoadBand(item.AddBand());
                  break;
                case 14:
                  LoadTable(item.AddTable());
                  break;
                case 15:
                  LoadGrid(item.AddGrid());
                  break;
                case 16:
                  LoadFlow(item.AddFlow());
                  break;
                case 17:
                  LoadList(item.AddList());
                  break;
                case 18:
                  LoadTree(item.AddTree());
                  break;
                case 19:
                  LoadSite(item.AddSite());
                  break;
                case 20:
                  LoadCanvas(item.AddCanvas());
                  break;
                case 21:
                  LoadRotator(item.AddRotator());
                  break;
                // The container is created with the name from its Name attribute, which falls back
                // to null.
                case 22:
                  LoadContainer(item.AddContainer(GetAttribute("Name", null)));
                  break;
                // The container is looked up in _containers by the Container attribute at the
                // moment this tag is read, so that name must already be present in _containers.
                // Fit falls back to false.
                case 23:
                  LoadCondition(item.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                  break;
                case 24:
                  LoadStretcher(item.AddStretcher());
                  break;
                // Dummy and page-break tags add a block without calling a loader, so none of their
                // attributes are read.
                case 25:
                  item.AddDummy();
                  break;
                case 26:
                  item.AddPageBreak();
                  break;
                case 27:
                  LoadTOC(item.AddTOC());
                  break;
                case 28:
                  LoadIndex(item.AddIndex());
                  break;
              }
              break;
            case XmlNodeType.EndElement:
              index = _listItemSymbols[_reader.Name];
              switch (index)
              {
                // Only the item's own end tag ends reading. Unlike the other loaders, nothing
                // needs to be applied afterwards.
                case 1:
                  return;
              }
              break;
          }
        }
      }
    }

    /// <summary>
    /// Reads a tree element: pattern, size, KeepSolid, box styles and the root node. The styles are
    /// gathered from compact, prefixed and child sources as in LoadList, but a tree has no bullets
    /// or alignment.
    /// </summary>
    private void LoadTree(ITree tree)
    {
      // The pattern is applied before the size and KeepSolid attributes, so explicit attributes
      // override the values the pattern set.
      String name = GetAttribute("Pattern", null);
      if ((name != null) && (_treePatterns.ContainsKey(name) == true))
        tree.ApplyPattern(_treePatterns[name]);

      tree.Width = LoadWidth(tree.Width);
      tree.Height = LoadHeight(tree.Height);

      tree.KeepSolid = GetAttribute("KeepSolid", tree.KeepSolid);

      PropertyCollection properties = new PropertyCollection();

      if (ContainsAttribute("Borders", "Default") == true)
        tree.Borders = new Borders();
      else
        LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Spacings", "Default") == true)
        tree.Spacings = new Spacings();
      else
        LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default") == true)
        tree.Paddings = new Paddings();
      else
        LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default") == true)
        tree.Background = new Background();
      else
        LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));

      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;

          if (_treeSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _treeSymbols[_reader.Name];
                switch (index)
                {
                  // The node tag is read into the existing tree.Root and does not create a new
                  // node. A second node tag at this level is therefore read into the same root
                  // again.
                  case 2:
                    LoadTreeNode(tree.Root);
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
                index = _treeSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // The box styles are resolved after all children and replace the tree's values only when
      // non-null.
      Borders               borders;
      Spacings              spacings;
      Paddings              paddings;
      Background            background;

                            borders = GetBorders("Borders", properties);
                            spacings = GetSpacings("Spacings", properties);
                            paddings = GetPaddings("Paddings", properties);
                            background = GetBackground("Background", properties);

      if (borders != null)
        tree.Borders = borders;

      if (spacings != null)
        tree.Spacings = spacings;

      if (paddings != null)
        tree.Paddings = paddings;

      if (background != null)
        tree.Background = background;
    }

    /// <summary>
    /// Reads one tree node: Indent, Interval and KeepSolid, the line style, the caption and any
    /// child nodes. Child nodes recurse through this same method, so the depth of the XML sets the
    /// depth of the tree.
    /// </summary>
    private void LoadTreeNode(INode node)
    {
      // Each attribute falls back to the node's current value, so values set earlier on the node
      // survive when the attribute is absent.
      node.Indent = GetAttribute("Indent", node.Indent);
      node.Interval = GetAttribute("Interval", node.Interval);
      node.KeepSolid = GetAttribute("KeepSolid", node.KeepSolid);

      PropertyCollection properties = new PropertyCollection();

      // Lines is qualified as Tree.Lines. A "Default" value resets it to a fresh instance, which a
      // later non-null result from the prefixed or child forms still replaces.
      if (ContainsAttribute("Lines", "Default") == true)
        node.Lines = new Tree.Lines();
      else
        LoadTreeLines("Lines", properties, Obmevel.Utils.Converter.Split(GetAttribute("Lines", null)));

      LoadTreeLines("Lines", "Lines", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;

          if (_treeNodeSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _treeNodeSymbols[_reader.Name];
                switch (index)
                {
                  // Index 1 serves both as a nested node's start tag and as this node's end tag. A
                  // start tag creates a child with node.AddNode and recurses, and that call
                  // consumes the child's end tag, so the next index-1 end tag seen here closes
                  // this node. For example, with a node inside a node, the inner call ends on the
                  // first closing tag and the outer loop ends on the second.
                  case 1:
                    LoadTreeNode(node.AddNode());
                    break;
                  // The caption tag is read into the node's existing Caption object; no new
                  // caption is created.
                  case 2:
                    LoadTreeCaption(node.Caption);
                    break;
                  case 3:
                    LoadTreeLines("Lines", "", properties);
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _treeNodeSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Lines are resolved once all child elements have been read, and they are applied only when
      // non-null.
      Tree.Lines            lines;
                            lines = GetTreeLines("Lines", properties);

      if (lines != null)
        node.Lines = lines;
    }

    /// <summary>
    /// Reads a node caption: layout, size, KeepSolid, alignment and box styles gathered as in
    /// LoadFlowColumn, plus content blocks. The content blocks match the ones LoadListItem handles,
    /// with every index shifted up by five.
    /// </summary>
    private void LoadTreeCaption(ICaption caption)
    {
      // The Layout attribute text is converted with Enum.Parse, using the name of the current
      // layout as the fallback. Enum.Parse compares names case-sensitively here and throws
      // ArgumentException for a name that Layout does not define.
      caption.Layout = (Layout)Enum.Parse(typeof(Layout), GetAttribute("Layout", caption.Layout.ToString()));

      caption.Width = LoadWidth(caption.Width);
      caption.Height = LoadHeight(caption.Height);

      caption.KeepSolid = GetAttribute("KeepSolid", caption.KeepSolid);

      PropertyCollection properties = new PropertyCollection();

      // Alignment has no "Default" reset. The compact and prefixed forms both add to the same
      // "Alignment" entry.
      LoadAlignment("Alignment", properties, Obmevel.Utils.Converter.Split(GetAttribute("Alignment", null)));
      LoadAlignment("Alignment", "Alignment", properties);

      if (ContainsAttribute("Borders", "Default") == true)
        caption.Borders = new Borders();
      else
        LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));

      if (ContainsAttribute("Spacings", "Default") == true)
        caption.Spacings = new Spacings();
      else
        LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));

      if (ContainsAttribute("Paddings", "Default") == true)
        caption.Paddings = new Paddings();
      else
        LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));

      if (ContainsAttribute("Background", "Default") == true)
        caption.Background = new Background();
      else
        LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));

      LoadBorders("Borders", "Borders", properties);
      LoadSpacings("Spacings", "Spacings", properties);
      LoadPaddings("Paddings", "Paddings", properties);
      LoadBackground("Background", "Background", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;

          if (_treeCaptionSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _treeCaptionSymbols[_reader.Name];
                switch (index)
                {
                  // Indices 2 to 6 are styles. From 7 onward come the content blocks, in the same
                  // order as LoadListItem's 2 to 28; for example, 7 here corresponds to its 2
                  // (quick text) and 33 to its 28 (index).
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
                    LoadQuickText(caption.AddQuickText(GetAttribute("Content", String.Empty)));
                    break;
                  // The image is built from the Source, Converter and Compressor attributes
                  // exactly as in LoadListItem, then added as a quick image.
                  case 8:
                    {
                      String                source;
                      Converter             converter;
                      Compressor            compressor;
                      Graphics.Image        image;

                      source                  = GetAttribute("Source", null);
                      converter               = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      compressor              = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      image                   = GetImage(source, converter, compressor);

                      LoadQuickImage(caption.AddQuickImage(image));
                    }
                    break;
                  case 9:
                    LoadQuickList(caption.AddQuickList());
                    break;
                  case 10:
                    LoadQuickTable(caption.AddQuickTable());
                    break;
                  case 11:
                    LoadText(caption.AddText());
                    break;
                  // Index 12 builds the image the same way, but adds a full image block.
                  case 12:
                    {
                      String                source;
                      Converter             converter;
                      Compressor            compressor;
                      Graphics.Image        image;

                      source                  = GetAttribute("Source", null);
                      converter               = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      compressor              = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      image                   = GetImage(source, converter, compressor);

                      LoadImage(caption.AddImage(image));
                    }
                    break;
                  case 13:
                    LoadMetafile(caption.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                    break;
                  case 14:
                    LoadRule(caption.AddRule());
                    break;
                  case 15:
                    LoadGap(caption.AddGap());
                    break;
                  case 16:
                    LoadGroup(caption.AddGroup());
                    break;
                  case 17:
                    LoadChain(caption.AddChain());
                    break;
                  case 18:
                    LoadBand(caption.AddBand());
                    break;
                  case 19:
                    LoadTable(caption.AddTable());
                    break;
                  case 20:
                    LoadGrid(caption.AddGrid());
                    break;
                  case 21:
                    LoadFlow(caption.AddFlow());
                    break;
                  case 22:
                    LoadList(caption.AddList());
                    break;
                  case 23:
                    LoadTree(caption.AddTree());
                    break;
                  case 24:
                    LoadSite(caption.AddSite());
                    break;
                  case 25:
                    LoadCanvas(caption.AddCanvas());
                    break;
                  case 26:
                    LoadRotator(caption.AddRotator());
                    break;
                  case 27:
                    LoadContainer(caption.AddContainer(GetAttribute("Name", null)));
                    break;
                  // The Container attribute must name an entry already present in _containers when
                  // this tag is reached.
                  case 28:
                    LoadCondition(caption.AddCondition(_containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                    break;
                  case 29:
                    LoadStretcher(caption.AddStretcher());
                    break;
                  // Dummy and page-break tags add their block without calling a loader.
                  case 30:
                    caption.AddDummy();
                    break;
                  case 31:
                    caption.AddPageBreak();
                    break;
                  case 32:
                    LoadTOC(caption.AddTOC());
                    break;
                  case 33:
                    LoadIndex(caption.AddIndex());
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _treeCaptionSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Alignment and box styles are resolved after the content, and a caption value is replaced
      // only by a non-null result.
      ContentAlignment      alignment;
      Borders               borders;
      Spacings              spacings;
      Paddings              paddings;
      Background            background;

                            alignment = GetContentAlignment("Alignment", properties);
                            borders = GetBorders("Borders", properties);
                            spacings = GetSpacings("Spacings", properties);
                            paddings = GetPaddings("Paddings", properties);
                            background = GetBackground("Background", properties);

      if (alignment != null)
        caption.Alignment = alignment;

      if (borders != null)
        caption.Borders = borders;

      if (spacings != null)
        caption.Spacings = spacings;

      if (paddings != null)
        caption.Paddings = paddings;

      if (background != null)
        caption.Background = background;
    }

    /// <summary>
    /// Reads a site: size, box styles, nested sites, blocks placed at explicit positions, and
    /// vector shapes. Nested sites recurse through this method and use index 1 as LoadTreeNode
    /// does, so each recursive call consumes its own end tag.
    /// </summary>
    private void LoadSite(ISite site)
    {
      // The site's current width and height are passed as fallbacks, and the results are assigned
      // back.
      site.Width = LoadWidth(site.Width);
      site.Height = LoadHeight(site.Height);

      PropertyCollection properties = new PropertyCollection();

      // Site styles have no "Default" check. The compact form and the prefixed form of each style
      // are always parsed, one right after the other.
      LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));
      LoadBorders("Borders", "Borders", properties);

      LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));
      LoadSpacings("Spacings", "Spacings", properties);

      LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));
      LoadPaddings("Paddings", "Paddings", properties);

      LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));
      LoadBackground("Background", "Background", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;

          if (_siteSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _siteSymbols[_reader.Name];
                switch (index)
                {
                  // A nested site and every positioned block below read Left, Top and Angle from
                  // their own tag. Each value falls back to 0f, so a tag that has none of them is
                  // placed with 0, 0 and 0.
                  case 1:
                    LoadSite(site.AddSite(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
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
                  // Positioned blocks are added through site methods that take the three
                  // coordinates, and each block's own loader then reads its remaining settings
                  // from the same tag.
                  case 6:
                    LoadText(site.AddText(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  // The image is built from Source, Converter and Compressor as elsewhere, then
                  // placed at the tag's Left, Top and Angle.
                  case 7:
                    {
                      String                source;
                      Converter             converter;
                      Compressor            compressor;
                      Graphics.Image        image;

                      source                  = GetAttribute("Source", null);
                      converter               = LoadImageConverter(Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                      compressor              = LoadImageCompressor(Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));
                      image                   = GetImage(source, converter, compressor);

                      LoadImage(site.AddImage(image, GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    }
                    break;
                  case 8:
                    LoadMetafile(site.AddMetafile(GetMetafile(GetAttribute("Source", null)), GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 9:
                    LoadRule(site.AddRule(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 10:
                    LoadGroup(site.AddGroup(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 11:
                    LoadBand(site.AddBand(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 12:
                    LoadTable(site.AddTable(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 13:
                    LoadGrid(site.AddGrid(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 14:
                    LoadFlow(site.AddFlow(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 15:
                    LoadList(site.AddList(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  case 16:
                    LoadTree(site.AddTree(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                  // Shapes with indices 17 to 25 are added to site.Shapes with no coordinates from
                  // this method. Each shape loader reads its own geometry attributes instead.
                  case 17:
                    LoadLabel(site.Shapes.AddLabel());
                    break;
                  case 18:
                    LoadLine(site.Shapes.AddLine());
                    break;
                  case 19:
                    LoadPolyline(site.Shapes.AddPolyline());
                    break;
                  case 20:
                    LoadPolygon(site.Shapes.AddPolygon());
                    break;
                  case 21:
                    LoadRectangle(site.Shapes.AddRectangle());
                    break;
                  case 22:
                    LoadEllipse(site.Shapes.AddEllipse());
                    break;
                  case 23:
                    LoadArc(site.Shapes.AddArc());
                    break;
                  case 24:
                    LoadPie(site.Shapes.AddPie());
                    break;
                  case 25:
                    LoadPath(site.Shapes.AddPath());
                    break;
                  // The canvas comes last in the index order, but it is a positioned block like 6
                  // to 16, not a shape.
                  case 26:
                    LoadCanvas(site.AddCanvas(GetAttribute("Left", 0f), GetAttribute("Top", 0f), GetAttribute("Angle", 0f)));
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _siteSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      Borders               borders;
      Spacings              spacings;
      Paddings              paddings;
      Background            background;

                            // Box styles are resolved after all children and applied only when
                            // non-null.
                            borders = GetBorders("Borders", properties);
                            spacings = GetSpacings("Spacings", properties);
                            paddings = GetPaddings("Paddings", properties);
                            background = GetBackground("Background", properties);
      if (borders != null)
        site.Borders = borders;

      if (spacings != null)
        site.Spacings = spacings;

      if (paddings != null)
        site.Paddings = paddings;

      if (background != null)
        site.Background = background;
    }

    /// <summary>
    /// Reads a label shape. Its position, text and angle come from attributes, and its font and
    /// brush are gathered from compact, prefixed and child forms and resolved after the end tag.
    /// </summary>
    private void LoadLabel(ILabel label)
    {
      // Fixed fallbacks are used here rather than the label's current values: X, Y and Angle
      // receive 0f and Text receives null when the attribute is absent.
      label.X = GetAttribute("X", 0f);
      label.Y = GetAttribute("Y", 0f);
      label.Text = GetAttribute("Text", null);
      label.Angle = GetAttribute("Angle", 0f);

      PropertyCollection properties = new PropertyCollection();

      // Font and brush are each read first from the compact attribute value, then from the
      // prefixed attributes, into the entry with the same name.
      LoadFont("Font", properties, Obmevel.Utils.Converter.Split(GetAttribute("Font", null)));
      LoadFont("Font", "Font", properties);

      LoadBrush("Brush", properties, Obmevel.Utils.Converter.Split(GetAttribute("Brush", null)));
      LoadBrush("Brush", "Brush", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          // Returning here leaves the label's Font and Brush untouched, because the assignments
          // after the loop are skipped.
          if (Next() == false)
            return;

          if (_labelSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _labelSymbols[_reader.Name];
                switch (index)
                {
                  case 2:
                    LoadFont("Font", "", properties);
                    break;
                  case 3:
                    LoadBrush("Brush", "", properties);
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _labelSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Font and brush are assigned whatever GetFont and GetBrush return, without the null check
      // the box-style loaders use.
      label.Font = GetFont("Font", properties);
      label.Brush = GetBrush("Brush", properties);
    }

    /// <summary>
    /// Reads a line shape: endpoints from X1, Y1, X2 and Y2, each falling back to 0f, and a pen.
    /// </summary>
    private void LoadLine(ILine line)
    {
      line.X1 = GetAttribute("X1", 0f);
      line.Y1 = GetAttribute("Y1", 0f);
      line.X2 = GetAttribute("X2", 0f);
      line.Y2 = GetAttribute("Y2", 0f);

      PropertyCollection properties = new PropertyCollection();
      // The pen is gathered from the compact Pen attribute and from Pen child elements only. No
      // Pen-prefixed attribute form is read here, unlike in LoadPolygon and LoadLabel.
      LoadPen("Pen", properties, Obmevel.Utils.Converter.Split(GetAttribute("Pen", null)));

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;
          if (_lineSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _lineSymbols[_reader.Name];
                switch (index)
                {
                  // Pen child elements add to the same "Pen" entry as the compact attribute.
                  case 2:
                    LoadPen("Pen", "", properties);
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _lineSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                      break;
                }
                break;
            }
          }
        }
      }

      // The pen is assigned directly from GetPen, so an element with no pen information gets
      // whatever GetPen returns for an empty entry.
      line.Pen = GetPen("Pen", properties);
    }

    /// <summary>
    /// Reads a polyline shape: its points from the Points attribute and a pen gathered as in
    /// LoadLine.
    /// </summary>
    private void LoadPolyline(IPolyline polyline)
    {
      PointCollection           points;
                                // PointCollection.Parse receives null when the attribute is
                                // missing. When it returns null, the polyline keeps its current
                                // Points; otherwise the parsed points are copied into an array.
                                points = PointCollection.Parse(GetAttribute("Points", null));
      if (points != null)
        polyline.Points = points.ToArray();

      PropertyCollection        properties = new PropertyCollection();
      // As in LoadLine, only the compact Pen attribute and Pen child elements feed the pen.
      LoadPen("Pen", properties, Obmevel.Utils.Converter.Split(GetAttribute("Pen", null)));

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;
          if (_polylineSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _polylineSymbols[_reader.Name];
                switch (index)
                {
                  case 2:
                    LoadPen("Pen", "", properties);
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _polylineSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                      break;
                }
                break;
            }
          }
        }
      }

      // The pen is applied after the end tag, without a null check.
      polyline.Pen = GetPen("Pen", properties);
    }

    /// <summary>
    /// Reads a polygon shape: points as in LoadPolyline, plus a pen and a fill brush, each gathered
    /// from the compact, prefixed and child forms.
    /// </summary>
    private void LoadPolygon(IPolygon polygon)
    {
      PointCollection           points;
                                points = PointCollection.Parse(GetAttribute("Points", null));
      // A null parse result leaves the polygon's existing points unchanged.
      if (points != null)
        polygon.Points = points.ToArray();

      PropertyCollection properties = new PropertyCollection();

      // The compact Pen value is split and gathered before the Pen-prefixed attributes, and the
      // same order holds for Brush.
      LoadPen("Pen", properties, Obmevel.Utils.Converter.Split(GetAttribute("Pen", null)));
      LoadPen("Pen", "Pen", properties);

      LoadBrush("Brush", properties, Obmevel.Utils.Converter.Split(GetAttribute("Brush", null)));
      LoadBrush("Brush", "Brush", properties);

      if (_reader.IsEmptyElement == false)
      {
        Boolean loop = true;
        while (loop == true)
        {
          if (Next() == false)
            return;

          if (_polygonSymbols.ContainsKey(_reader.Name))
          {
            switch (_reader.NodeType)
            {
              case XmlNodeType.Element:
                Int16 index = _polygonSymbols[_reader.Name];
                switch (index)
                {
                  // Index 2 selects Pen child elements and index 3 selects Brush child elements.
                  // Both add to the entries filled from the attributes.
                  case 2:
                    LoadPen("Pen", "", properties);
                    break;
                  case 3:
                    LoadBrush("Brush", "", properties);
                    break;
                }
                break;
              case XmlNodeType.EndElement:
                index = _polygonSymbols[_reader.Name];
                switch (index)
                {
                  case 1:
                    loop = false;
                    break;
                }
                break;
            }
          }
        }
      }

      // Pen and brush are both assigned unconditionally once the loop has ended. Ending early
      // through Next() skips both assignments.
      polygon.Pen = GetPen("Pen", properties);
      polygon.Brush = GetBrush("Brush", properties);
    }
  }
}
