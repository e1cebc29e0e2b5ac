/*
 * Lays out and draws a block of report text: positioned frames (single characters and images) plus
 * a list of lines made of units (words, mixed-style words, separators, leaders, inline images).
 * Draw paints frames first, then makes two passes over the lines: the first fills highlight
 * rectangles and the second draws glyphs, spacing, fills, images, line numbers and hyperlink areas
 * over them. Lines can be moved out of memory: Attach serializes them into a FileBuffer and drops
 * the list, GetLines reads a fresh copy back on demand, and Detach brings them back into memory.
 * SaveLine and LoadLine store styles and hyperlinks as indexes into the report's shared lists and
 * images as indexes into a per-composition collection, so both must write and read fields in
 * exactly the same order.
 */
using System;

using Obmevel.Graphics;
using Obmevel.Utils;

using Obmevel.Report.Text;
using Obmevel.Report.Text.Blocks;

namespace Obmevel.Report.Projection.Text {
	/// <summary>
	/// A Composition that overrides Empty and Draw and adds the line storage and restore logic used
	/// while the text is attached to a file buffer.
	/// </summary>
	class TextComposition : Composition {

		/// <summary>
		/// Source text; supplies indents, line interval, line numbering, the owning report and the
		/// RTL flag.
		/// </summary>
		private Obmevel.Report.Text.Text _text = null;
		/// <summary>
		/// In-memory lines; null while attached, so other code reads lines through GetLines rather
		/// than this field.
		/// </summary>
		private LineCollection _lines = null;
		private FrameCollection _frames;
		/// <summary>
		/// Shifts printed line numbers: with numbering.First 1 and this set to 10, the third line
		/// (iCounter 2) prints 13.
		/// </summary>
		private int _firstLineIndex = 0;
		/// <summary>
		/// Vertical shift added to the start position of both the frames and the lines.
		/// </summary>
		private float _offsetY = 0.0F;

		/// <summary>
		/// Cached line count, needed by Empty because _lines is null while attached.
		/// </summary>
		private int _linesCount = 0;
		/// <summary>
		/// Images of the attached lines, kept as objects because the buffer only stores their
		/// positions in this collection.
		/// </summary>
		private ImageCollection _images = null;
		/// <summary>
		/// Non-null means attached; it locates the block that Attach wrote so GetLines can read it
		/// back.
		/// </summary>
		private FileBuffer.IMarker _marker = null;

		/// <summary>
		/// Starts detached (no marker) with empty line and frame lists.
		/// </summary>
		public TextComposition(Obmevel.Report.Text.Text text) {
			_text = text;
			_lines = new LineCollection();
			_frames = new FrameCollection();
		}

		public int FirstLineIndex {
			get { return _firstLineIndex; }
			set { _firstLineIndex = value; }
		}

		public float OffsetY {
			get { return _offsetY; }
			set { _offsetY = value; }
		}

		public bool ivblnRTL {
			get { return _text.ivblnRTL;}
        }

		public LineCollection Lines {
			// While attached, each read builds a new collection from the buffer, so edits to the
			// returned lines are not saved back and every read repeats the I/O.
			get { return GetLines(); }
		}

		public FrameCollection Frames {
			get { return _frames; }
		}

		public override bool Empty {
			get {
				// When detached the count is refreshed from the live list; when attached _lines is
				// null and the count saved by Attach is kept.
				if (_marker == null)
					_linesCount = _lines.Count;

				// Empty either when forced through the setter or when there are no lines and no
				// frames.
				if (_empty || (_linesCount == 0 && _frames.Count == 0))
					return true;
				else
					return false;
			}
			set { _empty = value; }
		}
	

		/***************************************************************************/
		// Отрисовать контейнер.
		// graphics - объект, в котором будет происходить отрисовка.
		public override void Draw(IGraphics graphics) {
			// A zero or negative size draws nothing; returning before SaveState means no
			// RestoreState is owed.
			if (_width <= 0 || _height <= 0)
				return;

			// Установить графические параметры (сохранить предыдущее состояние).
			graphics.SaveState();

			//Get absolute coordinates.
			Point position = ClientToView(0, 0);
			float absX1 = position.X;
			float absY1 = position.Y;

			// Установить клиппинг.
			ClipBounds(graphics, absX1, absY1, _width, _height, _borders);

			// Отрисовать фон.
			DrawBackground(graphics, absX1, absY1, _width, _height, _background);

			// Вывести кадры.
			Hyperlink hyperlink = null;
			Style demoStyle = null;

			// Frames are positioned from the scene origin plus _offsetY; character frames take no
			// X of their own, only their indents and the text's left indent.
			float xFrame = absX1 + _scene.Left;
			float yFrame = absY1 + _scene.Top + _offsetY;

			// hyperlink holds the link object currently open; a new link is started only when a
			// frame's link differs by reference, and the old one is ended first.
			foreach (Frame frame in _frames) {
				if (hyperlink != frame.Hyperlink) {
					hyperlink = frame.Hyperlink;
					if (graphics.HyperlinkStarted)  graphics.EndHyperlink();
					if (hyperlink != null) {
						// A leading '#' marks a local reference, resolved to a page position;
						// anything else is passed through as an external reference.
						if (hyperlink.Reference[0] == '#') {
							// Local reference.
							string uri = hyperlink.Reference.Substring(1);

							// Как составное предопределенное имя.
							if (uri.StartsWith("Page:")) {
								// After the "Page:" prefix, tokens are page, page,y or page,x,y.
								// For "#Page:3,10,20" the call is StartHyperlink(2,
								// ToPoints("10"), ToPoints("20")); the 1-based page becomes
								// 0-based, and any other token count leaves page 1, giving index
								// 0.
								string[] tokens = Converter.Split(uri.Substring(5));
								// [page[,x[,y]]]
								int page = 1;
								float x = 0.0F;
								float y = 0.0F;

								switch (tokens.Length) {
									case 1:
										page = Converter.ToInt(tokens[0]);
										break;
									case 2:
										page = Converter.ToInt(tokens[0]);
										y = Converter.ToPoints(tokens[1]);
										break;
									case 3:
										page = Converter.ToInt(tokens[0]);
										x = Converter.ToPoints(tokens[1]);
										y = Converter.ToPoints(tokens[2]);
									break;
								}
								graphics.StartHyperlink(page - 1, x, y);
							} else {
								// Other local names are looked up as report targets; an unknown
								// name starts no link, but hyperlink is still set, so later frames
								// with the same link do not retry the lookup.
								Targets.Target target = _text.Report.GetTarget(uri);
								if (target != null)
									graphics.StartHyperlink(target.Destination.Page.AbsoluteIndex, target.Destination.X, target.Destination.Y);
							}
						} else {
							// Global reference.
							graphics.StartHyperlink(hyperlink.Reference);
						}
					}
				}

				// Any frame that is not a character frame is handled as an image frame in the else
				// branch.
				if (frame.Type == FrameType.Char) {
					CharFrame cf = (CharFrame)frame;

					float x = xFrame + cf.Indents.Left + _text.Indents.Left;
					float y = yFrame + cf.Indents.Top;
					float width = cf.Width - cf.Indents.Left - cf.Indents.Right;
					float height = cf.Height - cf.Indents.Top - cf.Indents.Bottom;

					// Изменить стиль на запрошенный.
					if (demoStyle != cf.Style) {
						// Font, brush and spacing are switched only when the style object changes,
						// so a run of frames in one style sets them once.
						demoStyle = cf.Style;
						graphics.Font = demoStyle.GetFont();
						graphics.Brush = demoStyle.Brush;
						graphics.CharSpacing = demoStyle.CharSpacing;
					}

					// Подсветка.
					if (demoStyle.Highlight != null) {
						// The highlight needs its own brush; the text brush is restored straight
						// after so the glyph is drawn in the style's colour.
						graphics.Brush = demoStyle.Highlight;
						graphics.FillRectangle(x, y, width, height);
						graphics.Brush = demoStyle.Brush;
					}

					graphics.DrawString(x, y, cf.Value.ToString());
				} else {
					ImageFrame imageFrame = (ImageFrame)frame;

					float x = xFrame + imageFrame.Indents.Left;
					float y = yFrame + imageFrame.Y + imageFrame.Indents.Top;
					float width = imageFrame.Width - imageFrame.Indents.Left - imageFrame.Indents.Right;
					float height = imageFrame.Height - imageFrame.Indents.Top - imageFrame.Indents.Bottom;

					// Left-aligned frames sit after the text's left indent; others are pushed
					// right, e.g. scene width 400, frame width 100, right indent 20 adds 280 to x.
					if (imageFrame.Alignment == FrameAlignment.Left)
						x += _text.Indents.Left;
					else
						x += _scene.Width - imageFrame.Width - _text.Indents.Right;

					graphics.DrawImage(imageFrame.Value, x, y, width, height);

					// Registers the image rectangle as clickable only while a link is open.
					if (graphics.HyperlinkStarted)
						graphics.HyperlinkArea(x, y, width, height);
				}
			}
			// Вывести строки.
			float xPos = absX1 + _scene.Left;
			float yPos = absY1 + _scene.Top + _offsetY;

			// Fetched once and used by both passes; while attached this avoids reading the buffer
			// twice.
			LineCollection lines = GetLines();
			int iCounter = 0;
			// Lets the line interval be added between lines but not after the last one.
			int lastLine = lines.Count - 1;
			foreach (Line line in lines) {
				// Вывод строки.
				float ascent = line.Ascent;
				xPos += line.Indent;
				int count = 0;

				foreach (Unit unit in line.Units) {
					switch (unit.Type) {
						case UnitType.Word: {
							Word word = (Word)unit;
								if (word.Style.Highlight != null) {
									float wordX = xPos;
									// Baseline is the line top plus the line ascent; a unit's top
									// is the baseline minus its own ascent, e.g. line ascent 12
									// and word ascent 9 put the word 3 below the line top.
									float wordY = yPos + ascent;

									graphics.Brush = word.Style.Highlight;
									// ExtraWidth is included so the highlight also covers the
									// added gap after the word.
									graphics.FillRectangle(wordX, wordY - word.Ascent, word.Width + word.ExtraWidth, word.Height);
								}
								break;
							}
						case UnitType.MixedWord: {
								MixedWord mixedWord = (MixedWord)unit;
								float wordX = xPos;
								float wordY = yPos + ascent;
								// bricksLeft reaches 0 on the last brick, and only that brick's
								// highlight is widened by the word's ExtraWidth.
								int bricksLeft = mixedWord.Bricks.Count;
								foreach (MixedWord.Brick brick in mixedWord.Bricks) {
									bricksLeft--;
									if (brick.Style.Highlight != null) {
										graphics.Brush = brick.Style.Highlight;
										if (bricksLeft == 0)
											graphics.FillRectangle(wordX, wordY - mixedWord.Ascent, brick.Width + mixedWord.ExtraWidth, mixedWord.Height);
										else
											graphics.FillRectangle(wordX, wordY - mixedWord.Ascent, brick.Width, mixedWord.Height);
									}
									wordX += brick.Width;
								}
								break;
							}
						case UnitType.Separator: {
								Separator separator = (Separator)unit;
								// Separators at unit index ActiveCount or beyond get no highlight.
								if (count < line.ActiveCount) {
									if (separator.Style.Highlight != null) {
										float wordX = xPos;
										float wordY = yPos + ascent - separator.Ascent;

										graphics.Brush = separator.Style.Highlight;
										graphics.FillRectangle(wordX, wordY, separator.Width + separator.ExtraWidth, separator.Height);
									}
								}
								break;
							}
						case UnitType.Leader: {
								Leader leader = (Leader)unit;
								if (leader.Width > 0) {
									if (leader.Style.Highlight != null) {
										float wordX = xPos;
										float wordY = yPos + ascent - leader.Ascent;

										graphics.Brush = leader.Style.Highlight;
										graphics.FillRectangle(wordX, wordY, leader.Width, leader.Height);
									}
								}
								break;
							}
					}
					// Следующее положение.
					xPos += unit.Width;
					xPos += unit.ExtraWidth;
					count++;
				}
				// Next line starts back at the scene's left edge, one line height (plus interval
				// unless last) lower.
				xPos = absX1 + _scene.Left;
				yPos += line.Height;
				if (iCounter < lastLine)
					yPos += _text.Interval;

				iCounter++;
			}

			// Вывод строки.
			demoStyle = null;
			xPos = absX1 + _scene.Left;
			yPos = absY1 + _scene.Top + _offsetY;

			iCounter = 0;
			foreach (Line line in lines) {
				// Вывод строки.
				float ascent = line.Ascent;

				// Нумерация строк.
				LineNumbering numbering = _text.LineNumbering;
				// Any open link is ended before a line number is drawn so the number is not part
				// of it; resetting hyperlink makes the next unit restart its link.
				if (numbering != null) {
					// Вывод до отступа.
					if (graphics.HyperlinkStarted) {
						graphics.EndHyperlink();
						hyperlink = null;
					}

					// Изменить стиль на запрошенный.
					if (demoStyle != numbering.Style) {
						demoStyle = numbering.Style;
						graphics.Brush = demoStyle.Brush;
						graphics.CharSpacing = demoStyle.CharSpacing;
					}
					graphics.Font = demoStyle.Font;

					// Number is placed left of the padding, in the margin, and moved further left
					// by half the left border pen width; its baseline matches the line baseline
					// plus OffsetY.
					float wordX = xPos + numbering.OffsetX - _paddings.Left;
					float wordY = yPos + ascent - graphics.FontMetrics.Ascent + numbering.OffsetY;

					if (_borders.Left.Pen != null)
						wordX -= _borders.Left.Pen.Width / 2;

					// Example: First 1, _firstLineIndex 0, fifth line (iCounter 4) prints "5".
					int number = numbering.First + iCounter + _firstLineIndex;
					graphics.DrawString(wordX, wordY, number.ToString());

					graphics.Font = demoStyle.GetFont();
				}

				// Вывод до отступа.
				xPos += line.Indent;
				// ii is the unit index compared with line.ActiveCount to skip trailing units when
				// drawing spacing and link areas.
				int ii = 0;

				foreach (Unit unit in line.Units) {
					// Same link switching and "#Page:" parsing as the frame loop, applied per
					// unit.
					if (hyperlink != unit.Hyperlink) {
						hyperlink = unit.Hyperlink;
						if (graphics.HyperlinkStarted) graphics.EndHyperlink();
						if (hyperlink != null) {
							if (hyperlink.Reference[0] == '#') {
								// Local reference.
								string uri = hyperlink.Reference.Substring(1);

								// Как составное предопределенное имя.
								if (uri.StartsWith("Page:")) {
									string[] tokens = Converter.Split(uri.Substring(5));
									// [page[,x[,y]]]
									int page = 1;
									float x = 0.0F;
									float y = 0.0F;

									switch (tokens.Length) {
										case 1:
											page = Converter.ToInt(tokens[0]);
											break;
										case 2:
											page = Converter.ToInt(tokens[0]);
											y = Converter.ToPoints(tokens[1]);
											break;
										case 3:
											page = Converter.ToInt(tokens[0]);
											x = Converter.ToPoints(tokens[1]);
											y = Converter.ToPoints(tokens[2]);
											break;
									}
									graphics.StartHyperlink(page - 1, x, y);
								} else {
									Targets.Target target = _text.Report.GetTarget(uri);
									if (target != null)
										graphics.StartHyperlink(target.Destination.Page.AbsoluteIndex, target.Destination.X, target.Destination.Y);
								}
							} else {
								// Global reference.
								graphics.StartHyperlink(hyperlink.Reference);
							}
						}
					}

					// Изменить стиль на запрошенный.
					if (demoStyle != unit.Style) {
						// Style switch as in the frame loop; bricks of a mixed word may switch it
						// again below.
						demoStyle = unit.Style;
						graphics.Font = demoStyle.GetFont();
						graphics.Brush = demoStyle.Brush;
						graphics.CharSpacing = demoStyle.CharSpacing;
					}

					switch (unit.Type) {
						case UnitType.Word: {
								Word word = (Word)unit;
								float wordX = xPos;
								float wordY = yPos + ascent;

								// Drawn at yPos + line ascent − word ascent, the same top edge
								// used by the highlight pass.
								graphics.DrawString(wordX, wordY - word.Ascent, word.Text.ToString());

								// Justification gap is drawn as spacing right after the word, and
								// added to the link area only for units before ActiveCount.
								if (word.ExtraWidth > 0.0F) {
									// Вывод пробелов между юнитами.
									wordX += word.Width;
									wordY -= word.Ascent;
									graphics.TextPosition = new Point(wordX, wordY);
									graphics.DrawSpacing(word.ExtraWidth);

									// Feed a new Hyperlink area if it is continued.
									if (graphics.HyperlinkStarted) {
										if (ii < line.ActiveCount)
											graphics.HyperlinkArea(wordX, wordY, word.ExtraWidth, word.Height);
									}
								}
								break;
							}
						case UnitType.MixedWord: {
								MixedWord mixedWord = (MixedWord)unit;
								float wordX = xPos;
								float wordY = yPos + ascent;
								int bricksLeft = mixedWord.Bricks.Count;
								// Each brick may carry its own link and style, so both are checked
								// per brick rather than once per unit.
								foreach (MixedWord.Brick brick in mixedWord.Bricks) {
									bricksLeft--;
									if (hyperlink != brick.Hyperlink) {
										hyperlink = brick.Hyperlink;
										if (graphics.HyperlinkStarted) graphics.EndHyperlink();
										if (hyperlink != null) {
											if (hyperlink.Reference[0] == '#') {
												// Local reference.
												string uri = hyperlink.Reference.Substring(1);

												// Как составное предопределенное имя.
												if (uri.StartsWith("Page:")) {
													string[] tokens = Converter.Split(uri.Substring(5));
													// [page[,x[,y]]]
													int page = 1;
													float x = 0.0F;
													float y = 0.0F;

													switch (tokens.Length) {
														case 1:
															page = Converter.ToInt(tokens[0]);
															break;
														case 2:
															page = Converter.ToInt(tokens[0]);
															y = Converter.ToPoints(tokens[1]);
															break;
														case 3:
															page = Converter.ToInt(tokens[0]);
															x = Converter.ToPoints(tokens[1]);
															y = Converter.ToPoints(tokens[2]);
															break;
													}
													graphics.StartHyperlink(page - 1, x, y);
												} else {
													Targets.Target target = _text.Report.GetTarget(uri);
													if (target != null)
														graphics.StartHyperlink(target.Destination.Page.AbsoluteIndex, target.Destination.X, target.Destination.Y);
												}
											} else {
												// Global reference.
												graphics.StartHyperlink(hyperlink.Reference);
											}
										}
									}
									// Изменить стиль на запрошенный.
									if (demoStyle != brick.Style) {
										demoStyle = brick.Style;
										graphics.Font = demoStyle.GetFont();
										graphics.Brush = demoStyle.Brush;
										graphics.CharSpacing = demoStyle.CharSpacing;
									}

									graphics.DrawString(wordX, wordY - brick.Ascent, brick.Text.ToString());

									wordX += brick.Width;

									// ExtraWidth belongs to the whole word, so its spacing is
									// drawn once, after the last brick.
									if (bricksLeft == 0 && mixedWord.ExtraWidth > 0.0F) {
										// Вывод пробелов между юнитами.
										wordY -= brick.Ascent;
										graphics.TextPosition = new Point(wordX, wordY);
										graphics.DrawSpacing(mixedWord.ExtraWidth);

										// Feed a new Hyperlink area if it is continued.
										if (graphics.HyperlinkStarted) {
											if (ii < line.ActiveCount)
												graphics.HyperlinkArea(wordX, wordY, mixedWord.ExtraWidth, brick.Height);
										}
									}
								}
								break;
							}
						case UnitType.Separator: {
								Separator separator = (Separator)unit;

								// Tab separators draw a leader fill across their width; other
								// separators draw plain spacing.
								if (separator.Type == SeparatorType.Tab) {
									// В составе Tab - Заполнитель.
									TabSeparator tabSeparator = (TabSeparator)separator;
									if (tabSeparator.Width > 0.0F) {
										// Вывод заполнителя.
										CharBuffer buf = new CharBuffer();
										char fillChar = ' ';
										// Formats other than Dots, Dashes and Lines keep the space
										// character as the fill.
										switch (tabSeparator.Leader) {
											case LeaderFormat.Dots: {
													fillChar = '.';
													break;
												}
											case LeaderFormat.Dashes: {
													fillChar = '-';
													break;
												}
											case LeaderFormat.Lines: {
													fillChar = '_';
													break;
												}
										}
										// Counts how many fill characters fit. Tab width 25, char
										// width 6: iWidth goes 6, 12, 18, 24 adding 4 chars, then
										// 30 stops the loop; spacing 25 − 30 + 6 = 1 is drawn
										// first, so the 24 points of fill end flush with the tab
										// stop.
										float charWidth = graphics.CharWidth(fillChar);
										float iWidth = charWidth;
										while (iWidth <= tabSeparator.Width) {
											buf.Add(fillChar);
											iWidth += charWidth;
										}
										float wordX = xPos;
										float wordY = yPos + ascent - tabSeparator.Ascent;
										graphics.TextPosition = new Point(wordX, wordY);
										graphics.DrawSpacing(tabSeparator.Width - iWidth + charWidth);
										graphics.DrawString(buf.ToString());
									}
								} else {
									// В составе SpaceSeparator, EOLSeparator - Разделитель (Пробел).
									if (ii < line.ActiveCount) {
										float wordX = xPos;
										float wordY = yPos + ascent - separator.Ascent;
										graphics.TextPosition = new Point(wordX, wordY);
										graphics.DrawSpacing(separator.Width + separator.ExtraWidth);

										// Feed a new Hyperlink area if it is continued.
										if (graphics.HyperlinkStarted)
											graphics.HyperlinkArea(wordX, wordY, separator.Width + separator.ExtraWidth, separator.Height);
									}
								}
								break;
							}
						case UnitType.Image: {
								Obmevel.Report.Text.Blocks.Image image = (Obmevel.Report.Text.Blocks.Image)unit;

								float x = xPos + image.Indents.Left;
								// Inline image top is offset by the image's own ascent plus its
								// top indent from the line top.
								float y = yPos + image.Ascent + image.Indents.Top;
								float width = image.Width - image.Indents.Left - image.Indents.Right;
								float height = image.Height - image.Indents.Top - image.Indents.Bottom;

								graphics.DrawImage(image.Value, x, y, width, height);

								if (graphics.HyperlinkStarted)
									graphics.HyperlinkArea(x, y, width, height);

								break;
							}
						case UnitType.Leader: {
								Leader leader = (Leader)unit;
								// Leader uses its stored fill character and width with the same
								// fit count as tabs, but is drawn from xPos with no leading
								// spacing.
								if (leader.Width > 0) {
									CharBuffer buf = new CharBuffer();
									char fillChar = leader.Char;
									float charWidth = leader.CharWidth;
									float iWidth = charWidth;
									while (iWidth <= leader.Width) {
										buf.Add(fillChar);
										iWidth += charWidth;
									}
									float wordX = xPos;
									float wordY = yPos + ascent - leader.Ascent;
									graphics.DrawString(wordX, wordY, buf.ToString());
								}
								break;
							}
					}

					// Следующее положение.
					xPos += unit.Width;
					xPos += unit.ExtraWidth;
					ii++;
				}
				// Advances exactly as in the highlight pass so both passes stay aligned.
				xPos = absX1 + _scene.Left;
				yPos += line.Height;
				if (iCounter < lastLine)
					yPos += _text.Interval;

				iCounter++;
			}

			// Closes a link still open after the last unit.
			if (graphics.HyperlinkStarted) graphics.EndHyperlink();

			// Вывести рамки.
			DrawBorders(graphics, absX1, absY1, _width, _height, _borders);

			// Восстановить графические параметры (в предыдущее состояние).
			graphics.RestoreState();

		}


		/***************************************************************************/
		// Прицепить.
		//
		public void Attach(FileBuffer fb) {
			// Only the first call writes; repeated calls do nothing until Detach clears the
			// marker.
			if (_marker == null) {
				FileBuffer.IWriter writer = fb.GetWriter();

				// Images are kept in memory; the buffer stores only each image's position in this
				// collection.
				_images = new ImageCollection();
				_linesCount = _lines.Count;
				// Line count comes first; GetLines reads it back as lc.
				writer.WriteInt(_linesCount);

				foreach (Line line in _lines)
					SaveLine(_text.Report, line, _images, writer);

				// From here on lines are read through the marker, and Empty uses _linesCount.
				_lines = null;
				_marker = writer.Close();
			}
		}

		/***************************************************************************/
		// Открепить.
		//
		public void Detach() {
			// When attached, lines are read back into memory; when not attached, GetLines returns
			// _lines unchanged.
			_lines = GetLines();
			_images = null;
			_marker = null;
		}

		private LineCollection GetLines() {
			if (_marker != null) {
				// Each call reads from the start of the written block and builds new Line objects,
				// though image units are the same objects held in _images.
				FileBuffer.IReader reader = _marker.FileBuffer.GetReader(_marker);
				LineCollection lines = new LineCollection();

				int lc = reader.ReadInt();
				for (int i = 0; i < lc; i++) {
					Line line = new Line();
					LoadLine(_text.Report, line, _images, reader);
					lines.Add(line);
				}
				return lines;

			} else {
				return _lines;
			}
		}

		/***************************************************************************/
		private static void SaveLine(Report report, Line line, ImageCollection images, FileBuffer.IWriter writer) {
			// Строка.
			writer.WriteFloat(line.Width);
			// Line header order (Width before this, then Height, Ascent, Indent, Wrapped,
			// ActiveWidth, ActiveCount, LastTabIndex) must match LoadLine.
			writer.WriteFloat(line.Height);
			writer.WriteFloat(line.Ascent);
			writer.WriteFloat(line.Indent);
			writer.WriteBoolean(line.Wrapped);
			writer.WriteFloat(line.ActiveWidth);
			writer.WriteInt(line.ActiveCount);
			writer.WriteInt(line.LastTabIndex);

			// Per unit: type, style flag and index, link flag and index, type-specific data, then
			// the four common size values.
			writer.WriteInt(line.Units.Count);
			foreach (Unit unit in line.Units) {
				writer.WriteInt((int)unit.Type);

				// Стиль.
				if (unit.Style != null) {
					writer.WriteBoolean(true);
					// A style seen for the first time gets the next index, the current count, and
					// is appended to Styles so the index equals its list position, e.g. with two
					// styles stored the new one gets 2; LoadLine indexes Styles directly.
					if (report.StyleIndexes.ContainsKey(unit.Style)) {
						writer.WriteInt(report.StyleIndexes[unit.Style]);
					} else {
						int style_index = report.StyleIndexes.Count;
						report.StyleIndexes.Add(unit.Style, style_index);
						report.Styles.Add(unit.Style);
						writer.WriteInt(style_index);
					}
				} else {
					writer.WriteBoolean(false);
				}

				// Гиперссылка.
				if (unit.Hyperlink != null) {
					writer.WriteBoolean(true);
					// Hyperlinks are numbered the same way, keeping HyperlinkIndexes and
					// Hyperlinks in step.
					if (report.HyperlinkIndexes.ContainsKey(unit.Hyperlink)) {
						writer.WriteInt(report.HyperlinkIndexes[unit.Hyperlink]);
					} else {
						int hyperlink_index = report.HyperlinkIndexes.Count;
						report.HyperlinkIndexes.Add(unit.Hyperlink, hyperlink_index);
						report.Hyperlinks.Add(unit.Hyperlink);
						writer.WriteInt(hyperlink_index);
					}
				} else {
					writer.WriteBoolean(false);
				}

				switch (unit.Type) {
					case UnitType.Word: {
							Word word = (Word)unit;
							// Character count, then the characters.
							writer.WriteInt(word.Text.Count);
							foreach (Char chr in word.Text) {
								writer.WriteChar(chr);
							}
							break;
						}
					case UnitType.MixedWord: {
							MixedWord mixedWord = (MixedWord)unit;
							// Bricks carry their own style, link, metrics and characters; the
							// word's full text is not written but rebuilt from the bricks on load.
							writer.WriteInt(mixedWord.Bricks.Count);
							foreach (MixedWord.Brick brick in mixedWord.Bricks) {
								// Стиль.
								if (brick.Style != null) {
									writer.WriteBoolean(true);
									if (report.StyleIndexes.ContainsKey(brick.Style)) {
										writer.WriteInt(report.StyleIndexes[brick.Style]);
									} else {
										int style_index = report.StyleIndexes.Count;
										report.StyleIndexes.Add(brick.Style, style_index);
										report.Styles.Add(brick.Style);
										writer.WriteInt(style_index);
									}
								} else {
									writer.WriteBoolean(false);
								}

								// Гиперссылка.
								if (brick.Hyperlink != null) {
									writer.WriteBoolean(true);
									if (report.HyperlinkIndexes.ContainsKey(brick.Hyperlink)) {
										writer.WriteInt(report.HyperlinkIndexes[brick.Hyperlink]);
									} else {
										int hyperlink_index = report.HyperlinkIndexes.Count;
										report.HyperlinkIndexes.Add(brick.Hyperlink, hyperlink_index);
										report.Hyperlinks.Add(brick.Hyperlink);
										writer.WriteInt(hyperlink_index);
									}
								} else {
									writer.WriteBoolean(false);
								}

								writer.WriteFloat(brick.Width);
								writer.WriteFloat(brick.Height);
								writer.WriteFloat(brick.Ascent);
								writer.WriteInt(brick.Text.Count);
								foreach (Char chr in brick.Text) {
									writer.WriteChar(chr);
								}
							}
							break;
						}
					case UnitType.Separator: {
							Separator separator = (Separator)unit;
							SeparatorType type = separator.Type;
							// Separator subtype is written; only tabs add their leader format.
							writer.WriteInt((int)type);
							if (type == SeparatorType.Tab) {
								TabSeparator tab = (TabSeparator)separator;
								writer.WriteInt((int)tab.Leader);
							}
							break;
						}
					case UnitType.Leader: {
							Leader leader = (Leader)unit;
							// Leader writes its fill character, character width and fixed width;
							// its total width goes in the common sizes below.
							writer.WriteChar(leader.Char);
							writer.WriteFloat(leader.CharWidth);
							writer.WriteFloat(leader.FixedWidth);
							break;
						}
					case UnitType.Image: {
							Obmevel.Report.Text.Blocks.Image image = (Obmevel.Report.Text.Blocks.Image)unit;
							// The stored index is the image's position, taken before it is
							// appended.
							writer.WriteInt(images.Count);
							images.Add(image);
							break;
						}
			}

				// Размер юнита.
				writer.WriteFloat(unit.Width);
				writer.WriteFloat(unit.Height);
				writer.WriteFloat(unit.Ascent);
				writer.WriteFloat(unit.ExtraWidth);
			}
		}

		/***************************************************************************/
		private static void LoadLine(Report report, Line line, ImageCollection images, FileBuffer.IReader reader) {
			// Reads fields in exactly the order SaveLine wrote them; any change to one must be
			// mirrored in the other.
			line.Width = reader.ReadFloat();
			line.Height = reader.ReadFloat();
			line.Ascent = reader.ReadFloat();
			line.Indent = reader.ReadFloat();
			line.Wrapped = reader.ReadBoolean();
			line.ActiveWidth = reader.ReadFloat();
			line.ActiveCount = reader.ReadInt();
			line.LastTabIndex = reader.ReadInt();

			int uc = reader.ReadInt();
			for (int i = 0; i < uc; i++) {
                UnitType type = (UnitType)reader.ReadInt();

				Unit unit = null;
				Style style = null;
				Hyperlink hyperlink = null;

				// Загрузить стиль.
				if (reader.ReadBoolean()) {
					// Indexes refer to the report's Styles list, so loading must use the same
					// report that saved; GetLines passes _text.Report as Attach does.
					style = report.Styles[reader.ReadInt()];
				}
				// Загрузить гиперссылку.
				if (reader.ReadBoolean()) {
					hyperlink = report.Hyperlinks[reader.ReadInt()];
				}
				switch (type) {
					case UnitType.Word: {
							Word word = new Word(style, hyperlink);
							int cc = reader.ReadInt();
							for (int c = 0; c < cc; c++) {
								word.Text.Add(reader.ReadChar());
							}
							unit = word;
							break;
						}
					case UnitType.MixedWord: {
							MixedWord mixedWord = new MixedWord(style, hyperlink);
							int bc = reader.ReadInt();
							for (int b = 0; b < bc; b++) {
								// Reset per brick so a brick without a style or link does not
								// inherit the previous one; the unit's own values were already
								// given to MixedWord.
								style = null;
								hyperlink = null;
								// Загрузить стиль.
								if (reader.ReadBoolean()) {
									style = report.Styles[reader.ReadInt()];
								}
								// Загрузить гиперссылку.
								if (reader.ReadBoolean()) {
									hyperlink = report.Hyperlinks[reader.ReadInt()];
								}
								MixedWord.Brick brick = new MixedWord.Brick(style, hyperlink);
								brick.Width = reader.ReadFloat();
								brick.Height = reader.ReadFloat();
								brick.Ascent = reader.ReadFloat();
								int cc = reader.ReadInt();
								for (int c = 0; c < cc; c++) {
									char chr = reader.ReadChar();
									brick.Text.Add(chr);
									// Characters also go to the mixed word's text, making it the
									// concatenation of its bricks.
									mixedWord.Text.Add(chr);
								}
								mixedWord.Bricks.Add(brick);
							}
							unit = mixedWord;
							break;
						}
					case UnitType.Separator: {
							SeparatorType separatorType = (SeparatorType)reader.ReadInt();
							// A subtype other than Space, Tab or EOL leaves unit null.
							switch (separatorType) {
								case SeparatorType.Space: {
										unit = new SpaceSeparator(style, hyperlink);
										break;
									}
								case SeparatorType.Tab: {
										TabSeparator tab = new TabSeparator(style, hyperlink);
										tab.Leader = (LeaderFormat)reader.ReadInt();
										unit = tab;
										break;
									}
								case SeparatorType.EOL: {
										unit = new EOLSeparator(style, hyperlink);
										break;
									}
							}
							break;
						}
					case UnitType.Leader: {
							char chr = reader.ReadChar();
							float width = reader.ReadFloat();
							// The width read here is the character width that SaveLine wrote; the
							// total width comes from the common sizes.
							Leader leader = new Leader(style, hyperlink, chr, width);
							leader.FixedWidth = reader.ReadFloat();
							unit = leader;
							break;
						}
					case UnitType.Image: {
							int index = reader.ReadInt();
							// Image units are the same objects kept in _images, so the size
							// assignments below modify those objects.
							unit = images[index];
							break;
						}
			}
				// Размер юнита.
				unit.Width = reader.ReadFloat();
				unit.Height = reader.ReadFloat();
				unit.Ascent = reader.ReadFloat();
				unit.ExtraWidth = reader.ReadFloat();

				// Добавить в строку.
				line.Units.Add(unit);
			}
		}
	}
}
