 /*
  * Reads table, grid, flow, list and tree pattern definitions and bookmark levels from the XML
  * reader shared by the Reader class, turning each element's attributes and child elements into
  * pattern objects. Each loader works in the same order: it gathers style values into a fresh
  * PropertyCollection from a shorthand attribute, then from dotted attributes, then from child
  * elements reached by walking forward with Next(). It then builds typed values with the Get*
  * helpers and copies only the non-null ones onto the target. The top-level grid, flow, list and
  * tree loaders create a pattern and add it under its Id to their own collection. Nested loaders
  * fill an object that the parent pattern already owns. Child elements are recognised through
  * per-element symbol tables, where symbol 1 is the closing tag that ends the walk.
  */
 using System;
 using System.Collections.Generic;
 using System.Drawing;
 using System.Xml;
 using Obmevel.Graphics;
 using Obmevel.Report.Grid;
 using Obmevel.Report.Image;
 using Obmevel.Report.List;
 using Obmevel.Report.Text;
 using Obmevel.Report.ValueContainer;
 using Obmevel.Utils;
 using Bullets = Obmevel.Report.List.Bullets;
 using Image = Obmevel.Graphics.Image;
 
 namespace Obmevel.Report.IO.XML {
 	internal partial class Reader {
 	#region Methods
 	#region Table
 		/// <summary>
 		/// Fills an existing table cell pattern from the current element, so the reader must be on
 		/// that element's start tag. Alignment, borders, horizontal spacings, paddings and
 		/// background are each gathered under their own category key in one collection, whether
 		/// they come from a shorthand value, a dotted attribute or a child element.
 		/// </summary>
 		private void LoadTableCellPattern(Obmevel.Report.Table.Pattern.CellPattern cell) {
 			PropertyCollection properties = new PropertyCollection();
 			// All attribute reads come before the loop because after Next() the reader points at
 			// other nodes. Each category is read twice: first the shorthand attribute split into
 			// parts by Converter.Split, then attributes addressed with the category as a dotted
 			// prefix.
 			LoadAlignment("Alignment",properties,Converter.Split(GetAttribute("Alignment",null)));
 			LoadAlignment("Alignment","Alignment",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadHorizontalSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadHorizontalSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 
 
 			// A self-closing element has no end tag, so walking into it would run on into the
 			// following siblings; the loop is skipped and only the attributes count.
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					// When Next() returns false, the input ended before the closing tag and the
 					// method returns without the apply step at its end, so the cell is left
 					// untouched.
 					if (!Next()) {
 						return;
 					}
 					else if (_tableCellPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _tableCellPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									// Child elements pass an empty path, so their attributes are
 									// read without a prefix. Because they are handled after the
 									// attribute calls above, they write into the same category
 									// keys later.
 									case 2: LoadAlignment("Alignment","",properties); break;
 									case 3: LoadBorders("Borders","",properties); break;
 									case 4: LoadHorizontalSpacings("Spacings","",properties); break;
 									case 5: LoadPaddings("Paddings","",properties); break;
 									case 6: LoadBackground("Background","",properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								// Only this element's own closing tag (symbol 1) stops the loop;
 								// end tags of child elements carry other symbols and fall through.
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 
 			ContentAlignment cellAlignment;
 			Borders cellBorders;
 			HorizontalSpacings cellSpacings;
 			Paddings cellPaddings;
 			Background cellBackground;
 			// Each Get* call turns the collected category keys into a typed value. Only non-null
 			// results are assigned below, so a category nobody specified leaves the cell's
 			// existing value in place.
 			cellAlignment = GetContentAlignment("Alignment",properties);
 			cellBorders = GetBorders("Borders",properties);
 			cellSpacings = GetHorizontalSpacings("Spacings",properties);
 			cellPaddings = GetPaddings("Paddings",properties);
 			cellBackground = GetBackground("Background",properties);
 
 			if (cellAlignment != null) cell.Alignment = cellAlignment;
 			if (cellBorders != null) cell.Borders = cellBorders;
 			if (cellSpacings != null) cell.Spacings = cellSpacings;
 			if (cellPaddings != null) cell.Paddings = cellPaddings;
 			if (cellBackground != null) cell.Background = cellBackground;
 		}
 	#endregion
 	#region Grid
 		/// <summary>
 		/// Reads a grid pattern element and stores it in _gridPatterns under its Id attribute. The
 		/// Id is read first, while the reader is still on this element. Besides the grid's own
 		/// borders, spacings, paddings and background, child elements fill the header, footer,
 		/// divider, column and row sub-patterns that the new Pattern already holds.
 		/// </summary>
 		private void LoadGridPattern() {
 			string id = GetAttribute("Id",null);
 			// Sub-patterns are taken from this instance and filled in place by the nested loaders,
 			// so no separate assignment is needed for them afterwards.
 			Obmevel.Report.Grid.Pattern pattern = new Obmevel.Report.Grid.Pattern();
 
 			PropertyCollection properties = new PropertyCollection();
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 			
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					// If the input ends early, the pattern is never registered, because this
 					// return comes before the Add at the end of the method.
 					if (!Next()) {
 						return;
 					}
 					else if (_gridPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									// Each nested loader runs its own loop up to its own closing
 									// tag. On return the reader sits on that end tag, and this
 									// loop resumes with the next sibling.
 									case 2: LoadGridHeaderPattern(pattern.Header); break;
 									case 3: LoadGridFooterPattern(pattern.Footer); break;
 									case 4: LoadGridDividerPattern(pattern.Divider); break;
 									case 5: LoadBorders("Borders","",properties); break;
 									case 6: LoadSpacings("Spacings","",properties); break;
 									case 7: LoadPaddings("Paddings","",properties); break;
 									case 8: LoadBackground("Background","",properties); break;
 									case 9: LoadGridColumnPattern(pattern.Column); break;
 									case 10: LoadGridRowPattern(pattern.Row); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			Borders patternBorders;
 			Spacings patternSpacings;
 			Paddings patternPaddings;
 			Background patternBackground;
 			// The grid itself takes full Spacings and has no alignment key, unlike its cells,
 			// which take alignment and no spacings.
 			patternBorders = GetBorders("Borders",properties);
 			patternSpacings = GetSpacings("Spacings",properties);
 			patternPaddings = GetPaddings("Paddings",properties);
 			patternBackground = GetBackground("Background",properties);
 
 			if (patternBorders != null) pattern.Borders = patternBorders;
 			if (patternSpacings != null) pattern.Spacings = patternSpacings;
 			if (patternPaddings != null) pattern.Paddings = patternPaddings;
 			if (patternBackground != null) pattern.Background = patternBackground;
 
 			// The entry is added only after every child has been read, so the stored pattern
 			// already carries all its sub-patterns.
 			_gridPatterns.Add(id, pattern);
 		}
 
 		/// <summary>
 		/// Fills the grid's header sub-pattern. Repeat is assigned from its attribute on every call
 		/// and defaults to false, so an element without it resets any earlier value. Spacings here
 		/// are vertical only, and a cell child fills header.Cell through the shared grid cell
 		/// loader.
 		/// </summary>
 		private void LoadGridHeaderPattern(Obmevel.Report.Grid.Pattern.HeaderPattern header) {
 			header.Repeat = GetAttribute("Repeat",false);
 
 			PropertyCollection properties = new PropertyCollection();
 			// The shorthand and the dotted form both go to the Spacings category, which is read as
 			// vertical spacings, the same key a Spacings child writes.
 			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
 			LoadVerticalSpacings("Spacings", "Spacings", properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridHeaderPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridHeaderPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: 
 										LoadVerticalSpacings("Spacings","",properties); 
 										break;
 									case 3: 
 										LoadGridCellPattern(header.Cell); 
 										break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 
 			VerticalSpacings patternSpacings;
 			patternSpacings = GetVerticalSpacings("Spacings",properties);
 
 			if (patternSpacings != null) header.Spacings = patternSpacings;
 		}
 
 		/// <summary>
 		/// Works like the header loader but uses the footer symbol table: Repeat defaults to false,
 		/// vertical spacings come from attributes or a Spacings child, and a cell child goes
 		/// through LoadGridCellPattern into footer.Cell.
 		/// </summary>
 		private void LoadGridFooterPattern(Obmevel.Report.Grid.Pattern.FooterPattern footer) {
 			footer.Repeat = GetAttribute("Repeat",false);
 
 			PropertyCollection properties = new PropertyCollection();
 			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
 			LoadVerticalSpacings("Spacings", "Spacings", properties);
 			
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridFooterPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridFooterPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2:	
 										LoadVerticalSpacings("Spacings","",properties); 
 										break;
 									case 3: 
 										LoadGridCellPattern(footer.Cell); 
 										break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			VerticalSpacings patternSpacings;
 			patternSpacings = GetVerticalSpacings("Spacings",properties);
 
 			if (patternSpacings != null) footer.Spacings = patternSpacings;
 		}
 
 		/// <summary>
 		/// Has the same shape as the header and footer loaders, but the boolean read up front is
 		/// Inner, which defaults to false when the attribute is absent.
 		/// </summary>
 		private void LoadGridDividerPattern(Obmevel.Report.Grid.Pattern.DividerPattern divider) {
 			divider.Inner = GetAttribute("Inner",false);
 
 			PropertyCollection properties = new PropertyCollection();
 			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
 			LoadVerticalSpacings("Spacings", "Spacings", properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridDividerPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridDividerPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: 
 										LoadVerticalSpacings("Spacings","",properties); 
 										break;
 									case 3: 
 										LoadGridCellPattern(divider.Cell); 
 										break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			VerticalSpacings patternSpacings;
 			patternSpacings = GetVerticalSpacings("Spacings",properties);
 
 			if (patternSpacings != null) divider.Spacings = patternSpacings;
 		}
 
 		/// <summary>
 		/// A column takes only horizontal spacings and has no cell child, so symbol 2 is the only
 		/// child element acted on here.
 		/// </summary>
 		private void LoadGridColumnPattern(Obmevel.Report.Grid.Pattern.ColumnPattern column) {
 			PropertyCollection properties = new PropertyCollection();
 			// Horizontal spacings are used here, while rows, headers, footers and dividers use
 			// vertical ones.
 			LoadHorizontalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
 			LoadHorizontalSpacings("Spacings", "Spacings", properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridColumnPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridColumnPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadHorizontalSpacings("Spacings","",properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			HorizontalSpacings columnSpacings;
 			columnSpacings = GetHorizontalSpacings("Spacings",properties);
 
 			if (columnSpacings != null) column.Spacings = columnSpacings;
 		}
 
 		/// <summary>
 		/// A row takes vertical spacings and a cell child, like the header and footer, but has no
 		/// boolean flag read from its attributes.
 		/// </summary>
 		private void LoadGridRowPattern(Obmevel.Report.Grid.Pattern.RowPattern row) {
 			PropertyCollection properties = new PropertyCollection();
 			LoadVerticalSpacings("Spacings", properties, Converter.Split(GetAttribute("Spacings", null)));
 			LoadVerticalSpacings("Spacings", "Spacings", properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridRowPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridRowPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: 
 										LoadVerticalSpacings("Spacings","",properties); 
 										break;
 									case 3: 
 										LoadGridCellPattern(row.Cell); 
 										break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			VerticalSpacings rowSpacings;
 			rowSpacings = GetVerticalSpacings("Spacings",properties);
 
 			if (rowSpacings != null) row.Spacings = rowSpacings;
 		}
 
 		/// <summary>
 		/// Reads the same categories as a table cell except spacings. There is no Spacings key
 		/// here, and the switch acts only on symbols 2 to 5.
 		/// </summary>
 		private void LoadGridCellPattern(Obmevel.Report.Grid.Pattern.CellPattern cell) {
 			PropertyCollection properties = new PropertyCollection();
 			LoadAlignment("Alignment",properties,Converter.Split(GetAttribute("Alignment",null)));
 			LoadAlignment("Alignment","Alignment",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_gridCellPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _gridCellPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadAlignment("Alignment","",properties); break;
 									case 3: LoadBorders("Borders","",properties); break;
 									case 4: LoadPaddings("Paddings","",properties); break;
 									case 5: LoadBackground("Background","",properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			ContentAlignment cellAlignment;
 			Borders cellBorders;
 			Paddings cellPaddings;
 			Background cellBackground;
 			cellAlignment = GetContentAlignment("Alignment",properties);
 			cellBorders = GetBorders("Borders",properties);
 			cellPaddings = GetPaddings("Paddings",properties);
 			cellBackground = GetBackground("Background",properties);
 
 			if (cellAlignment != null) cell.Alignment = cellAlignment;
 			if (cellBorders != null) cell.Borders = cellBorders;
 			if (cellPaddings != null) cell.Paddings = cellPaddings;
 			if (cellBackground != null) cell.Background = cellBackground;
 		}
 	#endregion
 	#region Flow
 		/// <summary>
 		/// Reads a flow pattern and registers it in _flowPatterns by Id. The flow carries
 		/// alignment, borders, spacings, paddings and background itself. A column child fills
 		/// pattern.Column with the same five categories.
 		/// </summary>
 		private void LoadFlowPattern() {
 			string id = GetAttribute("Id",null);
 			Obmevel.Report.Flow.Pattern pattern = new Obmevel.Report.Flow.Pattern();
 			
 			PropertyCollection properties = new PropertyCollection();
 			LoadAlignment("Alignment",properties, Converter.Split(GetAttribute("Alignment",null)));
 			LoadAlignment("Alignment","Alignment",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 			
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_flowPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _flowPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadAlignment("Alignment","",properties); break;
 									case 3: LoadBorders("Borders","",properties); break;
 									case 4: LoadSpacings("Spacings","",properties); break;
 									case 5: LoadPaddings("Paddings","",properties); break;
 									case 6: LoadBackground("Background","",properties); break;
 									// The column loader walks to its own end tag before control
 									// comes back, so this loop continues with the next sibling.
 									case 7: LoadFlowColumnPattern(pattern.Column); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			ContentAlignment patternAlignment;
 			Borders patternBorders;
 			Spacings patternSpacings;
 			Paddings patternPaddings;
 			Background patternBackground;
 			patternAlignment = GetContentAlignment("Alignment",properties);
 			patternBorders = GetBorders("Borders",properties);
 			patternSpacings = GetSpacings("Spacings",properties);
 			patternPaddings = GetPaddings("Paddings",properties);
 			patternBackground = GetBackground("Background",properties);
 			if (patternAlignment != null) pattern.Alignment = patternAlignment;
 			if (patternBorders != null) pattern.Borders = patternBorders;
 			if (patternSpacings != null) pattern.Spacings = patternSpacings;
 			if (patternPaddings != null) pattern.Paddings = patternPaddings;
 			if (patternBackground != null) pattern.Background = patternBackground;
 
 			// This is reached only after the closing tag was seen; an early end of input skips
 			// registration.
 			_flowPatterns.Add(id, pattern);
 		}
 
 		/// <summary>
 		/// Fills the flow's column sub-pattern with the same five categories and the same read
 		/// order as the flow itself, in a collection separate from the parent's, so column values
 		/// never mix with the flow's own.
 		/// </summary>
 		private void LoadFlowColumnPattern(Obmevel.Report.Flow.Pattern.ColumnPattern column) {
 			PropertyCollection properties = new PropertyCollection();
 			LoadAlignment("Alignment",properties, Converter.Split(GetAttribute("Alignment",null)));
 			LoadAlignment("Alignment","Alignment",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_flowColumnPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _flowColumnPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadAlignment("Alignment","",properties); break;
 									case 3: LoadBorders("Borders","",properties); break;
 									case 4: LoadSpacings("Spacings","",properties); break;
 									case 5: LoadPaddings("Paddings","",properties); break;
 									case 6: LoadBackground("Background","",properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			ContentAlignment columnAlignment;
 			Borders columnBorders;
 			Spacings columnSpacings;
 			Paddings columnPaddings;
 			Background columnBackground;
 			columnAlignment = GetContentAlignment("Alignment",properties);
 			columnBorders = GetBorders("Borders",properties);
 			columnSpacings = GetSpacings("Spacings",properties);
 			columnPaddings = GetPaddings("Paddings",properties);
 			columnBackground = GetBackground("Background",properties);
 
 			if (columnAlignment != null) column.Alignment = columnAlignment;
 			if (columnBorders != null) column.Borders = columnBorders;
 			if (columnSpacings != null) column.Spacings = columnSpacings;
 			if (columnPaddings != null) column.Paddings = columnPaddings;
 			if (columnBackground != null) column.Background = columnBackground;
 		}
 	#endregion
 	#region List
 		/// <summary>
 		/// Reads a list pattern and registers it in _listPatterns by Id. StartNumber defaults to 1
 		/// and Interval to 5.0 when absent. Bullets are gathered alongside the usual borders,
 		/// spacings, paddings and background.
 		/// </summary>
 		private void LoadListPattern() {
 			string id = GetAttribute("Id",null);
 			Obmevel.Report.List.Pattern pattern = new Obmevel.Report.List.Pattern();
 			pattern.StartNumber = GetAttribute("StartNumber",1);
 			pattern.Interval = GetAttribute("Interval",5.0f);
 
 			PropertyCollection properties = new PropertyCollection();
 			// Bullets keys carry the Bullets prefix, so they share the collection with the other
 			// categories without clashing.
 			LoadListBullets("Bullets",properties,Converter.Split(GetAttribute("Bullets",null)));
 			LoadListBullets("Bullets","Bullets",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_listPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _listPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadListBullets("Bullets","",properties); break;
 									case 3:	LoadBorders("Borders","",properties); break;
 									case 4: LoadSpacings("Spacings","",properties); break;
 									case 5: LoadPaddings("Paddings","",properties); break;
 									case 6: LoadBackground("Background", "", properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			Bullets patternBullets;
 			Borders patternBorders;
 			Spacings patternSpacings;
 			Paddings patternPaddings;
 			Background patternBackground;
 			patternBullets = GetListBullets("Bullets",properties);
 			patternBorders = GetBorders("Borders",properties);
 			patternSpacings = GetSpacings("Spacings",properties);
 			patternPaddings = GetPaddings("Paddings",properties);
 			patternBackground = GetBackground("Background",properties);
 
 			if (patternBullets != null) pattern.Bullets = patternBullets;
 			if (patternBorders != null) pattern.Borders = patternBorders;
 			if (patternSpacings != null) pattern.Spacings = patternSpacings;
 			if (patternPaddings != null) pattern.Paddings = patternPaddings;
 			if (patternBackground != null) pattern.Background = patternBackground;
 
 			// As with the other top-level loaders, the pattern is added only once its closing tag
 			// has been read.
 			_listPatterns.Add(id, pattern);
 		}
 
 		/// <summary>
 		/// Maps a split shorthand value onto bullet keys by position: one part sets Type, two parts
 		/// add Style, and three add Indent converted with Converter.ToPoints. With category Bullets
 		/// and three parts, the keys written are Bullets.Type, Bullets.Style and Bullets.Indent.
 		/// Null, empty, or more than three parts write nothing, because the switch has no other
 		/// case.
 		/// </summary>
 		private void LoadListBullets(string category, PropertyCollection properties, string[] values) {
 			if (values == null || values.Length == 0) return;
 
 			// The dot joins category and field into keys such as Bullets.Type.
 			category += ".";
 
 			switch (values.Length) {
 				case 1: {
 					properties.SetValue(category+"Type",values[0]);
 					break;
 				}
 				case 2: {
 					properties.SetValue(category+"Type",values[0]);
 					properties.SetValue(category+"Style",values[1]);
 					break;
 				}
 				case 3: {
 					properties.SetValue(category+"Type",values[0]);
 					properties.SetValue(category+"Style",values[1]);
 					properties.SetValue(category+"Indent",Converter.ToPoints(values[2]));
 					break;
 				}
 			}
 		}
 
 		/// <summary>
 		/// Reads bullet fields from named attributes. A path of Bullets reads Bullets.Type and the
 		/// like from the pattern element, while an empty path reads Type, Style and the rest
 		/// directly from a Bullets child. Only attributes that exist are written, so a field absent
 		/// here keeps any value the shorthand stored.
 		/// </summary>
 		private void LoadListBullets(string category, string path, PropertyCollection properties) {
 			category += ".";
 			// The dot is appended only to a non-empty path, so an empty path gives bare names such
 			// as Type rather than .Type.
 			if (path != "") path += ".";
 
 			if (ContainsAttribute(path+"Type")) properties.SetValue(category+"Type",GetAttribute(path+"Type","BlackCircle"));
 			if (ContainsAttribute(path+"Style")) properties.SetValue(category+"Style",GetAttribute(path+"Style",null));
 			if (ContainsAttribute(path+"Template")) properties.SetValue(category+"Template",GetAttribute(path+"Template",null));
 			if (ContainsAttribute(path+"Glyph")) properties.SetValue(category+"Glyph",GetAttribute(path+"Glyph",0));
 			if (ContainsAttribute(path+"Indent")) properties.SetValue(category+"Indent",GetAttribute(path+"Indent",15.0f));
 			if (ContainsAttribute(path+"OffsetX")) properties.SetValue(category+"OffsetX",GetAttribute(path+"OffsetX",0.0f));
 			if (ContainsAttribute(path+"OffsetY")) properties.SetValue(category+"OffsetY",GetAttribute(path+"OffsetY",0.0f));
 
 		}
 
 		/// <summary>
 		/// Builds Bullets from the collected keys, or returns null when none of the seven bullet
 		/// keys exists, so that the list keeps its existing bullets.
 		/// </summary>
 		private Bullets GetListBullets(string category, PropertyCollection properties) {
 			category += ".";
 			if (properties.ContainsKey(category+"Type") ||
 				properties.ContainsKey(category+"Style") ||
 				properties.ContainsKey(category+"Template") ||
 				properties.ContainsKey(category+"Glyph") ||
 				properties.ContainsKey(category+"Indent") ||
 				properties.ContainsKey(category+"OffsetX") ||
 				properties.ContainsKey(category+"OffsetY")) {
 
 				// Type falls back to BlackCircle when only other keys were given. The stored name
 				// must match a BulletType member, because Enum.Parse throws ArgumentException
 				// otherwise, and this overload matches names case-sensitively.
 				BulletType bType = (BulletType)Enum.Parse(typeof(BulletType),properties.GetValue(category+"Type","BlackCircle"));
 				// The style is resolved by name through GetStyle; the name passed is null when no
 				// style key was stored.
 				Obmevel.Report.Text.Style bStyle = GetStyle(properties.GetValue(category+"Style",null));
 				Bullets bullets = new Bullets(bType,bStyle);
 				// Each remaining field passes the instance's current value as the fallback, so
 				// keys that were not given keep what the Bullets constructor set.
 				bullets.Template = properties.GetValue(category+"Template",bullets.Template);
 				bullets.Glyph = properties.GetValue(category+"Glyph",bullets.Glyph);
 				bullets.Indent = properties.GetValue(category+"Indent",bullets.Indent);
 				bullets.OffsetX = properties.GetValue(category+"OffsetX",bullets.OffsetX);
 				bullets.OffsetY = properties.GetValue(category+"OffsetY",bullets.OffsetY);
 				return bullets;
 			}
 			else return null;
 		}
 	#endregion
 	#region Tree
 		/// <summary>
 		/// Reads a tree pattern and registers it in _treePatterns by Id. The tree's own borders,
 		/// spacings, paddings and background follow the usual read order. A node child fills
 		/// pattern.Node, which in turn holds the caption and the connecting lines.
 		/// </summary>
 		private void LoadTreePattern() {
 			string id = GetAttribute("Id",null);
 			Obmevel.Report.Tree.Pattern pattern = new Obmevel.Report.Tree.Pattern();
 		
 			PropertyCollection properties = new PropertyCollection();
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 			
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_treePatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _treePatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadBorders("Borders","",properties); break;
 									case 3: LoadSpacings("Spacings","",properties); break;
 									case 4: LoadPaddings("Paddings","",properties); break;
 									case 5: LoadBackground("Background","", properties); break;
 									// pattern.Node is filled in place; its caption and lines come
 									// from deeper elements read by the node loader.
 									case 6: LoadTreeNodePattern(pattern.Node); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			Borders patternBorders;
 			Spacings patternSpacings;
 			Paddings patternPaddings;
 			Background patternBackground;
 			patternBorders = GetBorders("Borders",properties);
 			patternSpacings = GetSpacings("Spacings",properties);
 			patternPaddings = GetPaddings("Paddings",properties);
 			patternBackground = GetBackground("Background",properties);
 
 			if (patternBorders != null) pattern.Borders = patternBorders;
 			if (patternSpacings != null) pattern.Spacings = patternSpacings;
 			if (patternPaddings != null) pattern.Paddings = patternPaddings;
 			if (patternBackground != null) pattern.Background = patternBackground;
 
 			_treePatterns.Add(id, pattern);
 		}
 
 		/// <summary>
 		/// Indent (default 10.0) and Interval (default 5.0) are assigned on every call, replacing
 		/// prior values when the attributes are absent. Lines are collected through the pen loaders
 		/// and turned into a Lines object after the loop, and a caption child fills node.Caption.
 		/// </summary>
 		private void LoadTreeNodePattern(Obmevel.Report.Tree.Pattern.NodePattern node) {
 			node.Indent = GetAttribute("Indent",10.0f);
 			node.Interval = GetAttribute("Interval",5.0f);
 
 			PropertyCollection properties = new PropertyCollection();
 			// Lines are read from a shorthand attribute and from Lines.* attributes, like the
 			// other categories, before any child element is seen.
 			LoadTreeLines("Lines",properties,Converter.Split(GetAttribute("Lines",null)));
 			LoadTreeLines("Lines","Lines",properties);
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_treeNodePatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _treeNodePatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadTreeCaptionPattern(node.Caption); break;
 									case 3: LoadTreeLines("Lines","",properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			Obmevel.Report.Tree.Lines nodeLines;
 			nodeLines = GetTreeLines("Lines",properties);
 
 			if (nodeLines != null) node.Lines = nodeLines;
 		}
 
 		private void LoadTreeCaptionPattern(Obmevel.Report.Tree.Pattern.CaptionPattern caption) {
 			// Layout is parsed from its name and defaults to Vertical. A name that is not a Layout
 			// member makes Enum.Parse throw ArgumentException before any other attribute is read.
 			caption.Layout = (Layout)Enum.Parse(typeof(Layout),GetAttribute("Layout","Vertical"));
 
 			PropertyCollection properties = new PropertyCollection();
 			LoadAlignment("Alignment",properties, Converter.Split(GetAttribute("Alignment",null)));
 			LoadAlignment("Alignment","Alignment",properties);
 			LoadBorders("Borders",properties,Converter.Split(GetAttribute("Borders",null)));
 			LoadBorders("Borders","Borders",properties);
 			LoadSpacings("Spacings",properties,Converter.Split(GetAttribute("Spacings",null)));
 			LoadSpacings("Spacings","Spacings",properties);
 			LoadPaddings("Paddings",properties,Converter.Split(GetAttribute("Paddings",null)));
 			LoadPaddings("Paddings","Paddings",properties);
 			LoadBackground("Background",properties,Converter.Split(GetAttribute("Background",null)));
 			LoadBackground("Background","Background",properties);
 	
 
 			if (!_reader.IsEmptyElement) {
 				bool loop = true;
 				while (loop) {
 					if (!Next()) {
 						return;
 					}
 					else if (_treeCaptionPatternSymbols.ContainsKey(_reader.Name)) {
 						short symbol = _treeCaptionPatternSymbols[_reader.Name];
 						switch (_reader.NodeType) {
 							case XmlNodeType.Element:
 								switch (symbol) {
 									case 2: LoadAlignment("Alignment","",properties); break;
 									case 3: LoadBorders("Borders","",properties); break;
 									case 4: LoadSpacings("Spacings","",properties); break;
 									case 5: LoadPaddings("Paddings","",properties); break;
 									case 6: LoadBackground("Background","", properties); break;
 								}
 								break;
 							case XmlNodeType.EndElement:
 								if (symbol == 1) {
 									loop = false;
 								}
 								break;
 						}
 					}
 				}
 			}
 
 			ContentAlignment patternAlignment;
 			Borders patternBorders;
 			Spacings patternSpacings;
 			Paddings patternPaddings;
 			Background patternBackground;
 			patternAlignment = GetContentAlignment("Alignment",properties);
 			patternBorders = GetBorders("Borders",properties);
 			patternSpacings = GetSpacings("Spacings",properties);
 			patternPaddings = GetPaddings("Paddings",properties);
 			patternBackground = GetBackground("Background",properties);
 
 			if (patternAlignment != null) caption.Alignment = patternAlignment;
 			if (patternBorders != null) caption.Borders = patternBorders;
 			if (patternSpacings != null) caption.Spacings = patternSpacings;
 			if (patternPaddings != null) caption.Paddings = patternPaddings;
 			if (patternBackground != null) caption.Background = patternBackground;
 		}
 
 		/// <summary>
 		/// Tree lines are stored under the same keys a pen uses, so the pen loaders handle both the
 		/// shorthand and the attribute forms, and GetPen later reads them back.
 		/// </summary>
 		private void LoadTreeLines(string category, PropertyCollection properties, string[] values) {
 			LoadPen(category,properties,values);
 		}
 
 		private void LoadTreeLines(string category, string path, PropertyCollection properties) {
 			LoadPen(category,path,properties);
 		}
 
 		/// <summary>
 		/// Wraps the pen built from the Lines keys. When GetPen yields null, null is returned and
 		/// the node keeps its existing lines.
 		/// </summary>
 		private Obmevel.Report.Tree.Lines GetTreeLines(string category, PropertyCollection properties) {
 			Obmevel.Graphics.Pen pen = GetPen(category, properties);
 			if (pen != null) return new Obmevel.Report.Tree.Lines(pen);
 			else return null;
 		}
 	#endregion
 	#region Bookmarks
 		/// <summary>
 		/// Adds one bookmark level to the report for each child element mapped to symbol 2, in
 		/// document order. Unlike the pattern loaders, it returns straight from the closing tag
 		/// (symbol 1) instead of clearing a loop flag, and it returns at once for a self-closing
 		/// element.
 		/// </summary>
 		private void LoadBookmarks() {
 			if (_reader.IsEmptyElement) return;
 			while (true) {
 				if (!Next()) {
 					return;
 				}
 				else if (_bookmarksSymbols.ContainsKey(_reader.Name)) {
 					short symbol = _bookmarksSymbols[_reader.Name];
 					switch (_reader.NodeType) {
 						case XmlNodeType.Element:
 							// Opened defaults to false when the attribute is missing. AddLevel
 							// receives only that flag, so levels follow the order in which their
 							// elements appear.
 							if (symbol == 2) _report.Bookmarks.AddLevel(GetAttribute("Opened",false));
 							break;
 						case XmlNodeType.EndElement:
 							if (symbol == 1) {
 								return;
 							}
 							break;
 					}
 				}
 			}
 		}
 	#endregion
 		
 	#endregion
 	}
 }
