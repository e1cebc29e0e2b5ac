/*
 * Draws one table-of-contents line. The entry text comes first, cut off with "..." when it would
 * not fit, followed by a leader of dots, dashes or underscores, and then the page number. Both the
 * text and the page number are hyperlinks to the entry's destination. The running width w carries
 * over from the text loops into the leader loop, and that is what makes the leader stop at the
 * scene's width.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.TOC;
using Obmevel.Report.Text;
using Obmevel.Report.Text.Atoms;
using Obmevel.Utils;


namespace Obmevel.Report.Projection.TOC
{
    class ItemArea : Area
    {
        private Item _item;


        public ItemArea(Item item)
        {
            _item = item;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            Style style = _item.Level.Style;
            graphics.Font = style.Font;
            graphics.Brush = style.Brush;
            graphics.CharSpacing = style.CharSpacing;

            float xs = ClientToView(0, 0).X + _scene.Left;
            float ys = ClientToView(0, 0).Y + _scene.Top;
            float xe = xs;
            CharBuffer buf = new CharBuffer();

            float w = 0;
            // we is the width of three dots reserved for the ellipsis. n is the width the text may
            // use before it is cut. Scene width 200 and dot width 4 give we 12 and n 188.
            float wl = graphics.StringWidth(".");
            float we = wl * 3;
            float n = _scene.Width - we;

            if (_item.Text.Caption != null)
            {
                string str = _item.Text.Caption;
                for (int i = 0; i < str.Length; i++)
                {
                    char c = str[i];
                    float cw = graphics.CharWidth(c);
                    w += cw;
                    // The character that would pass n is replaced by "...", and w is corrected by
                    // removing that character's width and adding the ellipsis width.
                    if (w > n)
                    {
                        buf.Add("...");
                        w += we - cw;
                        break;
                    }
                    buf.Add(c);
                }
            }
            else
            {
                // Without a caption the text comes from atoms. Non-character atoms count as a
                // space, and newlines and tabs are flattened to spaces so the entry stays on one
                // line.
                foreach (Atom atom in _item.Text.Atoms)
                {
                    char c = ' ';
                    if (atom.Type == AtomType.Char) c = ((Obmevel.Report.Text.Atoms.Char)atom).Value;
                    if (c == '\n' || c == '\t') c = ' ';

                    float wc = graphics.CharWidth(c);
                    w += wc;
                    if (w > n)
                    {
                        buf.Add("...");
                        w += we - wc;
                        break;
                    }
                    buf.Add(c);
                }
            }

            Destination dest = _item.Text.GetDestination();

            graphics.StartHyperlink(dest.Page.AbsoluteIndex, dest.X, dest.Y);
            graphics.DrawString(xe, ys, buf.ToString());
            graphics.EndHyperlink();

            buf = new CharBuffer();

            char d = ' ';
            switch (_item.Level.Leader)
            {
                case LeaderFormat.Dots: d = '.'; break;
                case LeaderFormat.Dashes: d = '-'; break;
                case LeaderFormat.Lines: d = '_'; break;
            }

            // Leader characters are added until w reaches the full scene width, n plus we. With w
            // 100, width 200 and a dot of 4, w starts at 104 and 24 dots are added. An unlisted
            // leader format fills with spaces.
            wl = graphics.StringWidth(d.ToString());
            w += wl;
            n += we;
            while (w < n)
            {
                buf.Add(d);
                w += wl;
            }

            graphics.DrawString(buf.ToString());

            // The page number is drawn at x equal to the scene's left plus the scene's width.
            xe += _scene.Width;

            graphics.StartHyperlink(dest.Page.AbsoluteIndex, dest.X, dest.Y);
            graphics.DrawString(xe, ys, dest.Page.FormattedNumber());
            graphics.EndHyperlink();
        }
    }
}
