/*
 * Draws a cross-reference as one or more hyperlinked page numbers separated by commas. The
 * reference either names a page directly after a "Page:" prefix, with optional coordinates, or
 * lists ids looked up in the report to get destinations. Each destination's absolute and
 * in-section page numbers fill the template in the chosen number style. The whole string is first
 * built to measure it for alignment and highlight. It is then drawn piece by piece so each number
 * carries its own hyperlink.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel.Report;


namespace Obmevel.Report.Projection.PageReference
{
	internal class PageReference : Area
	{
		private Obmevel.Report.PageReference _pr;


		public PageReference(Obmevel.Report.PageReference pr)
		{
			_pr = pr;
		}

		public override Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			return new Graphics.Rectangle(Left, Top, 0, 0);
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) return;

			graphics.SaveState();

			Point pt = ClientToView(0, 0);

			float x = pt.X + _scene.Left;
			float y = pt.Y + _scene.Top;

			Obmevel.Report.Text.Style style = _pr.GetStyle();
			graphics.Font = style.Font;
			graphics.CharSpacing = style.CharSpacing;

			DestinationCollection dests = new DestinationCollection();
			if (_pr.Reference.StartsWith("Page:"))
			{
				// Text after the five-character prefix is split: one part is the page, two add a y
				// offset, and three add x then y. Any other count leaves page 1 at 0,0.
				string[] refs = Converter.Split(_pr.Reference.Substring(5));

				int p = 1;
				float px = 0, py = 0;
				switch (refs.Length)
				{
					case 1:
						p = Converter.ToInt(refs[0]);
						break;

					case 2:
						p = Converter.ToInt(refs[0]);
						py = Converter.ToPoints(refs[1]);
						break;

					case 3:
						p = Converter.ToInt(refs[0]);
						px = Converter.ToPoints(refs[1]);
						py = Converter.ToPoints(refs[2]);
						break;
				}

				// Pages are matched by one-based absolute index, and the search stops at the first
				// match. The result is at most one destination, or none when the number is out of
				// range.
				foreach (Section section in this.Page.Section.Projection.Sections)
				{
					foreach (Page sp in section.Pages)
					{
						if (sp.AbsoluteIndex + 1 == p)
						{
							dests.Add(new Destination(sp, px, py));
							break;
						}
					}
					if (dests.Count > 0) break;
				}
			}
			else
			{
				// Ids missing from the report, or whose destination is null, are skipped; a
				// repeated id adds its destination again.
				foreach (string reference in Converter.Split(_pr.Reference))
				{
					if (_pr.Report.Ids.ContainsKey(reference))
					{
						Destination destination = _pr.Report.Ids[reference].GetDestination();
						if (destination != null) dests.Add(destination);
					}
				}
			}

			string str = ""; // 整句
			string di = ", "; // 分隔
			// This pass only builds the full string so its width can drive alignment and the
			// highlight; nothing is drawn here.
			for (int d = 0; d < dests.Count; d++)
			{
				Page p = dests[d].Page;

				string numberText = null;
				// Only two values reach the template: {0} is the absolute page and {1} the page
				// within its section.
				int absolutePage = p.AbsoluteIndex + 1;
				int sectionPage = p.RelativeIndex + 1;
				switch (_pr.Format)
				{
					case NumberFormat.Decimal:
						numberText = string.Format(_pr.Template, absolutePage.ToString(), sectionPage.ToString());
						break;

					case NumberFormat.SmallLetters:
						numberText = string.Format(_pr.Template, Converter.ToLetterNumber(absolutePage), Converter.ToLetterNumber(sectionPage));
						break;

					case NumberFormat.BigLetters:
						numberText = string.Format(_pr.Template, Converter.ToLetterNumber(absolutePage).ToUpper(), Converter.ToLetterNumber(sectionPage).ToUpper());
						break;

					case NumberFormat.SmallRoman:
						numberText = string.Format(_pr.Template, Converter.ToRomanNumber(absolutePage), Converter.ToRomanNumber(sectionPage));
						break;

					case NumberFormat.BigRoman:
						numberText = string.Format(_pr.Template, Converter.ToRomanNumber(absolutePage).ToUpper(), Converter.ToRomanNumber(sectionPage).ToUpper());
						break;
				}
				
				str += numberText;
				if (d < dests.Count - 1)
				{
					str += di;
				}
			}
			
			float xs = x;
			float ys = y;
			if (_pr.Location != null)
			{
				switch (_pr.Alignment)
				{
					case NumberAlignment.Center:
						xs -= (graphics.StringWidth(str) / 2);
						break;

					case NumberAlignment.Right:
						xs -= graphics.StringWidth(str);
						break;
				}
			}
			else
			{
				switch (_pr.Alignment)
				{
					case NumberAlignment.Center:
						xs += (Width - graphics.StringWidth(str)) / 2;
						break;

					case NumberAlignment.Right:
						xs += Width - graphics.StringWidth(str);
						break;
				}
			}

			if (_pr.Style.Highlight != null)
			{
				graphics.Brush = style.Highlight;
				graphics.FillRectangle(xs, ys, graphics.StringWidth(str), Height);
			}

			graphics.Brush = style.Brush;

			// Rebuilds each number as in the first pass so it can be wrapped in its own hyperlink
			// and advanced by its own width.
			for (int d = 0; d < dests.Count; d++)
			{
				Destination dest = dests[d];
				Page page = dest.Page;

				string numberText = null;
				int absolutePage = page.AbsoluteIndex + 1;
				int sectionPage = page.RelativeIndex + 1;
				switch (_pr.Format)
				{
					case NumberFormat.Decimal:
						numberText = string.Format(_pr.Template, absolutePage.ToString(), sectionPage.ToString());
						break;

					case NumberFormat.SmallLetters:
						numberText = string.Format(_pr.Template, Converter.ToLetterNumber(absolutePage), Converter.ToLetterNumber(sectionPage));
						break;

					case NumberFormat.BigLetters:
						numberText = string.Format(_pr.Template, Converter.ToLetterNumber(absolutePage).ToUpper(), Converter.ToLetterNumber(sectionPage).ToUpper());
						break;

					case NumberFormat.SmallRoman:
						numberText = string.Format(_pr.Template, Converter.ToRomanNumber(absolutePage), Converter.ToRomanNumber(sectionPage));
						break;

					case NumberFormat.BigRoman:
						numberText = string.Format(_pr.Template, Converter.ToRomanNumber(absolutePage).ToUpper(), Converter.ToRomanNumber(sectionPage).ToUpper());
						break;
				}

				// The hyperlink covers only the number; the separator is drawn outside it.
				graphics.StartHyperlink(page.AbsoluteIndex, dest.X, dest.Y);
				graphics.DrawString(xs, ys, numberText);
				graphics.EndHyperlink();

				xs += graphics.StringWidth(numberText);
				if (d < dests.Count - 1)
				{
					graphics.DrawString(xs, ys, di);
					xs += graphics.StringWidth(di);
				}
			}

			graphics.RestoreState();
		}
	}
}
