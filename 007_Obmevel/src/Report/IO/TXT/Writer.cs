/*
 * Writes a report as plain text: a header of labelled info lines, a separator row, then the
 * content of every section in order. Content is walked recursively through SaveBlockCollection and
 * SaveElementCollection, which dispatch on each item's element type. Groups, bands, tables, grids,
 * lists, trees and shapes only recurse into their children, so the output is their text flattened
 * in document order. Text paragraphs and labels each become one output line. Images, nested
 * collections and block types the switch does not name produce nothing. Write(TextWriter) sets the
 * shared _writer that all save methods use.
 */
using System;
using System.IO;
using System.Text;

using Obmevel.Utils;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Report.Band;
using Obmevel.Report.Flow;
using Obmevel.Report.Table;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Shape;

namespace Obmevel.Report.IO.TXT {
	
	public class Writer : IWriter {
		private IReport _report;
		/// <summary>
		/// Target of every save method; set only by Write(TextWriter).
		/// </summary>
		private TextWriter _writer;
		
		public Writer() {
			_report = null;
			_writer = null;
		}

		public IReport Report {
			get {
				return _report;
			}
			set {
				_report = value;
			}
		}
		
		/// <summary>
		/// Overwrites the file, since append is false, using the preference encoding or
		/// StreamWriter's default UTF-8 when none is set.
		/// </summary>
		public void Write(string fileName) {
			StreamWriter writer = null;
			
			if (_report.Preferences.TXT.Encoding != null) {
				writer = new StreamWriter(fileName, false, _report.Preferences.TXT.Encoding);
			} else {
				writer = new StreamWriter(fileName, false);
			}
			
			Write(writer);
			writer.Close();
		}
		
		public void Write(Stream stream) {
			StreamWriter writer = null;
			
			if (_report.Preferences.TXT.Encoding != null) {
				writer = new StreamWriter(stream, _report.Preferences.TXT.Encoding);
			} else {
				writer = new StreamWriter(stream);
			}

			Write(writer);
			// Closing flushes the output and also closes the caller's stream.
			writer.Close();
		}
		
		/// <summary>
		/// The writer is neither flushed nor closed here; that is left to the caller.
		/// </summary>
		public void Write(TextWriter writer) {
			_writer = writer;
			SaveReport();
		}
		
		// *** PRIVATE METHODS **********************************************
		
		// *** Save info ***
		private void SaveReport() {
			SaveInfo();
			SaveSections();
		}
		
		/// <summary>
		/// Every field is written even when empty; TextWriter.WriteLine with a null string emits
		/// just a line break, so a missing value leaves the label alone on its line.
		/// </summary>
		private void SaveInfo() {
			IInfo info = _report.Info;
			
			_writer.Write("Title : ");
			_writer.WriteLine(info.Title);
			_writer.Write("Subject : ");
			_writer.WriteLine(info.Subject);
			_writer.Write("Author : ");
			_writer.WriteLine(info.Author);
			_writer.Write("Manager : ");
			_writer.WriteLine(info.Manager);
			_writer.Write("Company : ");
			_writer.WriteLine(info.Company);
			_writer.Write("Creator : ");
			_writer.WriteLine(info.Creator);
			_writer.Write("Copyright : ");
			_writer.WriteLine(info.Copyright);
			_writer.Write("Category : ");
			_writer.WriteLine(info.Category);
			_writer.Write("Keywords : ");
			_writer.WriteLine(info.Keywords);
			_writer.Write("Comments : ");
			_writer.WriteLine(info.Comments);

			_writer.Write("Created : ");
			// Dates are formatted with Converter.DateTimeFormatInfo instead of the current
			// culture.
			_writer.WriteLine(Convert.ToString(info.Created, Converter.DateTimeFormatInfo));
			_writer.Write("Modified : ");
			_writer.WriteLine(Convert.ToString(info.Modified, Converter.DateTimeFormatInfo));
		}
		
		// *** Save sections ***
		private void SaveSections() {
			_writer.WriteLine("==================================================");
			
			ISectionCollection sections = _report.Sections;
			
			for (int i=0, j=sections.Size; i<j; ++i) {
				SaveSection(sections[i]);
			}
		}
		
		private void SaveSection(ISection section) {
			SaveBlockCollection(section.Content);
		}
		
		/// <summary>
		/// Pages hold elements rather than blocks, so they go through the element dispatcher.
		/// </summary>
		private void SavePage(IPage page) {
			SaveElementCollection(page.Content);
		}
		
		// *** Text ***
		private void SaveText(IText text) {
			// Each paragraph is written as one line. Characters are copied as they are, and every
			// other atom becomes a space unless it is the last. A final newline character is
			// dropped because WriteLine adds its own. For atoms H, i, then a non-character atom,
			// the output is Hi.
			StringBuffer line = new StringBuffer();
			
			Text.Atoms.IAtomCollection atoms = text.Atoms;
			int size = atoms.Size;
			
			for (int i=0; i<size; ++i) {
				Text.Atoms.IAtom atom = atoms[i];
				
				if (atom.Type == AtomType.Char) {
					char ch = ((ICharAtom) atom).Char;
					
					if (i < size - 1) {
						line.Add(ch);
					} else if (ch != '\n') {
						line.Add(ch);
					}
				} else {
					if (i < size - 1) {
						line.Add(' ');
					}
				}
			}
			
			// End of paragraph
			_writer.WriteLine(line.ToString());
		}
		
		// *** Group ***
		private void SaveGroup(IGroup group) {
			SaveBlockCollection(group.Content);
		}
		
		// *** Band ***
		private void SaveBand(IBand band) {
			// Detail properties
			if (band.Header.Content.Size > 0) {
				// Header and footer are written only when they have content, around the band body.
				SaveBandHeader(band.Header);
			}

			SaveBlockCollection(band.Content);

			if (band.Footer.Content.Size > 0) {
				SaveBandFooter(band.Footer);
			}
		}
		
		private void SaveBandHeader(Band.IHeader header) {
			SaveBlockCollection(header.Content);
		}
		
		private void SaveBandFooter(Band.IFooter footer) {
			SaveBlockCollection(footer.Content);
		}
		
		// *** Flow ***
		private void SaveFlow(IFlow flow) {
			SaveBlockCollection(flow.Content);
		}
		
		// *** Table ***
		private void SaveTable(ITable table) {
			// Header cells, each row, then footer cells, in that order; cells get no separator, so
			// each cell's paragraph lines simply follow the previous cell's.
			if (table.Header.Cells.Size > 0) {
				SaveTableHeader(table.Header);
			}
			
			Table.IRowCollection rows = table.Rows;
			
			for (int i=0,j=rows.Size; i<j; ++i) {
				SaveTableRow(rows[i]);
			}
			
			if (table.Footer.Cells.Size > 0) {
				SaveTableFooter(table.Footer);
			}
		}
		
		private void SaveTableHeader(Table.IHeader header) {
			Table.ICellCollection cells = header.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveTableCell(cells[i]);
			}
		}
		
		private void SaveTableFooter(Table.IFooter footer) {
			Table.ICellCollection cells = footer.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveTableCell(cells[i]);
			}
		}
		
		private void SaveTableRow(Table.IRow row) {
			Table.ICellCollection cells = row.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveTableCell(cells[i]);
			}
		}
		
		private void SaveTableCell(Table.ICell cell) {
			SaveBlockCollection(cell.Content);
		}
		
		// *** Grid ***
		private void SaveGrid(IGrid grid) {
			// Same order as tables: header cells, rows, then footer cells, with a header or footer
			// skipped when it has no cells.
			if (grid.Header.Cells.Size > 0) {
				SaveGridHeader(grid.Header);
			}
			
			Grid.IRowCollection rows = grid.Rows;
			
			for (int i=0,j=rows.Size; i<j; ++i) {
				SaveGridRow(rows[i]);
			}
			
			if (grid.Footer.Cells.Size > 0) {
				SaveGridFooter(grid.Footer);
			}
		}
		
		private void SaveGridHeader(Grid.IHeader header) {
			Grid.ICellCollection cells = header.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveGridCell(cells[i]);
			}
		}
		
		private void SaveGridFooter(Grid.IFooter footer) {
			Grid.ICellCollection cells = footer.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveGridCell(cells[i]);
			}
		}
		
		private void SaveGridRow(Grid.IRow row) {
			Grid.ICellCollection cells = row.Cells;
			
			for (int i=0,j=cells.Size; i<j; ++i) {
				SaveGridCell(cells[i]);
			}
		}
		
		private void SaveGridCell(Grid.ICell cell) {
			SaveBlockCollection(cell.Content);
		}
		
		// *** List ***
		private void SaveList(IList list) {
			IItemCollection items = list.Items;
			
			for (int i=0,j=items.Size; i<j; ++i) {
				SaveListItem(items[i]);
			}
		}
		
		private void SaveListItem(IItem item) {
			SaveBlockCollection(item.Content);
		}
		
		// *** Tree ***
		private void SaveTree(ITree tree) {
			// Depth-first: a node's caption is written before its children, starting with the
			// root's own caption.
			SaveTreeNode(tree.RootNode);
		}
		
		private void SaveTreeNode(INode node) {
			SaveTreeNodeCaption(node.Caption);

			INodeCollection nodes = node.Nodes;
			
			for (int i=0,j=nodes.Size; i<j; ++i) {
				SaveTreeNode(nodes[i]);
			}
		}
		
		private void SaveTreeNodeCaption(ICaption caption) {
			SaveBlockCollection(caption.Content);
		}
		
		// *** Shape ***
		private void SaveShape(IShape shape) {
			SaveElementCollection(shape.Content);
		}
		
		// Label
		private void SaveLabel(ILabel label) {
			// Labels hold a plain string and are written as one line.
			_writer.WriteLine(label.Content);
		}
		
		// Block collection
		public void SaveBlockCollection(IBlockCollection content) {
			for (int i=0,j=content.Size; i<j; ++i) {
				IBlock block = content[i];
				
				switch (block.Type) {
					// A page block is unwrapped through its container to reach the page's element
					// collection.
					case ElementType.Page : SavePage(((Section.IPageContainer) block).Page); break;
					
					case ElementType.Text : SaveText((IText) block); break;
		
					case ElementType.Group : SaveGroup((IGroup) block); break;
					
					case ElementType.Band : SaveBand((IBand) block); break;

					case ElementType.Flow : SaveFlow((IFlow) block); break;

					case ElementType.Table : SaveTable((ITable) block); break;
					
					case ElementType.Grid : SaveGrid((IGrid) block); break;
					
					case ElementType.List : SaveList((IList) block); break;

					case ElementType.Tree : SaveTree((ITree) block); break;
					
					case ElementType.Shape : SaveShape((IShape) block); break;
				}
			}
		}
		
		// Element collection
		public void SaveElementCollection(IElementCollection content) {
			for (int i=0,j=content.Size; i<j; ++i) {
				IElement element = content[i];
				
				switch (element.Type) {
					// Images and nested collections produce no text.
					case ElementType.Image : break;
					
					case ElementType.Collection : break;
					
					case ElementType.Label : SaveLabel((ILabel) element); break;
					
					case ElementType.Text : SaveText((IText) element); break;
		
					case ElementType.Group : SaveGroup((IGroup) element); break;
					
					case ElementType.Band : SaveBand((IBand) element); break;

					case ElementType.Flow : SaveFlow((IFlow) element); break;

					case ElementType.Table : SaveTable((ITable) element); break;
					
					case ElementType.Grid : SaveGrid((IGrid) element); break;
					
					case ElementType.List : SaveList((IList) element); break;

					case ElementType.Tree : SaveTree((ITree) element); break;
					
					case ElementType.Shape : SaveShape((IShape) element); break;
				}
			}
		}
    }
    
}
