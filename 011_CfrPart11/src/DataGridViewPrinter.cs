/*
 * Prints the rows of a DataGridView as a bordered table under a centered title and subtitle, and
 * shows the result in a print preview window with a PrintBar. PrintPreviewDataGridView keeps the
 * grid and wires the print events. BeginPrint resets the row cursor and the page count, so each
 * preview or print run starts again at the first row. Each PrintPage call draws the page number,
 * the titles, the column headers and then as many rows from nextRow as fit. The public fields are
 * read on every page.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Windows.Forms;

namespace CfrPart11
{
	/// <summary>
	/// Prints the rows of a DataGridView under a title, page after page, and shows them in a print
	/// preview window with the PrintBar.
	/// </summary>
	internal class DataGridViewPrinter
	{
		internal string Title;
		internal string SubTitle;
		internal StringFormatFlags TitleFormatFlags;
		internal StringFormatFlags SubTitleFormatFlags;
		internal bool PageNumbers;
		internal bool PageNumberInHeader;
		/// <summary>
		/// Stretches the columns to the page width; otherwise they keep their widths on screen.
		/// </summary>
		internal bool PorportionalColumns;
		internal StringAlignment HeaderCellAlignment;

		private DataGridView grid;
		/// <summary>
		/// Index of the next grid row to print; it carries over between PrintPage calls, so each
		/// page resumes where the last one stopped.
		/// </summary>
		private int nextRow;
		private int pageNumber;

		internal void PrintPreviewDataGridView(DataGridView dataGridView)
		{
			grid = dataGridView;
			using (PrintDocument document = new PrintDocument())
			using (Form previewForm = new Form())
			{
				document.DocumentName = Title;
				document.BeginPrint += delegate { nextRow = 0; pageNumber = 0; };
				document.PrintPage += PrintPage;

				PrintPreviewControl previewControl = new PrintPreviewControl();
				previewControl.Dock = DockStyle.Fill;
				previewControl.Document = document;
				PrintBar printBar = new PrintBar();
				printBar.Document = document;
				printBar.PreviewControl = previewControl;

				previewForm.Text = Title;
				previewForm.ClientSize = new Size(800, 600);
				previewForm.Controls.Add(previewControl);
				previewForm.Controls.Add(printBar);
				previewForm.ShowDialog();
			}
		}

		private void PrintPage(object sender, PrintPageEventArgs e)
		{
			Rectangle bounds = e.MarginBounds;
			float top = bounds.Top;
			pageNumber++;
			using (Font titleFont = new Font(grid.Font.FontFamily, grid.Font.Size * 1.5f, FontStyle.Bold))
			using (Font headerFont = new Font(grid.Font, FontStyle.Bold))
			{
				if (PageNumbers)
				{
					string page = string.Format(CultureInfo.CurrentCulture, "{0}", pageNumber);
					// In the header the number goes two text lines above the top margin, otherwise
					// one line below the bottom margin. It is right-aligned across the margin
					// width.
					float y = PageNumberInHeader ? bounds.Top - grid.Font.GetHeight(e.Graphics) * 2 : bounds.Bottom + grid.Font.GetHeight(e.Graphics);
					e.Graphics.DrawString(page, grid.Font, Brushes.Black, new RectangleF(bounds.Left, y, bounds.Width, grid.Font.GetHeight(e.Graphics)),
						new StringFormat { Alignment = StringAlignment.Far });
				}
				top += DrawTitle(e.Graphics, Title, titleFont, TitleFormatFlags, bounds, top);
				top += DrawTitle(e.Graphics, SubTitle, grid.Font, SubTitleFormatFlags, bounds, top);

				float[] widths = ColumnWidths(bounds.Width);
				top += DrawRow(e.Graphics, null, headerFont, widths, bounds.Left, top, HeaderCellAlignment);
				while (nextRow < grid.Rows.Count)
				{
					float height = RowHeight(e.Graphics, grid.Rows[nextRow], widths);
					// A row that would cross the bottom margin is left for the next page.
					if (top + height > bounds.Bottom && top > bounds.Top)
					{
						break;
					}
					top += DrawRow(e.Graphics, grid.Rows[nextRow], grid.Font, widths, bounds.Left, top, StringAlignment.Near);
					nextRow++;
				}
			}
			// A false value ends the document, and the preview then shows the pages drawn so far.
			e.HasMorePages = nextRow < grid.Rows.Count;
		}

		private static float DrawTitle(Graphics graphics, string text, Font font, StringFormatFlags flags, Rectangle bounds, float top)
		{
			if (string.IsNullOrEmpty(text))
			{
				return 0;
			}
			StringFormat format = new StringFormat(flags);
			format.Alignment = StringAlignment.Center;
			SizeF size = graphics.MeasureString(text, font, bounds.Width, format);
			graphics.DrawString(text, font, Brushes.Black, new RectangleF(bounds.Left, top, bounds.Width, size.Height), format);
			// Returns the text height plus half a font line as spacing; e.g. a title 20 units tall
			// in a font with an 18-unit line advances top by 29.
			return size.Height + font.GetHeight(graphics) / 2;
		}

		private float[] ColumnWidths(float pageWidth)
		{
			float[] widths = new float[grid.Columns.Count];
			float total = 0;
			for (int i = 0; i < widths.Length; i++)
			{
				// Hidden columns get width 0, so they take no page space; RowHeight and DrawRow
				// skip them.
				widths[i] = grid.Columns[i].Visible ? grid.Columns[i].Width : 0;
				total += widths[i];
			}
			// Scales the widths to fill the page width exactly; e.g. columns of 300 and 500 on a
			// 640-wide margin become 240 and 400.
			if (PorportionalColumns || total > pageWidth)
			{
				for (int i = 0; i < widths.Length; i++)
				{
					widths[i] = widths[i] * pageWidth / total;
				}
			}
			return widths;
		}

		private float RowHeight(Graphics graphics, DataGridViewRow row, float[] widths)
		{
			// Starts at one grid-font line and grows to the tallest cell text wrapped to its
			// column width. The 4 added below is padding that DrawRow also relies on.
			float height = grid.Font.GetHeight(graphics);
			for (int i = 0; i < widths.Length; i++)
			{
				if (widths[i] > 0)
				{
					height = Math.Max(height, graphics.MeasureString(Convert.ToString(row.Cells[i].Value, CultureInfo.CurrentCulture), grid.Font, (int) widths[i]).Height);
				}
			}
			return height + 4;
		}

		/// <summary>
		/// Draws one row of cells, or the column headers when row is null, and returns its height.
		/// </summary>
		private float DrawRow(Graphics graphics, DataGridViewRow row, Font font, float[] widths, float left, float top, StringAlignment alignment)
		{
			// Header height is one line of the header font plus the same 4 padding, because header
			// text is not measured for wrapping.
			float height = row == null ? font.GetHeight(graphics) + 4 : RowHeight(graphics, row, widths);
			StringFormat format = new StringFormat();
			format.Alignment = alignment;
			format.LineAlignment = StringAlignment.Center;
			for (int i = 0; i < widths.Length; i++)
			{
				if (widths[i] <= 0)
				{
					continue;
				}
				// Cells are laid left to right, each moving left by its width, with text centered
				// vertically in the row height.
				RectangleF cell = new RectangleF(left, top, widths[i], height);
				string text = row == null ? grid.Columns[i].HeaderText : Convert.ToString(row.Cells[i].Value, CultureInfo.CurrentCulture);
				if (row == null)
				{
					// Header cells get a light gray fill before the border and text are drawn over
					// it.
					graphics.FillRectangle(Brushes.LightGray, cell);
				}
				graphics.DrawRectangle(Pens.Black, cell.X, cell.Y, cell.Width, cell.Height);
				graphics.DrawString(text, font, Brushes.Black, cell, format);
				left += widths[i];
			}
			return height;
		}
	}
}
