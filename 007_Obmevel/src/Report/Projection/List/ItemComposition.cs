/*
 * Draws one list item. The scene is narrowed by the list's bullet indent, and every content area
 * draws itself. When ShowBullet is set, a bullet is drawn once, beside the first content area.
 * DrawBullet draws either a fixed glyph or a numbered label formatted through the list's bullet
 * template.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.List;
using Obmevel.Report.Projection.Text;
using Obmevel.Report.Text;


namespace Obmevel.Report.Projection.List
{
    class ItemComposition : Composition
    {
        private Item _item;
        private bool _showBullet;


        public ItemComposition(Item item)
        {
            _item = item;
        }


        public bool ShowBullet
        {
            get { return _showBullet; }
            set { _showBullet = value; }
        }


        /// <summary>
        /// The indent is applied after the base reset, so the left edge moves right while the right
        /// edge stays put. Indent 15 on a scene at left 0 and width 200 gives left 15 and width
        /// 185.
        /// </summary>
        public override void ResetScene()
        {
            base.ResetScene();
            _scene.Left += _item.List.Bullets.Indent;
            _scene.Width -= _item.List.Bullets.Indent;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X;
            float y = ClientToView(0, 0).Y;
            // The bullet uses the composition's own left edge, not the indented scene, and the top
            // of the first content area.
            bool first = true;

            foreach (Area area in _content)
            {
                if (first && _showBullet)
                {
                    float xb = x;
                    float yb = y + area.Top;
                    // The printed number is the item's Index plus the list's StartNumber, so Index
                    // 0 with StartNumber 1 prints 1.
                    int num = _item.Index + _item.List.StartNumber;
                    DrawBullet(graphics, _item.List.Bullets, xb, yb, num);
                    first = false;
                }

                area.Draw(graphics);
            }
        }


        private static void DrawBullet(IGraphics graphics, Bullets bullets, float x, float y, int number)
        {
            graphics.Font = bullets.Style.Font;
            graphics.Brush = bullets.Style.Brush;

            x += bullets.OffsetX;
            y += bullets.OffsetY;

            // c stays 0 for the numbered types, which sends them to the template branch below.
            int c = 0;

            switch (bullets.Type)
            {
                case BulletType.BlackCircle: c = 9679; break;
                case BulletType.WhiteCircle: c = 9675; break;
                case BulletType.BlackSquare: c = 9632; break;
                case BulletType.WhiteSquare: c = 9633; break;
                case BulletType.Asterisk:    c = 42; break;
                // A Custom glyph of 0 also goes to the template branch, where no case matches and
                // an empty string is drawn.
                case BulletType.Custom:      c = bullets.Glyph; break;
            }

            if (c > 0)
            {
                graphics.DrawString(x, y, ((char)c).ToString());
            }
            else
            {
                string s = "";

                switch(bullets.Type)
                {
                    // The template is formatted with the number as argument 0. Letter and roman
                    // forms from Converter are upper-cased only for the Big variants.
                    case BulletType.Decimal:     s = string.Format(bullets.Template, number.ToString()); break;
                    case BulletType.SmallLetters: s = string.Format(bullets.Template, Utils.Converter.ToLetterNumber(number)); break;
                    case BulletType.BigLetters:   s = string.Format(bullets.Template, Utils.Converter.ToLetterNumber(number).ToUpper()); break;
                    case BulletType.SmallRoman:   s = string.Format(bullets.Template, Utils.Converter.ToRomanNumber(number)); break;
                    case BulletType.BigRoman:     s = string.Format(bullets.Template, Utils.Converter.ToRomanNumber(number).ToUpper()); break;
                }
                
                graphics.DrawString(x, y, s);
            }
        }
    }
}
