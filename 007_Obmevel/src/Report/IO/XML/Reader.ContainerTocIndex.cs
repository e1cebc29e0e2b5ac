/*
 * Builds report containers, conditions, tables of contents and indexes from an XML stream. It
 * walks _reader node by node and dispatches each recognised element name through a symbol table
 * specific to that element. Style values such as alignment, indents, borders and corners are
 * gathered into a PropertyCollection under dotted keys like "Borders.Left" in three passes: a
 * space-separated shorthand attribute, then dotted attributes, then child elements. Each pass
 * overwrites keys set by the one before. Only after the element's end tag is reached do the Get*
 * helpers turn the collected keys into objects; alignment, indent and border helpers return null
 * when no key was set, so the target keeps its existing value. Loaders that walk children expect
 * the reader on their start element and skip the walk for self-closing elements. They return after
 * consuming the matching end tag, or as soon as Next reports no further nodes.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Drawing;

namespace Obmevel.Report.IO.XML
{
	internal partial class Reader
	{
        #region Методы

        #region LoadContainer

        private void LoadContainer(IContainer container)
        {
            // The container is registered by name before its children are read, so a Condition
            // nested inside it, or appearing later, can find it in _containers. When the name is
            // already present, the first container keeps the entry.
            if (!_containers.ContainsKey(container.Name))
            {
                _containers.Add(container.Name, container);
            }

            // The callback is told about the container before its size, styles or children are
            // read.
            if (_report.Callback != null)
            {
                _report.Callback.OnContainer(container);
            }

            // Runs before the child loop, while the reader still sits on the Container start
            // element.
            container.Width = LoadWidth(container.Width);
            container.Height = LoadHeight(container.Height);

            // Each container gets its own collection, and every style source for this element
            // writes into it. Nested containers build their own collection, so a child's styles
            // never reach its parent.
            PropertyCollection properties = new PropertyCollection();

            // First pass: the shorthand attribute, e.g. Alignment="Right Bottom", is split into
            // words. The dotted attributes read by the next call (Alignment.Horizontal and so on)
            // come afterwards and so win over the shorthand. The same pair of calls repeats for
            // each style below.
            LoadAlignment("Alignment", properties, Obmevel.Utils.Converter.Split(GetAttribute("Alignment", null)));
            LoadAlignment("Alignment", "Alignment", properties);

            LoadBorders("Borders", properties, Obmevel.Utils.Converter.Split(GetAttribute("Borders", null)));
            LoadBorders("Borders", "Borders", properties);

            LoadSpacings("Spacings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Spacings", null)));
            LoadSpacings("Spacings", "Spacings", properties);

            LoadPaddings("Paddings", properties, Obmevel.Utils.Converter.Split(GetAttribute("Paddings", null)));
            LoadPaddings("Paddings", "Paddings", properties);

            LoadBackground("Background", properties, Obmevel.Utils.Converter.Split(GetAttribute("Background", null)));
            LoadBackground("Background", "Background", properties);

            // A self-closing Container has no end tag, so the loop is skipped; entering it would
            // read past this element into its siblings.
            if (!_reader.IsEmptyElement)
            {
                bool continuously = true;
                while (continuously)
                {
                    // False means the input ended before the end tag. The method returns at once,
                    // and the styles collected so far are not applied to the container.
                    if (!Next())
                    {
                        return;
                    }
                    // Nodes whose name is not in _containerSymbols are passed over without any
                    // action.
                    if (_containerSymbols.ContainsKey(_reader.Name))
                    {
                        Int16 symbol = _containerSymbols[_reader.Name];
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                switch (symbol)
                                {
                                    // Container
                                    case 1:
                                        {
                                            // The Name attribute is read from the current element
                                            // before AddContainer and the recursive call move the
                                            // reader. The recursion consumes the nested element up
                                            // to and including its own end tag, so this loop never
                                            // sees that tag.
                                            LoadContainer(container.AddContainer(GetAttribute("Name", null)));
                                            break;
                                        }
                                    // Alignment
                                    case 2:
                                        {
                                            // A child Alignment element uses an empty path, so its
                                            // attributes are read unprefixed (Horizontal,
                                            // Vertical). Its values overwrite those taken from the
                                            // parent's attributes, and a later child of the same
                                            // kind overwrites an earlier one.
                                            LoadAlignment("Alignment", "", properties);
                                            break;
                                        }
                                    // Borders
                                    case 3:
                                        {
                                            LoadBorders("Borders", "", properties);
                                            break;
                                        }
                                    // Spacings
                                    case 4:
                                        {
                                            LoadSpacings("Spacings", "", properties);
                                            break;
                                        }
                                    // Paddings
                                    case 5:
                                        {
                                            LoadPaddings("Paddings", "", properties);
                                            break;
                                        }
                                    // Background
                                    case 6:
                                        {
                                            LoadBackground("Background", "", properties);
                                            break;
                                        }
                                    // QuickText
                                    case 7:
                                        {
                                            // Content is read from the start element before the
                                            // quick text is added; an absent attribute falls back
                                            // to an empty string.
                                            LoadQuickText(container.AddQuickText(GetAttribute("Content", string.Empty)));
                                            break;
                                        }
                                    // QuickImage
                                    case 8:
                                        {
                                            // Source, Converter and Compressor are all read while
                                            // the reader is still on this start element, before
                                            // LoadQuickImage can move it on to any children.
                                            string pathToImage = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(
                                                Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(
                                                Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));

                                            var image = GetImage(pathToImage, converter, compressor);

                                            LoadQuickImage(container.AddQuickImage(image));
                                            break;
                                        }
                                    // QuickList
                                    case 9:
                                        {
                                            LoadQuickList(container.AddQuickList());
                                            break;
                                        }
                                    // QuickTable
                                    case 10:
                                        {
                                            LoadQuickTable(container.AddQuickTable());
                                            break;
                                        }
                                    // Text
                                    case 11:
                                        {
                                            LoadText(container.AddText());
                                            break;
                                        }
                                    // Image
                                    case 12:
                                        {
                                            // Attribute handling matches the QuickImage case; only
                                            // the kind of item added and its loader differ.
                                            string pathToImage = GetAttribute("Source", null);
                                            Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(
                                                Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
                                            Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(
                                                Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));

                                            var image = GetImage(pathToImage, converter, compressor);

                                            LoadImage(container.AddImage(image));
                                            break;
                                        }
                                    // Metafile
                                    case 13:
                                        {
                                            // The metafile is resolved from the Source attribute
                                            // before AddMetafile is called, while the reader is
                                            // still on this element.
                                            LoadMetafile(container.AddMetafile(GetMetafile(GetAttribute("Source", null))));
                                            break;
                                        }
                                    // Rule
                                    case 14:
                                        {
                                            LoadRule(container.AddRule());
                                            break;
                                        }
                                    // Gap
                                    case 15:
                                        {
                                            LoadGap(container.AddGap());
                                            break;
                                        }
                                    // Group
                                    case 16:
                                        {
                                            LoadGroup(container.AddGroup());
                                            break;
                                        }
                                    // Chain
                                    case 17:
                                        {
                                            LoadChain(container.AddChain());
                                            break;
                                        }
                                    // Band
                                    case 18:
                                        {
                                            LoadBand(container.AddBand());
                                            break;
                                        }
                                    // Table
                                    case 19:
                                        {
                                            LoadTable(container.AddTable());
                                            break;
                                        }
                                    // Grid
                                    case 20:
                                        {
                                            LoadGrid(container.AddGrid());
                                            break;
                                        }
                                    // Flow
                                    case 21:
                                        {
                                            LoadFlow(container.AddFlow());
                                            break;
                                        }
                                    // List
                                    case 22:
                                        {
                                            LoadList(container.AddList());
                                            break;
                                        }
                                    // Tree
                                    case 23:
                                        {
                                            LoadTree(container.AddTree());
                                            break;
                                        }
                                    // Site
                                    case 24:
                                        {
                                            LoadSite(container.AddSite());
                                            break;
                                        }
                                    // Canvas
                                    case 25:
                                        {
                                            LoadCanvas(container.AddCanvas());
                                            break;
                                        }
                                    // Rotator
                                    case 26:
                                        {
                                            LoadRotator(container.AddRotator());
                                            break;
                                        }
                                    // Condition
                                    case 27:
                                        {
                                            // The Container attribute names an entry in
                                            // _containers, so that container must already have
                                            // started loading, either earlier in the document or
                                            // as an enclosing element. Fit falls back to false
                                            // when absent.
                                            LoadCondition(container.AddCondition(
                                                _containers[GetAttribute("Container", null)], GetAttribute("Fit", false)));
                                            break;
                                        }
                                    // Stretcher
                                    case 28:
                                        {
                                            LoadStretcher(container.AddStretcher());
                                            break;
                                        }
                                    // PageBreak
                                    case 29:
                                        {
                                            // PageBreak has no loader and reads no attributes; the
                                            // break is added as soon as its start tag is seen.
                                            container.AddPageBreak();
                                            break;
                                        }
                                    // TOC
                                    case 30:
                                        {
                                            LoadTOC(container.AddTOC());
                                            break;
                                        }
                                    // Index
                                    case 31:
                                        {
                                            LoadIndex(container.AddIndex());
                                            break;
                                        }
                                }
                                break;
                            // Only the end tag with symbol 1, the Container end, stops the loop;
                            // end tags of other recognised names, such as a child Alignment, are
                            // ignored. A nested Container's end tag is consumed by its own
                            // recursive call, so the one seen here belongs to this element.
                            case XmlNodeType.EndElement:
                                {
                                    if (symbol == 1)
                                    {
                                        continuously = false;
                                    }
                                    break;
                                }
                        }
                    }
                }
            }

            // Properties become objects only now, after every style source has been read, so where
            // style children sit among content children does not matter. Each of these getters
            // returns null when no key of its category was set.
            ContentAlignment alignment = GetContentAlignment("Alignment", properties);
            Borders borders = GetBorders("Borders", properties);
            Spacings spacings = GetSpacings("Spacings", properties);
            Paddings paddings = GetPaddings("Paddings", properties);
            Background background = GetBackground("Background", properties);

            // A null result leaves the container's existing value untouched instead of replacing
            // it with an empty object.
            if (alignment != null)
            {
                container.Alignment = alignment;
            }
            if (borders != null)
            {
                container.Borders = borders;
            }
            if (spacings != null)
            {
                container.Spacings = spacings;
            }
            if (paddings != null)
            {
                container.Paddings = paddings;
            }
            if (background != null)
            {
                container.Background = background;
            }
        }

        #endregion LoadContainer

        #region LoadCondition

        /// <summary>
        /// Reads the children of a Condition and adds each to the condition in document order.
        /// Dispatch works as in LoadContainer but uses its own numbering from _conditionSymbols;
        /// unlike a container, a condition reads no size and collects no style properties.
        /// </summary>
        private void LoadCondition(ICondition condition)
		{
			// A self-closing condition has no children and no end tag to wait for.
			if (_reader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				if(!Next())
				{
					return;
				}
				if(_conditionSymbols.ContainsKey(_reader.Name))
				{
					Int16 symbol = _conditionSymbols[_reader.Name];
					switch (_reader.NodeType)
					{
						case XmlNodeType.Element:
							{
								switch (symbol)
								{
										// Condition
									case 1:
										{
											// Nested conditions name their container through the
											// Container attribute, looked up in _containers, so
											// that container must have started loading before this
											// point.
											LoadCondition(condition.AddCondition(_containers[GetAttribute("Container", null)],
												GetAttribute("Fit", false)));
											break;
										}
										// QuickText
									case 2:
										{
											LoadQuickText(condition.AddQuickText(GetAttribute("Content", string.Empty)));
											break;
										}
										// QuickImage
									case 3:
										{
											string pathToImage = GetAttribute("Source", null);
											Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(
												Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
											Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(
												Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));

											var image = GetImage(pathToImage, converter, compressor);

											LoadQuickImage(condition.AddQuickImage(image));
											break;
										}
										// QuickList
									case 4:
										{
											LoadQuickList(condition.AddQuickList());
											break;
										}
										// QuickTable
									case 5:
										{
											LoadQuickTable(condition.AddQuickTable());
											break;
										}
										// Text
									case 6:
										{
											LoadText(condition.AddText());
											break;
										}
										// Image
									case 7:
										{
											string pathToImage = GetAttribute("Source", null);
											Obmevel.Graphics.Image.Converters.Converter converter = LoadImageConverter(
												Obmevel.Utils.Converter.Split(GetAttribute("Converter", null)));
											Obmevel.Graphics.Image.Compressors.Compressor compressor = LoadImageCompressor(
												Obmevel.Utils.Converter.Split(GetAttribute("Compressor", null)));

											var image = GetImage(pathToImage, converter, compressor);

											LoadImage(condition.AddImage(image));
											break;
										}
										// Metafile
									case 8:
										{
											LoadMetafile(condition.AddMetafile(GetMetafile(GetAttribute("Source", null))));
											break;
										}
										// Rule
									case 9:
										{
											LoadRule(condition.AddRule());
											break;
										}
										// Gap
									case 10:
										{
											LoadGap(condition.AddGap());
											break;
										}
										// Group
									case 11:
										{
											LoadGroup(condition.AddGroup());
											break;
										}
										// Chain
									case 12:
										{
											LoadChain(condition.AddChain());
											break;
										}
										// Band
									case 13:
										{
											LoadBand(condition.AddBand());
											break;
										}
										// Table
									case 14:
										{
											LoadTable(condition.AddTable());
											break;
										}
										// Grid
									case 15:
										{
											LoadGrid(condition.AddGrid());
											break;
										}
										// Flow
									case 16:
										{
											LoadFlow(condition.AddFlow());
											break;
										}
										// List
									case 17:
										{
											LoadList(condition.AddList());
											break;
										}
										// Tree
									case 18:
										{
											LoadTree(condition.AddTree());
											break;
										}
										// Site
									case 19:
										{
											LoadSite(condition.AddSite());
											break;
										}
										// Canvas
									case 20:
										{
											LoadCanvas(condition.AddCanvas());
											break;
										}
										// Rotator
									case 21:
										{
											LoadRotator(condition.AddRotator());
											break;
										}
										// Container
									case 22:
										{
											// A container inside a condition is registered in
											// _containers by LoadContainer like any other, so
											// later conditions may refer to it.
											LoadContainer(condition.AddContainer(GetAttribute("Name", null)));
											break;
										}
										// Stretcher
									case 23:
										{
											LoadStretcher(condition.AddStretcher());
											break;
										}
										// PageBreak
									case 24:
										{
											condition.AddPageBreak();
											break;
										}
										// TOC
									case 25:
										{
											LoadTOC(condition.AddTOC());
											break;
										}
										// Index
									case 26:
										{
											LoadIndex(condition.AddIndex());
											break;
										}
								}
								break;
							}
						case XmlNodeType.EndElement:
							{
								// Symbol 1 is Condition here. Because nested conditions consume
								// their own end tags, the first Condition end tag reached here
								// closes this one.
								if (symbol == 1)
								{
									return;
								}
								break;
							}
					}
				}
			}
		}

		#endregion LoadCondition

		#region LoadStretcher

		/// <summary>
		/// Reads only the Clearance attribute of the current element, passing the current value as
		/// the fallback. The reader is not advanced, so any children of a Stretcher element are
		/// walked by the caller's loop.
		/// </summary>
		private void LoadStretcher(IStretcher stretcher)
		{
			stretcher.Clearance = GetAttribute("Clearance", stretcher.Clearance);
		}

		#endregion LoadStretcher

		#region LoadTOC

		/// <summary>
		/// Adds one level for each Level child of the element. Other recognised names matter only
		/// as the symbol-1 end tag that ends the loop.
		/// </summary>
		private void LoadTOC(Obmevel.Report.TOC.ITOC toc)
		{
			if (_reader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				if (!Next())
				{
					return;
				}
				if (_tocSymbols.ContainsKey(_reader.Name))
				{
					Int16 symbol = _tocSymbols[_reader.Name];
					switch (_reader.NodeType)
					{
						case XmlNodeType.Element:
							{
								switch (symbol)
								{
										// Level
									case 2:
										{
											LoadTOCLevel(toc.AddLevel());
											break;
										}
								}
								break;
							}
						case XmlNodeType.EndElement:
							{
								if (symbol == 1)
								{
									return;
								}
								break;
							}
					}
				}
			}
		}

		/// <summary>
		/// Style and Leader come from the Level start element's attributes and must be read before
		/// the child loop moves the reader. Leader falls back to "Dots"; Enum.Parse matches
		/// LeaderFormat member names case-sensitively and throws ArgumentException for any other
		/// text.
		/// </summary>
		private void LoadTOCLevel(Obmevel.Report.TOC.ILevel level)
		{
			level.Style = LoadStyle(level.Style);
			level.Leader = (LeaderFormat)Enum.Parse(typeof(LeaderFormat), GetAttribute("Leader", "Dots"));

			PropertyCollection properties = new PropertyCollection();

			// Indents follow the same three passes as container styles: the shorthand attribute,
			// then dotted attributes such as Indents.Left, then Indents children.
			LoadIndents("Indents", properties, Obmevel.Utils.Converter.Split(GetAttribute("Indents", null)));
			LoadIndents("Indents", "Indents", properties);

			if (!_reader.IsEmptyElement)
			{
				bool continuously = true;
				while (continuously)
				{
					if (!Next())
					{
						return;
					}
					if (_tocLevelSymbols.ContainsKey(_reader.Name))
					{
						Int16 symbol = _tocLevelSymbols[_reader.Name];
						switch (_reader.NodeType)
						{
							case XmlNodeType.Element:
								{
									switch (symbol)
									{
											// Indents
										case 2:
										{
											LoadIndents("Indents", "", properties);
											break;
										}
									}
									break;
								}
							case XmlNodeType.EndElement:
								{
									if (symbol == 1)
									{
										continuously = false;
									}
									break;
								}
						}
					}
				}
			}

			// Null when no side was set in any pass, in which case the level keeps its own
			// indents.
			Indents indents = GetIndents("Indents", properties);

			if (indents != null)
			{
				level.Indents = indents;
			}
		}

		#endregion LoadTOC

		#region LoadIndex

		/// <summary>
		/// Index children come in two kinds. An Alphabet element configures the index's existing
		/// Alphabet object, so repeated Alphabet elements update the same object, while each Level
		/// element adds a new level.
		/// </summary>
		private void LoadIndex(Obmevel.Report.Index.IIndex index)
		{
			if (_reader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				if (!Next())
				{
					return;
				}
				if (_indexSymbols.ContainsKey(_reader.Name))
				{
					Int16 symbol = _indexSymbols[_reader.Name];
					switch (_reader.NodeType)
					{
						case XmlNodeType.Element:
							{
								switch (symbol)
								{
										// Alphabet
									case 2:
										{
											LoadIndexAlphabet(index.Alphabet);
											break;
										}
										// Level
									case 3:
										{
											LoadIndexLevel(index.AddLevel());
											break;
										}
								}
								break;
							}
						case XmlNodeType.EndElement:
							{
								if (symbol == 1)
								{
									return;
								}
								break;
							}
					}
				}
			}
		}

		/// <summary>
		/// Configures the alphabet from the Alphabet element: style and alignment come from its
		/// attributes, then indents from the usual three passes.
		/// </summary>
		private void LoadIndexAlphabet(Obmevel.Report.Index.IAlphabet alphabet)
		{
			alphabet.Style = LoadStyle(alphabet.Style);
			// Falls back to the current alignment's name, so when the attribute is absent the
			// value survives the round trip through Enum.Parse unchanged.
			alphabet.Alignment = (AlphabetAlignment)Enum.Parse(typeof(AlphabetAlignment), GetAttribute("Alignment", alphabet.Alignment.ToString()));

			PropertyCollection properties = new PropertyCollection();

			LoadIndents("Indents", properties, Obmevel.Utils.Converter.Split(GetAttribute("Indents", null)));
			LoadIndents("Indents", "Indents", properties);

			if (!_reader.IsEmptyElement)
			{
				bool continuously = true;
				while (continuously)
				{
					if (!Next())
					{
						return;
					}
					if (_indexAlphabetSymbols.ContainsKey(_reader.Name))
					{
						Int16 symbol = _indexAlphabetSymbols[_reader.Name];
						switch (_reader.NodeType)
						{
							case XmlNodeType.Element:
								{
									switch (symbol)
									{
											// Indents
										case 2:
											{
												LoadIndents("Indents", "", properties);
												break;
											}
									}
									break;
								}
							case XmlNodeType.EndElement:
								{
									if (symbol == 1)
									{
										continuously = false;
									}
									break;
								}
						}
					}
				}
			}

			Indents indents = GetIndents("Indents", properties);

			if (indents != null)
			{
				alphabet.Indents = indents;
			}
		}

		/// <summary>
		/// Same sequence as LoadTOCLevel without the Leader attribute: style, indents from
		/// attributes, then Indents children until the symbol-1 end tag.
		/// </summary>
		private void LoadIndexLevel(Obmevel.Report.Index.ILevel level)
		{
			level.Style = LoadStyle(level.Style);

			PropertyCollection properties = new PropertyCollection();

			LoadIndents("Indents", properties, Obmevel.Utils.Converter.Split(GetAttribute("Indents", null)));
			LoadIndents("Indents", "Indents", properties);

			if (!_reader.IsEmptyElement)
			{
				bool continuously = true;
				while (continuously)
				{
					if (!Next())
					{
						return;
					}
					if (_indexLevelSymbols.ContainsKey(_reader.Name))
					{
						Int16 symbol = _indexLevelSymbols[_reader.Name];
						switch (_reader.NodeType)
						{
							case XmlNodeType.Element:
								{
									switch (symbol)
									{
											// Indents
										case 2:
											{
												LoadIndents("Indents", "", properties);
												break;
											}
									}
									break;
								}
							case XmlNodeType.EndElement:
								{
									if (symbol == 1)
									{
										continuously = false;
									}
									break;
								}
						}
					}
				}
			}

			Indents indents = GetIndents("Indents", properties);

			if (indents != null)
			{
				level.Indents = indents;
			}
		}

		#endregion LoadIndex

		#region Point

		/// <summary>
		/// Writes each key back with the value already stored under it, with x or y as GetValue's
		/// fallback. This supplies defaults without overwriting coordinates already loaded from the
		/// document.
		/// </summary>
		private void SetPoint(string category, PropertyCollection properties, float x, float y)
		{
			category = category + ".";
			properties.SetValue(category + "X", properties.GetValue(category + "X", x));
			properties.SetValue(category + "Y", properties.GetValue(category + "Y", y));
		}

		/// <summary>
		/// Needs at least two words, X then Y, each converted with Converter.ToPoints. Extra words
		/// are ignored, and a shorter or null list leaves the collection unchanged.
		/// </summary>
		private void LoadPoint(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length < 2)
			{
				return;
			}
			category = category + ".";
			properties.SetValue(category + "X", Obmevel.Utils.Converter.ToPoints(values[0]));
			properties.SetValue(category + "Y", Obmevel.Utils.Converter.ToPoints(values[1]));
		}

		/// <summary>
		/// Reads X and Y under the given prefix, so path "Start" reads Start.X and Start.Y, while
		/// an empty path reads bare X and Y from a child element. Values already collected serve as
		/// fallbacks, and 0 when nothing is stored.
		/// </summary>
		private void LoadPoint(string category, string path, PropertyCollection properties)
		{
			category = category + ".";
			if (path != "")
			{
				path = path + ".";
			}
			properties.SetValue(category + "X", GetAttribute(path + "X", properties.GetValue(category + "X", 0f)));
			properties.SetValue(category + "Y", GetAttribute(path + "Y", properties.GetValue(category + "Y", 0f)));
		}

		/// <summary>
		/// Missing coordinates become 0, so a category that was never loaded yields the point (0,
		/// 0) rather than null.
		/// </summary>
		private Obmevel.Graphics.Point GetPoint(string category, PropertyCollection properties)
		{
			category = category + ".";
			float x = properties.GetValue(category + "X", 0f);
			float y = properties.GetValue(category + "Y", 0f);
			return new Obmevel.Graphics.Point(x, y);
		}

		#endregion Point

		#region Rectangle

		/// <summary>
		/// Reads four words in the order X, Y, Width, Height, all converted through
		/// Converter.ToPoints. Fewer than four leaves the collection unchanged.
		/// </summary>
		private void LoadRectangle(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length < 4)
			{
				return;
			}
			category = category + ".";
			properties.SetValue(category + "X", Obmevel.Utils.Converter.ToPoints(values[0]));
			properties.SetValue(category + "Y", Obmevel.Utils.Converter.ToPoints(values[1]));
			properties.SetValue(category + "Width", Obmevel.Utils.Converter.ToPoints(values[2]));
			properties.SetValue(category + "Height", Obmevel.Utils.Converter.ToPoints(values[3]));
		}

		/// <summary>
		/// Same prefix rules as the attribute overload of LoadPoint, extended to Width and Height;
		/// each key keeps its stored value, or 0, when its attribute is absent.
		/// </summary>
		private void LoadRectangle(string category, string path, PropertyCollection properties)
		{
			category = category + ".";
			if (path != "")
			{
				path = path + ".";
			}
			properties.SetValue(category + "X", GetAttribute(path + "X", properties.GetValue(category + "X", 0f)));
			properties.SetValue(category + "Y", GetAttribute(path + "Y", properties.GetValue(category + "Y", 0f)));
			properties.SetValue(category + "Width", GetAttribute(path + "Width", properties.GetValue(category + "Width", 0f)));
			properties.SetValue(category + "Height", GetAttribute(path + "Height", properties.GetValue(category + "Height", 0f)));
		}

		/// <summary>
		/// Unlike the alignment, indent and border getters, this always returns a rectangle; keys
		/// never set read as 0.
		/// </summary>
		private Obmevel.Graphics.Rectangle GetRectangle(string category, PropertyCollection properties)
		{
			category = category + ".";
			float x = properties.GetValue(category + "X", 0f);
			float y = properties.GetValue(category + "Y", 0f);
			float width = properties.GetValue(category + "Width", 0f);
			float height = properties.GetValue(category + "Height", 0f);
			return new Obmevel.Graphics.Rectangle(x, y, width, height);
		}

		#endregion Rectangle

		#region Matrix

		/// <summary>
		/// Reads six words in the order M11 M12 M21 M22 OffsetX OffsetY. The four matrix elements
		/// are plain numbers parsed with the shared NumberFormatInfo, while the two offsets go
		/// through ToPoints like other lengths. For "2 0 0 2 10 20", M11 and M22 become 2, M12 and
		/// M21 become 0, and the offsets are the ToPoints values of "10" and "20".
		/// </summary>
		private void LoadMatrix(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length < 6)
			{
				return;
			}
			category = category + ".";
			properties.SetValue(category + "M11", Convert.ToSingle(values[0], Obmevel.Utils.Converter.NumberFormatInfo));
			properties.SetValue(category + "M12", Convert.ToSingle(values[1], Obmevel.Utils.Converter.NumberFormatInfo));
			properties.SetValue(category + "M21", Convert.ToSingle(values[2], Obmevel.Utils.Converter.NumberFormatInfo));
			properties.SetValue(category + "M22", Convert.ToSingle(values[3], Obmevel.Utils.Converter.NumberFormatInfo));
			properties.SetValue(category + "OffsetX", Obmevel.Utils.Converter.ToPoints(values[4]));
			properties.SetValue(category + "OffsetY", Obmevel.Utils.Converter.ToPoints(values[5]));
		}

		/// <summary>
		/// The fallbacks form the identity matrix (1, 0, 0, 1, 0, 0), so any element not given in
		/// either attribute form stays at its identity value.
		/// </summary>
		private void LoadMatrix(string category, string path, PropertyCollection properties)
		{
			category = category + ".";
			if (path != "")
			{
				path = path + ".";
			}
			properties.SetValue(category + "M11", GetAttribute(path + "M11", properties.GetValue(category + "M11", 1.0f)));
			properties.SetValue(category + "M12", GetAttribute(path + "M12", properties.GetValue(category + "M12", 0.0f)));
			properties.SetValue(category + "M21", GetAttribute(path + "M21", properties.GetValue(category + "M21", 0.0f)));
			properties.SetValue(category + "M22", GetAttribute(path + "M22", properties.GetValue(category + "M22", 1.0f)));
			properties.SetValue(category + "OffsetX", GetAttribute(path + "OffsetX", properties.GetValue(category + "OffsetX", 0f)));
			properties.SetValue(category + "OffsetY", GetAttribute(path + "OffsetY", properties.GetValue(category + "OffsetY", 0f)));
		}

		/// <summary>
		/// Keys never loaded fall back to identity values, so an untouched category yields the
		/// identity matrix.
		/// </summary>
		private Obmevel.Graphics.Matrix GetMatrix(string category, PropertyCollection properties)
		{
			category = category + ".";
			float M11 = properties.GetValue(category + "M11", 1.0f);
			float M12 = properties.GetValue(category + "M12", 0.0f);
			float M21 = properties.GetValue(category + "M21", 0.0f);
			float M22 = properties.GetValue(category + "M22", 1.0f);
			float offsetX = properties.GetValue(category + "OffsetX", 0f);
			float offsetY = properties.GetValue(category + "OffsetY", 0f);
			return new Obmevel.Graphics.Matrix(M11, M12, M21, M22, offsetX, offsetY);
		}

		#endregion Matrix

		#region Alignment

		/// <summary>
		/// The first word goes to Vertical when it is exactly Top, Middle or Bottom
		/// (case-sensitive), and to Horizontal otherwise. A second word always sets Vertical, and
		/// further words are ignored. So "Bottom" sets only Vertical, "Right Bottom" sets
		/// Horizontal=Right and Vertical=Bottom, and "Top Middle" writes Vertical twice, leaving
		/// Middle.
		/// </summary>
		private void LoadAlignment(string category, PropertyCollection properties, string[] values)
		{
			if (values == null)
			{
				return;
			}
			int count = values.Length;
			if (count == 0)
			{
				return;
			}
			category = category + ".";
			string value = values[0];
			if (value == "Top" || value == "Middle" || value == "Bottom")
			{
				properties.SetValue(category + "Vertical", value);
			}
			else
			{
				properties.SetValue(category + "Horizontal", value);
			}
			if (count == 1)
			{
				return;
			}
			properties.SetValue(category + "Vertical", values[1]);
		}

		/// <summary>
		/// Writes a key only when its attribute exists, so a side absent here keeps what the
		/// shorthand or an earlier child set; the values passed to GetAttribute act only as
		/// fallbacks.
		/// </summary>
		private void LoadAlignment(string category, string path, PropertyCollection properties)
		{
			category = category + ".";
			if (path != "")
			{
				path = path + ".";
			}
			if (ContainsAttribute(path + "Horizontal")) properties.SetValue(category + "Horizontal", GetAttribute(path + "Horizontal", "Left"));
			if (ContainsAttribute(path + "Vertical")) properties.SetValue(category + "Vertical", GetAttribute(path + "Vertical", "Top"));
		}

		/// <summary>
		/// Returns null when neither side was set, so the caller keeps its own alignment; when only
		/// one side was set, the other becomes Left or Top. Both names go through Enum.Parse, which
		/// is case-sensitive and throws for names that are not Alignment members.
		/// </summary>
		private TextAlignment GetTextAlignment(string category, PropertyCollection properties)
		{
			category = category + ".";
			if (properties.ContainsKey(category + "Horizontal") ||
				properties.ContainsKey(category + "Vertical"))
			{
				Obmevel.Report.Alignment horizontal = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Horizontal", "Left"));
				Obmevel.Report.Alignment vertical = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Vertical", "Top"));
				return new TextAlignment(horizontal, vertical);
			}
			return null;
		}

		/// <summary>
		/// Same rules as GetTextAlignment, producing a ContentAlignment; this is what LoadContainer
		/// applies to a container.
		/// </summary>
		private ContentAlignment GetContentAlignment(string category, PropertyCollection properties)
		{
			category = category + ".";
			if (properties.ContainsKey(category + "Horizontal") ||
				properties.ContainsKey(category + "Vertical"))
			{
				Obmevel.Report.Alignment horizontal = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Horizontal", "Left"));
				Obmevel.Report.Alignment vertical = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Vertical", "Top"));
				return new ContentAlignment(horizontal, vertical);
			}
			return null;
		}

		/// <summary>
		/// Differs from the other two alignment getters only in its fallbacks: a missing side
		/// becomes Right or Bottom, so setting just Vertical=Top yields Right and Top.
		/// </summary>
		private PageNumberAlignment GetPageNumberAlignment(string category, PropertyCollection properties)
		{
			category = category + ".";
			if (properties.ContainsKey(category + "Horizontal") ||
				properties.ContainsKey(category + "Vertical"))
			{
				Obmevel.Report.Alignment horizontal = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Horizontal", "Right"));
				Obmevel.Report.Alignment vertical = (Obmevel.Report.Alignment)Enum.Parse(typeof(Obmevel.Report.Alignment),
					properties.GetValue(category + "Vertical", "Bottom"));
				return new PageNumberAlignment(horizontal, vertical);
			}
			return null;
		}

		#endregion Alignment

		#region Indents

		/// <summary>
		/// Accepts one, two or four words. One word sets all four sides; two set Left and Right
		/// from the first and Top and Bottom from the second; four are Left, Right, Top, Bottom in
		/// that order. Any other count, such as three, is ignored. "5 10" gives
		/// Left=Right=ToPoints("5") and Top=Bottom=ToPoints("10").
		/// </summary>
		private void LoadIndents(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length==0)
			{
				return;
			}
			category = category + ".";
			switch (values.Length)
			{
				// all
				case 1:
					{
						properties.SetValue(category + "Left", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Right", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Top", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Bottom", Obmevel.Utils.Converter.ToPoints(values[0]));
						break;
					}
				// hor vert
				case 2:
					{
						properties.SetValue(category + "Left", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Right", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Top", Obmevel.Utils.Converter.ToPoints(values[1]));
						properties.SetValue(category + "Bottom", Obmevel.Utils.Converter.ToPoints(values[1]));
						break;
					}
				// left right top bottom
				case 4:
					{
						properties.SetValue(category + "Left", Obmevel.Utils.Converter.ToPoints(values[0]));
						properties.SetValue(category + "Right", Obmevel.Utils.Converter.ToPoints(values[1]));
						properties.SetValue(category + "Top", Obmevel.Utils.Converter.ToPoints(values[2]));
						properties.SetValue(category + "Bottom", Obmevel.Utils.Converter.ToPoints(values[3]));
						break;
					}
			}
		}

		/// <summary>
		/// Horizontal and Vertical are applied before the single sides, so Horizontal="8" with
		/// Left="3" yields Left=3 and Right=8. Each key is written only when its attribute exists.
		/// </summary>
		private void LoadIndents(string category, string path, PropertyCollection properties)
		{
			category = category + ".";
			if (path != "")
			{
				path = path + ".";
			}
			if (ContainsAttribute(path + "Horizontal"))
			{
				float horizontal = GetAttribute(path + "Horizontal", 0.0f);
				properties.SetValue(category + "Left", horizontal);
				properties.SetValue(category + "Right", horizontal);
			}
			if (ContainsAttribute(path + "Vertical"))
			{
				float vertical = GetAttribute(path + "Vertical", 0.0f);
				properties.SetValue(category + "Top", vertical);
				properties.SetValue(category + "Bottom", vertical);
			}
			if (ContainsAttribute(path + "Left")) properties.SetValue(category + "Left", GetAttribute(path + "Left", 0.0f));
			if (ContainsAttribute(path + "Right")) properties.SetValue(category + "Right", GetAttribute(path + "Right", 0.0f));
			if (ContainsAttribute(path + "Top")) properties.SetValue(category + "Top", GetAttribute(path + "Top", 0.0f));
			if (ContainsAttribute(path + "Bottom")) properties.SetValue(category + "Bottom", GetAttribute(path + "Bottom", 0.0f));
		}

		/// <summary>
		/// Returns null only when no side key exists; otherwise sides never set become 0, so
		/// Indents.Left alone yields left with 0 for the other three.
		/// </summary>
		private Indents GetIndents(string category, PropertyCollection properties)
		{
			category = category + ".";
			if (properties.ContainsKey(category + "Left") ||
				properties.ContainsKey(category + "Right") ||
				properties.ContainsKey(category + "Top") ||
				properties.ContainsKey(category + "Bottom"))
			{
				float left = properties.GetValue(category + "Left", 0.0f);
				float right = properties.GetValue(category + "Right", 0.0f);
				float top = properties.GetValue(category + "Top", 0.0f);
				float bottom = properties.GetValue(category + "Bottom", 0.0f);
				return new Indents(left, right, top, bottom);
			}
			return null;
		}

		#endregion Indents

		#region Borders

		/// <summary>
		/// Every word list applies to all four sides through LoadPen, under keys such as
		/// Borders.Left. Exactly four words also forward the same list to each of the four corners.
		/// </summary>
		private void LoadBorders(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length == 0)
			{
				return;
			}
			category = category + ".";
			LoadBorder(category + "Left", properties, values);
			LoadBorder(category + "Right", properties, values);
			LoadBorder(category + "Top", properties, values);
			LoadBorder(category + "Bottom", properties, values);
			if (values.Length == 4)
			{
				LoadCorners(category + "Corners", properties, values);
			}
		}

		/// <summary>
		/// Expects category to end with a dot already, as LoadBorders passes it; Left and Right
		/// receive the same pen words.
		/// </summary>
		private void LoadHorizontalBorders(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length == 0)
			{
				return;
			}
			LoadBorder(category + "Left", properties, values);
			LoadBorder(category + "Right", properties, values);
		}

		/// <summary>
		/// Same as LoadHorizontalBorders for Top and Bottom; category must already end with a dot.
		/// </summary>
		private void LoadVerticalBorders(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length == 0)
			{
				return;
			}
			LoadBorder(category + "Top", properties, values);
			LoadBorder(category + "Bottom", properties, values);
		}

		/// <summary>
		/// Order sets precedence, because later writes overwrite earlier ones. The steps run: pen
		/// attributes under the path itself for all four sides, then Horizontal and Vertical (each
		/// as shorthand and as a prefix), then each single side, then Corners. So a side-specific
		/// value wins over an axis value, which wins over the general one.
		/// </summary>
		private void LoadBorders(string category, string path, PropertyCollection properties)
		{
			category = category + ".";

			LoadBorder(category + "Left", path, properties);
			LoadBorder(category + "Right", path, properties);
			LoadBorder(category + "Top", path, properties);
			LoadBorder(category + "Bottom", path, properties);

			// From here the path carries a trailing dot, so path "Borders" reads
			// Borders.Horizontal, Borders.Left and so on, while an empty path reads bare
			// Horizontal, Left and so on.
			if (path != "")
			{
				path = path + ".";
			}
			LoadHorizontalBorders(category, properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Horizontal", null)));
			LoadHorizontalBorders(category, path + "Horizontal", properties);
			LoadVerticalBorders(category, properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Vertical", null)));
			LoadVerticalBorders(category, path + "Vertical", properties);
			LoadBorder(category + "Left", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Left", null)));
			LoadBorder(category + "Left", path + "Left", properties);
			LoadBorder(category + "Right", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Right", null)));
			LoadBorder(category + "Right", path + "Right", properties);
			LoadBorder(category + "Top", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Top", null)));
			LoadBorder(category + "Top", path + "Top", properties);
			LoadBorder(category + "Bottom", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Bottom", null)));
			LoadBorder(category + "Bottom", path + "Bottom", properties);
			LoadCorners(category + "Corners", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "Corners", null)));
			LoadCorners(category + "Corners", path + "Corners", properties);

			// Child elements are walked only when handling a Borders element itself (empty path).
			// The pass over a parent's dotted attributes uses a non-empty path and must not move
			// the reader, which still sits on the parent. A self-closing Borders element is also
			// skipped.
			if (!_reader.IsEmptyElement && path == "")
			{
				while (true)
				{
					if (!Next())
					{
						return;
					}
					if (_bordersSymbols.ContainsKey(_reader.Name))
					{
						Int16 symbol = _bordersSymbols[_reader.Name];
						switch (_reader.NodeType)
						{
							case XmlNodeType.Element:
								{
									switch (symbol)
									{
											// Horizontal
										case 2:
											{
												// A child such as Horizontal has its pen attributes
												// read unprefixed, because path is empty in this
												// loop.
												LoadHorizontalBorders(category, path, properties);
												break;
											}
											// Vertical
										case 3:
											{
												LoadVerticalBorders(category, path, properties);
												break;
											}
											// Left
										case 4:
											{
												LoadBorder(category + "Left", path, properties);
												break;
											}
											// Right
										case 5:
											{
												LoadBorder(category + "Right", path, properties);
												break;
											}
											// Top
										case 6:
											{
												LoadBorder(category + "Top", path, properties);
												break;
											}
											// Bottom
										case 7:
											{
												LoadBorder(category + "Bottom", path, properties);
												break;
											}
											// Corners
										case 8:
											{
												LoadCorners(category + "Corners", path, properties);
												break;
											}
									}
									break;
								}
							case XmlNodeType.EndElement:
								{
									// Symbol 1 marks the end of the Borders element; end tags of
									// its side children are ignored.
									if (symbol == 1)
									{
										return;									}
									break;
								}
						}
					}
				}
			}
		}

		private void LoadHorizontalBorders(string category, string path, PropertyCollection properties)
		{
			LoadBorder(category + "Left", path, properties);
			LoadBorder(category + "Right", path, properties);
		}

		private void LoadVerticalBorders(string category, string path, PropertyCollection properties)
		{
			LoadBorder(category + "Top", path, properties);
			LoadBorder(category + "Bottom", path, properties);
		}

		/// <summary>
		/// Builds a Borders only when at least one side or the corners were set, assigning just
		/// those parts so the rest keep what the Borders constructor gives them. Otherwise it
		/// returns null, so the target keeps its borders.
		/// </summary>
		private Borders GetBorders(string category, PropertyCollection properties)
		{
			category = category + ".";

			Border left = GetBorder(category + "Left", properties);
			Border right = GetBorder(category + "Right", properties);
			Border top = GetBorder(category + "Top", properties);
			Border bottom = GetBorder(category + "Bottom", properties);
			Corners corners = GetCorners(category + "Corners", properties);
			if (left != null || right != null ||
				top != null || bottom != null ||
				corners != null)
			{
				Borders result = new Borders();
				if (left != null) result.Left = left;
				if (right != null) result.Right = right;
				if (top != null) result.Top = top;
				if (bottom != null) result.Bottom = bottom;
				if (corners != null) result.Corners = corners;
				return result;
			}
			return null;
		}

		/// <summary>
		/// A border side is stored purely as pen keys under the side's category, such as
		/// Borders.Top.
		/// </summary>
		private void LoadBorder(string category, PropertyCollection properties, string[] values)
		{
			LoadPen(category, properties, values);
		}

		private void LoadBorder(string category, string path, PropertyCollection properties)
		{
			LoadPen(category, path, properties);
		}

		/// <summary>
		/// A side without a pen yields null and is left out of the Borders built by GetBorders.
		/// </summary>
		private Border GetBorder(string category, PropertyCollection properties)
		{
			Obmevel.Graphics.Pen pen = GetPen(category, properties);
			if (pen == null)
			{
				return null;
			}
			return new Border(pen);
		}

		/// <summary>
		/// The same word list is handed to each of the four corners, under keys such as
		/// Borders.Corners.TopLeft.
		/// </summary>
		private void LoadCorners(string category, PropertyCollection properties, string[] values)
		{
			if (values == null || values.Length == 0)
			{
				return;
			}
			category = category + ".";
			LoadCorner(category + "TopLeft", properties, values);
			LoadCorner(category + "TopRight", properties, values);
			LoadCorner(category + "BottomLeft", properties, values);
			LoadCorner(category + "BottomRight", properties, values);
		}

		/// <summary>
		/// Mirrors the path overload of LoadBorders. Corner attributes under the path itself come
		/// first, then each named corner as shorthand and as prefixed attributes, then, for a
		/// Corners element itself, its corner children; later writes win.
		/// </summary>
		private void LoadCorners(string category, string path, PropertyCollection properties)
		{
			category = category + ".";

			LoadCorner(category + "TopLeft", path, properties);
			LoadCorner(category + "TopRight", path, properties);
			LoadCorner(category + "BottomLeft", path, properties);
			LoadCorner(category + "BottomRight", path, properties);

			if (path != "")
			{
				path = path + ".";
			}
			LoadCorner(category + "TopLeft", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "TopLeft", null)));
			LoadCorner(category + "TopLeft", path + "TopLeft", properties);
			LoadCorner(category + "TopRight", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "TopRight", null)));
			LoadCorner(category + "TopRight", path + "TopRight", properties);
			LoadCorner(category + "BottomLeft", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "BottomLeft", null)));
			LoadCorner(category + "BottomLeft", path + "BottomLeft", properties);
			LoadCorner(category + "BottomRight", properties, Obmevel.Utils.Converter.Split(GetAttribute(path + "BottomRight", null)));
			LoadCorner(category + "BottomRight", path + "BottomRight", properties);

			// As in LoadBorders, the reader is advanced only when handling a Corners element
			// directly, never during the attribute pass over its parent.
			if (!_reader.IsEmptyElement && path == "")
			{
				while (true)
				{
					if (!Next())
					{
						return;
					}
					if (_cornersSymbols.ContainsKey(_reader.Name))
					{
						Int16 symbol = _cornersSymbols[_reader.Name];
						switch (_reader.NodeType)
						{
							case XmlNodeType.Element:
								{
									switch (symbol)
									{
											// TopLeft
										case 2:
											{
												LoadCorner(category + "TopLeft", path, properties);
												break;
											}
											// TopRight
										case 3:
											{
												LoadCorner(category + "TopRight", path, properties);
												break;
											}
											// BottomLeft
										case 4:
											{
												LoadCorner(category + "BottomLeft", path, properties);
												break;
											}
											// BottomRight
										case 5:
											{
												LoadCorner(category + "BottomRight", path, properties);
												break;
											}
									}
									break;
								}
							case XmlNodeType.EndElement:
								{
									// Symbol 1 closes the Corners element; end tags of the
									// individual corner children are ignored.
									if (symbol == 1)
									{
										return;
									}
									break;
								}
						}
					}
				}
			}
		}

		#endregion Borders
		#endregion Методы
	}
}
