/*
 * Draws a page-number field by filling its template with four one-based values in the chosen
 * number style. {0} is the absolute page, {1} the projection's page count, {2} the page within its
 * section and {3} the section's page count. The text is aligned either around an explicit location
 * or within the area's width, and may sit over a highlight rectangle.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel.Report;


namespace Obmevel.Report.Projection.PageNumber
{
	internal class PageNumber : Area
	{
		private Obmevel.Report.PageNumber _pn;


		public PageNumber(Obmevel.Report.PageNumber pn)
		{
			_pn = pn;
		}

		public override Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			// Reports zero width and height at the area's position instead of measuring the text.
			return new Graphics.Rectangle(Left, Top, 0, 0);
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) return;

			// Font, spacing and brush change below, and RestoreState at the end puts them back for
			// later drawing.
			graphics.SaveState();

			Point pt = ClientToView(0, 0);

			float x = pt.X + _scene.Left;
			float y = pt.Y + _scene.Top;

			Obmevel.Report.Text.Style style = _pn.GetStyle();
			graphics.Font = style.Font;
			graphics.CharSpacing = style.CharSpacing;
			
			string str = null;

			Page page = this.Page;
			int p = page.AbsoluteIndex + 1;
			int P = page.Section.Projection.PageCount;

			int s = page.RelativeIndex + 1;
			int S = page.Section.Pages.Count;
			
			switch (_pn.Format)
			{
				case NumberFormat.Decimal:
					str = string.Format(_pn.Template, p.ToString(), P.ToString(), s.ToString(), S.ToString());
					break;

				case NumberFormat.SmallLetters:
					str = string.Format(_pn.Template, Converter.ToLetterNumber(p), Converter.ToLetterNumber(P), Converter.ToLetterNumber(s), Converter.ToLetterNumber(S));
					break;

				case NumberFormat.BigLetters:
					str = string.Format(_pn.Template, Converter.ToLetterNumber(p).ToUpper(), Converter.ToLetterNumber(P).ToUpper(), Converter.ToLetterNumber(s).ToUpper(), Converter.ToLetterNumber(S).ToUpper());
					break;

				case NumberFormat.SmallRoman:
					str = string.Format(_pn.Template, Converter.ToRomanNumber(p), Converter.ToRomanNumber(P), Converter.ToRomanNumber(s), Converter.ToRomanNumber(S));
					break;

				case NumberFormat.BigRoman:
					str = string.Format(_pn.Template, Converter.ToRomanNumber(p).ToUpper(), Converter.ToRomanNumber(P).ToUpper(), Converter.ToRomanNumber(s).ToUpper(), Converter.ToRomanNumber(S).ToUpper());
					break;
			}		
			
			float xs = x;
			float ys = y;
			// With a location set, x is the anchor itself, so centre and right alignment move the
			// text left of it. Otherwise alignment is within the area's Width: Width 100 and text
			// width 40 centre at x + 30.
			if (_pn.Location != null)
			{
				switch (_pn.Alignment)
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
				switch (_pn.Alignment)
				{
					case NumberAlignment.Center:
						xs += (Width - graphics.StringWidth(str)) / 2;
						break;

					case NumberAlignment.Right:
						xs += Width - graphics.StringWidth(str);
						break;
				}
			}

			if (_pn.Style.Highlight != null)
			{
				graphics.Brush = style.Highlight;
				// The highlight spans the text width and the full area height.
				graphics.FillRectangle(xs, ys, graphics.StringWidth(str), Height);
			}

			graphics.Brush = style.Brush;
			graphics.DrawString(xs, ys, str);

			graphics.RestoreState();
		}
	}
}
