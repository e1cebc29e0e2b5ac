/*
 * Projects one list item as a composition of child areas. Its scene is narrowed by the list
 * indent. When ShowBullet is set, a marker is drawn before the first child: the bullet template
 * filled with a fixed symbol, or with the item's one-based position as decimal, letters or Roman
 * numerals.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Text;


namespace Obmevel.Report.Projection.List
{
	internal class Item : Composition
	{
		private Obmevel.Report.List.Item _item;
		private bool _showBullet = false;


		public Item(Obmevel.Report.List.Item item)
		{
			_item = item;
		}

		public bool ShowBullet
		{
			get { return _showBullet; }
			set { _showBullet = value; }
		}

		public override void ResetScene()
		{
			base.ResetScene();

			// Moving Left and shrinking Width by the same indent keeps the right edge fixed: Left
			// 0, Width 400 and Indent 20 give Left 20, Width 380.
			_scene.Left += _item.List.Indent;
			_scene.Width -= _item.List.Indent;
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) return;

			Point pt = ClientToView(0, 0);
			float x = pt.X;
			float y = pt.Y;

			bool first = true;
			foreach (Area area in Content)
			{
				if (first && _showBullet)
				{
					float xb = x;
					float yb = y + area.Top;

					Obmevel.Report.List.List list = _item.GetList();
					Obmevel.Report.List.Bullets bullets = list.GetBullets();

					Style style = bullets.GetStyle();
					graphics.Font = style.Font;
					graphics.Brush = style.Brush;

					string str = "";
					switch (bullets.Type)
					{
						case BulletType.Circle:
							str = string.Format(bullets.Template, "\u2022");
							break;

						case BulletType.Square:
							str = string.Format(bullets.Template, "\u25AA");
							break;

						default:
							// IndexOf is zero-based, so adding one makes the first item number 1.
							int index = list.Items.IndexOf(_item) + 1;
							switch (bullets.Type)
							{
								case BulletType.Decimal:
									str = string.Format(bullets.Template, index.ToString());
									break;

								case BulletType.SmallLetters:
									str = string.Format(bullets.Template, Obmevel.Utils.Converter.ToLetterNumber(index));
									break;

								case BulletType.BigLetters:
									str = string.Format(bullets.Template, Obmevel.Utils.Converter.ToLetterNumber(index).ToUpper());
									break;

								case BulletType.SmallRoman:
									str = string.Format(bullets.Template, Obmevel.Utils.Converter.ToRomanNumber(index));
									break;

								case BulletType.BigRoman:
									str = string.Format(bullets.Template, Obmevel.Utils.Converter.ToRomanNumber(index).ToUpper());
									break;
							}
							break;
					}


					// Right-aligns the marker so it ends five units before the indent: Indent 20
					// and marker width 8 give xb = x + 7.
					xb += (list.Indent - 5) - graphics.StringWidth(str);

					if (area is Obmevel.Report.Projection.Text.Text)
					{
						Obmevel.Report.Projection.Text.LineCollection lines = ((Obmevel.Report.Projection.Text.Text)area).Lines;
						if (lines.Count > 0)
						{
							// Aligns baselines by moving the marker down by how much the first
							// line's ascent exceeds the bullet font's ascent.
							yb += lines[0].Ascent - graphics.FontMetrics.Ascent;
						}
					}

					graphics.DrawString(xb, yb, str);
					first = false;
				}

				area.Draw(graphics);
			}
		}
	}
}
