/*
 * Reads an HTML document and adds its contents to the report's last section as text, images and
 * lists. Read skips ahead to the html start tag. LoadHTML sends head to LoadHead and body to
 * LoadBody, and LoadBody hands ul and ol to the recursive LoadList and img to LoadImage. Each loop
 * pulls elements from the one shared HTML reader, so every nested call consumes its element's tags
 * and returns after the closing tag. The current font name, size, color, style flags and hyperlink
 * are kept in fields that LoadStyle changes as tags open and close. Each change rebuilds _style
 * through GetStyle, which reuses matching styles.
 */
using System;
using System.IO;

using System.Drawing;
using System.Net;

using Obmevel.HTML;

using Obmevel.Collections;
using Obmevel.Drawing;
using Obmevel.Utils;
using Obmevel.Report.Heading;
using Obmevel.Report.Text;
using Obmevel.Report.Style;
using Obmevel.Report.Image;
using Obmevel.Report.List;
using Obmevel.Report.Table;
using Obmevel.Report.Variable;
using Obmevel.Report.Section;

namespace Obmevel.Report.IO.HTML {

	public class Reader : IReader {

		/// <summary>
		/// Tag identifiers used as switch labels. Each switch reads only one table, so values need
		/// to differ only within that table. HTMLBody equals BodyBody, and the list values equal
		/// the matching body ones.
		/// </summary>
		private static class Symbols {
			public const int HTMLHead = 41;
			public const int HTMLBody = 13;

			public const int BodyBr = 14;
			public const int BodyP = 64;
			public const int BodyDiv = 26;
			public const int BodyTh = 84;
			public const int BodyTd = 81;
			public const int BodyImg = 46;
			public const int BodyUl = 90;
			public const int BodyOl = 61;
			public const int BodyBody = 13;

			public const int List_Li = 53;
			public const int List_Ul = 90;
			public const int List_Ol = 61;

			public const int Style_A = 1;
			public const int Style_B = 7;
			public const int Style_I = 44;
			public const int Style_U = 89;
			public const int Style_Font = 31;
		}

		private static System.Collections.Hashtable _htmlSymbols;
		private static System.Collections.Hashtable _bodySymbols;
		private static System.Collections.Hashtable _listSymbols;
		private static System.Collections.Hashtable _styleSymbols;
		/// <summary>
		/// Maps an HTML font size from 0 to 7 to the size passed to FontManager; GetFont clamps the
		/// index before using it.
		/// </summary>
		private static int[] _fontSizes;

		static Reader() {

			_fontSizes = new int[] { 6, 8, 10, 12, 14, 18, 24, 36 };

			// HTML objects

			_htmlSymbols = new System.Collections.Hashtable();

			_htmlSymbols.Add("head", Symbols.HTMLHead);
			_htmlSymbols.Add("body", Symbols.HTMLBody);

			// Body objects

			_bodySymbols = new System.Collections.Hashtable();

			_bodySymbols.Add("br", Symbols.BodyBr);
			_bodySymbols.Add("p", Symbols.BodyP);
			_bodySymbols.Add("div", Symbols.BodyDiv);
			_bodySymbols.Add("th", Symbols.BodyTh);
			_bodySymbols.Add("td", Symbols.BodyTd);
			_bodySymbols.Add("img", Symbols.BodyImg);
			_bodySymbols.Add("ul", Symbols.BodyUl);
			_bodySymbols.Add("ol", Symbols.BodyOl);
			_bodySymbols.Add("body", Symbols.BodyBody);

			// List objects

			_listSymbols = new System.Collections.Hashtable();

			_listSymbols.Add("li", Symbols.List_Li);
			_listSymbols.Add("ul", Symbols.List_Ul);
			_listSymbols.Add("ol", Symbols.List_Ol);

			// Style objects

			_styleSymbols = new System.Collections.Hashtable();

			_styleSymbols.Add("a", Symbols.Style_A);
			_styleSymbols.Add("b", Symbols.Style_B);
			_styleSymbols.Add("i", Symbols.Style_I);
			_styleSymbols.Add("u", Symbols.Style_U);
			_styleSymbols.Add("font", Symbols.Style_Font);

		}



		private IReport _report;
		private Obmevel.HTML.Reader _htmlReader;

		private System.Net.WebClient _webClient;
		/// <summary>
		/// Images already loaded, keyed by resolved URL, so a repeated src is downloaded once and
		/// the same System.Drawing.Image object is shared.
		/// </summary>
		private System.Collections.Hashtable _images;

		/// <summary>
		/// Every style made by GetStyle, searched before a new one is created.
		/// </summary>
		private ObjectArray _styles;

		private BrushManager _brushManager;
		private FontManager _fontManager;

		/// <summary>
		/// _fontStates stacks name, size and color for nested font tags. _fontStyles stacks the
		/// bold, italic and underline flags across p, div, td and th blocks.
		/// </summary>
		private ObjectStack _fontStates;
		private ObjectStack _fontStyles;

		private string _fontName;
		private int _fontSize;
		private Color _fontColor;
		private FontStyle _fontStyle;

		/// <summary>
		/// HTML size 3, which _fontSizes maps to 12; relative font sizes are counted from it.
		/// </summary>
		private int _baseFontSize;

		private IStyle _style;
		private IHyperlink _hyperlink;

		public Reader() {
			_report = null;
			_htmlReader = null;

			_webClient = new WebClient();
			_images = new System.Collections.Hashtable();

			_styles = new ObjectArray();

			_brushManager = new BrushManager();
			_fontManager = new FontManager();

			_fontStates = new ObjectStack();
			_fontStyles = new ObjectStack();

			_baseFontSize = 3;

		}



		public IReport Report {
			get { return _report; }
			set { _report = value; }
		}



		/// <summary>
		/// Uses the encoding from preferences when one is set, otherwise the StreamReader default.
		/// Report must be assigned before any Read, since every overload reads preferences through
		/// it.
		/// </summary>
		public void Read(string fileName) {
			StreamReader r = null;
			if (_report.Preferences.HTML.Encoding != null) r = new StreamReader(fileName, _report.Preferences.HTML.Encoding); else r = new StreamReader(fileName);
			Read(r);
			r.Close();
		}

		public void Read(Stream stream) {
			StreamReader r = null;
			if (_report.Preferences.HTML.Encoding != null) r = new StreamReader(stream, _report.Preferences.HTML.Encoding); else r = new StreamReader(stream);
			Read(r);
			r.Close();
		}

		public void Read(TextReader reader) {

			ISection s = null;

			// Content joins the last existing section; a new section is made only when the report
			// has none.
			int n = _report.Sections.Size;

			if (n == 0) s = _report.AddSection();
			else s = _report.Sections[n - 1];

			_htmlReader = new Obmevel.HTML.Reader(reader);

			// Everything before an html start tag is skipped. After LoadHTML returns, scanning
			// continues, so a later html element adds to the same section. The loop ends when the
			// reader runs out of elements.
			while (true) {
				Element e = _htmlReader.Next();

				if (e == null) return;

				if (e.Type == ElementType.StartTag) {

					StartTag st = (StartTag)e;
					string n0 = st.Name.ToLower();
					if ("html".Equals(n0)) LoadHTML(s);

				}
			}

		}


		private void LoadHTML(ISection section) {

			// Resets the current font to Arial, size 3, black and regular before any body text, so
			// each html element starts from the same style.
			_fontName = "Arial";
			_fontSize = _baseFontSize;
			_fontColor = Color.Black;
			_fontStyle = FontStyle.Regular;

			_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_fontColor), null);
			_hyperlink = null;

			bool b = true;

			while (b) {

				Element e = _htmlReader.Next();

				if (e == null) return;

				switch (e.Type) {
					case ElementType.StartTag: {

						StartTag t = (StartTag)e;

						string n0 = t.Name.ToLower();

						int s;

						if (_htmlSymbols.Contains(n0)) {

							s = (int)_htmlSymbols[n0];

							switch (s) {
								case Symbols.HTMLHead: {
									LoadHead(section, t);
									break;
								}
								case Symbols.HTMLBody: {
									LoadBody(section, t);
									break;
								}
							}

						}

						break;
					}
					case ElementType.EndTag: {

						EndTag t = (EndTag)e;

						string n0 = t.Name.ToLower();

						if ("html".Equals(n0)) b = false;

						break;
					}
				}
			}


		}

		private void LoadHead(ISection section, StartTag startTag) {

			bool b = true;

			while (b) {

				Element e = _htmlReader.Next();

				if (e == null) return;

				switch (e.Type) {
					case ElementType.StartTag: {

						StartTag t = (StartTag)e;

						string n0 = t.Name.ToLower();

						// Takes base href only while the preference is empty, so a value already
						// set, or the first base tag, wins over later ones. A base tag without
						// href leaves the preference null.
						if ("base".Equals(n0) && _report.Preferences.HTML.Hyperlink.Base == null) {

							string h = Obmevel.HTML.Utils.GetAttribute(t, "href", null);
							_report.Preferences.HTML.Hyperlink.Base = h;

						}

						break;
					}
					case ElementType.EndTag: {

						EndTag t = (EndTag)e;

						string n0 = t.Name.ToLower();

						if ("head".Equals(n0)) b = false;

						break;
					}
				}
			}

		}

		private void LoadBody(ISection section, StartTag startTag) {

			// p is the text object receiving content and is created only when first needed. w
			// records that the last thing added was whitespace, so repeated Space elements give
			// one blank, and a Space before any text gives none.
			IText p = null;

			bool w = true;

			bool b = true;

			while (b) {

				Element e = _htmlReader.Next();

				if (e == null) return;

				switch (e.Type) {
					case ElementType.Content: {

						string c = ((Obmevel.HTML.Content)e).Text;

						if (c != null && c.Length > 0) {
							if (p == null) {
								p = section.AddText();
								_report.Preferences.HTML.TextPattern.Apply(p);
							}
							p.AddContent(c, _style, _hyperlink);
							w = false;
						}

						break;
					}
					case ElementType.Space: {

						if (!w) {
							if (p == null) {
								p = section.AddText();
								_report.Preferences.HTML.TextPattern.Apply(p);
							}
							p.AddContent(' ', _style, _hyperlink);
							w = true;
						}

						break;
					}
					case ElementType.StartTag: {

						StartTag t = (StartTag)e;

						string n0 = t.Name.ToLower();

						if (_bodySymbols.Contains(n0)) {

							int s = (int)_bodySymbols[n0];

							switch (s) {
								case Symbols.BodyBr: {
									if (p == null) {
										p = section.AddText();
										_report.Preferences.HTML.TextPattern.Apply(p);
									}
									// A line break stays in the same text object and counts as
									// whitespace, so a following Space adds nothing.
									p.AddContent("\r", _style, _hyperlink);
									w = true;
									break;
								}
								case Symbols.BodyP:
								case Symbols.BodyDiv:
								case Symbols.BodyTd:
								case Symbols.BodyTh: {
									// Block tags close any open link, push the style flags, and
									// set p to null so the next content starts a new text object.
									// th also adds bold.
									EndHyperlink();
									SaveFontStyle();
									if (s == Symbols.BodyTh) {
										_fontStyle |= FontStyle.Bold;
										_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
									}
									p = null;
									w = true;
									break;
								}
								case Symbols.BodyImg: {
									// Text after the image or list goes into a new text object.
									p = null;
									w = true;
									LoadImage(section.AddImage(), t);
									break;
								}
								case Symbols.BodyUl: {
									p = null;
									w = true;
									LoadList(section.AddList(), t, false);
									break;
								}
								case Symbols.BodyOl: {
									p = null;
									w = true;
									LoadList(section.AddList(), t, true);
									break;
								}
							}

						} else {
							// Tags outside the body table go to LoadStyle, which ignores names it
							// does not know.
							LoadStyle(n0, t, null);
						}

						break;
					}
					case ElementType.EndTag: {

						EndTag t = (EndTag)e;

						string n0 = t.Name.ToLower();

						if (_bodySymbols.Contains(n0)) {

							int s = (int)_bodySymbols[n0];

							switch (s) {
								case Symbols.BodyP:
								case Symbols.BodyDiv:
								case Symbols.BodyTd:
								case Symbols.BodyTh: {
									EndHyperlink();
									RestoreFontStyle();
									p = null;
									w = true;
									break;
								}
								// The end tags of ul and ol are consumed by LoadList, so only
								// block ends and body matter here.
								case Symbols.BodyBody: {
									b = false;
									break;
								}
							}

						} else {
							LoadStyle(n0, null, t);
						}

						break;
					}
				}
			}

		}

		private void LoadImage(IImage image, StartTag startTag) {

			string h = Obmevel.HTML.Utils.GetAttribute(startTag, "src", null);
			string u = _report.Preferences.HTML.Hyperlink.Resolve(h);

			// When Resolve gives null, or the download or decoding below fails, the method
			// returns, and the image added by the caller stays without a picture or size.
			if (u == null) return;

			Stream s;

			if (_images.Contains(u)) {

				image.InternalImage = (System.Drawing.Image)_images[u];

			} else {

				try {

					s = new MemoryStream(_webClient.DownloadData(u));
					image.InternalImage = System.Drawing.Image.FromStream(s);
					_images.Add(u, image.InternalImage);

				} catch {
					return;
				}

			}

			// A missing width or height is read as 0. A positive width clears the percentage and
			// fixes the width; a zero height lets the height follow the picture's ratio.
			float w = Obmevel.HTML.Utils.GetAttribute(startTag, "width", 0f);
			float v = Obmevel.HTML.Utils.GetAttribute(startTag, "height", 0f);

			image.Width = Converter.PixelsToPoints(w);
			image.Height = Converter.PixelsToPoints(v);

			if (image.Width > 0) {
				image.WidthPercentage = 0;
				image.WidthIsFixed = true;
			}

			if (image.Height == 0) {
				image.KeepRatio = true;
			}

		}

		private void LoadList(IList list, StartTag startTag, bool ordered) {

			// Ordered lists get decimal bullets and unordered ones black circles; spacing, indent
			// and interval are fixed values.
			if (ordered) {
				list.Bullets.Type = BulletType.Decimal;
			} else {
				list.Bullets.Type = BulletType.BlackCircle;
			}

			list.Spacings.Top = 5;
			list.Spacings.Bottom = 5;

			list.Bullets.Indent = 40;
			list.Bullets.OffsetX = 15;
			list.Bullets.OffsetY = 0;

			list.Interval = 5;

			// i0 is the current item and t is its text. Content that arrives while t is null is
			// dropped; this happens before the first li, or after a nested list inside the same
			// item.
			IItem i0 = null;
			IText t = null;

			bool w = true;

			bool r = true;

			while (r) {

				Element e = _htmlReader.Next();

				if (e == null) return;

				switch (e.Type) {
					case ElementType.Content: {
						if (t != null) {

							string c = ((Obmevel.HTML.Content)e).Text;

							if (c != null && c.Length > 0) {
								t.AddContent(c, _style, _hyperlink);
								w = false;
							}

						}
						break;
					}
					case ElementType.Space: {
						if (t != null && !w) {
							t.AddContent(' ', _style, _hyperlink);
							w = true;
						}
						break;
					}
					case ElementType.StartTag: {

						StartTag s = (StartTag)e;

						string n0 = s.Name.ToLower();

						if (_listSymbols.Contains(n0)) {

							int k = (int)_listSymbols[n0];

							switch (k) {
								case Symbols.List_Li: {
									i0 = list.AddItem();
									t = i0.AddText();
									t.Interval = 2f;
									w = true;
									break;
								}
								case Symbols.List_Ul: {
									t = null;
									w = true;
									// A nested list that appears before any li is not loaded. Its
									// li tags then become items of this list, and its closing tag
									// ends this call.
									if (i0 == null) break;
									LoadList(i0.AddList(), s, false);
									break;
								}
								case Symbols.List_Ol: {
									t = null;
									w = true;
									if (i0 == null) break;
									LoadList(i0.AddList(), s, true);
									break;
								}
							}

						} else {
							LoadStyle(n0, s, null);
						}

						break;
					}
					case ElementType.EndTag: {

						EndTag s = (EndTag)e;

						string n0 = s.Name.ToLower();

						if (_listSymbols.Contains(n0)) {

							int k = (int)_listSymbols[n0];

							switch (k) {
								// Either closing tag ends the list, whichever one opened it; a
								// closing li is ignored.
								case Symbols.List_Ul:
								case Symbols.List_Ol: {
									r = false;
									break;
								}
							}

						} else {
							LoadStyle(n0, null, s);
						}

						break;
					}
				}
			}


		}

		/// <summary>
		/// Bold, italic and underline are single flags, not counts, so a closing b inside nested b
		/// tags also clears bold for the outer one.
		/// </summary>
		private void LoadStyle(string name, StartTag startTag, EndTag endTag) {

			if (!_styleSymbols.Contains(name)) return;

			int s = (int)_styleSymbols[name];

			if (startTag != null) {

				switch (s) {
					case Symbols.Style_A: {
						// A link uses the hyperlink color from preferences, and GetFont applies
						// the underline preference while _hyperlink is set.
						_hyperlink = new Text.Hyperlink();
						string h = Obmevel.HTML.Utils.GetAttribute(startTag, "href", null);
						_hyperlink.HRef = _report.Preferences.HTML.Hyperlink.Resolve(h);
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_report.Preferences.HTML.Hyperlink.Color), null);
						break;
					}
					case Symbols.Style_B: {
						_fontStyle |= FontStyle.Bold;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_I: {
						_fontStyle |= FontStyle.Italic;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_U: {
						_fontStyle |= FontStyle.Underline;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_Font: {

						SaveFontState();

						_fontName = Obmevel.HTML.Utils.GetAttribute(startTag, "name", _fontName);
						// Symbol and System are replaced with Arial.
						if (_fontName.Equals("Symbol") || _fontName.Equals("System")) {
							_fontName = "Arial";
						}

						// A leading + or - is relative to base size 3: "+2" gives 5, mapped to 18,
						// and "-1" gives 2, mapped to 10. A plain number is absolute, so "9" is
						// clamped to 7 and gives 36. A value that does not parse leaves the size
						// unchanged, and "+" or "-" alone is ignored.
						string r = Obmevel.HTML.Utils.GetAttribute(startTag, "size", null);

						if (r != null && r.Length > 0) {

							try {
							switch (r[0]) {
								case '+': {
									if (r.Length > 1) {
										r = r.Substring(1, r.Length - 1);
										_fontSize = _baseFontSize + System.Convert.ToInt32(r);
									}
									break;
								}
								case '-': {
									if (r.Length > 1) {
										r = r.Substring(1, r.Length - 1);
										_fontSize = _baseFontSize - System.Convert.ToInt32(r);
									}
									break;
								}
								default: {
									_fontSize = System.Convert.ToInt32(r);
									break;
								}
							}
							} catch (FormatException) {
							} catch (OverflowException) {
							}

						}

						// Inside a link the color attribute is still stored, so it applies once
						// the link ends, but the link color is what is shown.
						_fontColor = Obmevel.HTML.Utils.GetAttribute(startTag, "color", _fontColor);

						if (_hyperlink != null) {
							_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_report.Preferences.HTML.Hyperlink.Color), null);
						} else {
							_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_fontColor), null);
						}

						break;
					}
				}

			}

			if (endTag != null) {

				switch (s) {
					case Symbols.Style_A: {
						EndHyperlink();
						break;
					}
					case Symbols.Style_B: {
						_fontStyle &= ~FontStyle.Bold;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_I: {
						_fontStyle &= ~FontStyle.Italic;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_U: {
						_fontStyle &= ~FontStyle.Underline;
						_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), _style.Brush, null);
						break;
					}
					case Symbols.Style_Font: {
						RestoreFontState();
						break;
					}
				}

			}

		}

		private void SaveFontState() {
			_fontStates.Push(new FontState(_fontName, _fontSize, _fontColor));
		}

		private void RestoreFontState() {

			// A closing font tag with no saved state is ignored.
			if (_fontStates.Size > 0) {

				FontState state = (FontState)_fontStates.Pop();

				_fontName = state.Name;
				_fontSize = (int)state.Size;
				_fontColor = state.Color;

				if (_hyperlink != null) {
					_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_report.Preferences.HTML.Hyperlink.Color), null);
				} else {
					_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_fontColor), null);
				}

			}

		}

		private void SaveFontStyle() {
			_fontStyles.Push(_fontStyle);
		}

		/// <summary>
		/// With nothing saved, the flags fall back to regular.
		/// </summary>
		private void RestoreFontStyle() {
			if (_fontStyles.Size > 0) {
				_fontStyle = (FontStyle)_fontStyles.Pop();
			} else {
				_fontStyle = FontStyle.Regular;
			}
		}

		/// <summary>
		/// Rebuilds the style with the stored font color only when a link was open; this drops the
		/// link color and the link underline rule.
		/// </summary>
		private void EndHyperlink() {

			if (_hyperlink != null) {
				_hyperlink = null;
				_style = GetStyle(GetFont(_fontName, _fontSize, _fontStyle), GetBrush(_fontColor), null);
			}

		}


		/// <summary>
		/// Compares font, brush and pen by reference, so a style is reused when the managers return
		/// the same objects for equal arguments. The search is linear over all styles made so far.
		/// </summary>
		private IStyle GetStyle(Font font, Brush brush, Pen pen) {

			IStyle s = null;

			for (int k = 0, n = _styles.Size; k < n; k++) {
				s = (IStyle)_styles[k];
				if (s.Font == font && s.Brush == brush && s.Pen == pen) {
					return s;
				}
			}

			s = new Style.Style(font, brush, pen);
			_styles.Add(s);

			return s;
		}

		private Brush GetBrush(Color color) {
			return _brushManager.GetBrush(color);
		}

		private Font GetFont(string fontName, int fontSize, FontStyle fontStyle) {

			// Inside a link the underline flag follows the preference, whatever u tags have set.
			if (_hyperlink != null) {
				if (_report.Preferences.HTML.Hyperlink.Underline) {
					fontStyle |= FontStyle.Underline;
				} else {
					fontStyle &= ~FontStyle.Underline;
				}
			}

			// Out-of-range sizes are clamped: 10 becomes 7 and maps to 36, and -2 becomes 0 and
			// maps to 6.
			if (fontSize < 0) fontSize = 0;
			if (fontSize > 7) fontSize = 7;

			fontSize = _fontSizes[fontSize];

			return _fontManager.GetFont(fontName, fontSize, fontStyle);
		}

	}

}
