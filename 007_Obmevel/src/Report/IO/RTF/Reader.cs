/*
 * Builds report content from an RTF stream by acting as the callback of an RTF parser. The parser
 * drives StartDocument, ProcessInfo, ProcessKeyword, ProcessChar and ProcessImage, and these turn
 * into text blocks and images in the report's last section. Characters collect in the current text
 * block until a paragraph-ending keyword closes it, and the next character opens a new one. Before
 * each character or image, the parser's formatting state is checked through its Changed flags.
 * Changed character properties are mapped to a cached style built from shared fonts and brushes.
 * Report must be set before any Read call, since StartDocument and ProcessInfo dereference it.
 */
using System;
using System.IO;
using System.Drawing;

using Obmevel.Collections;
using Obmevel.Drawing;
using Obmevel.Utils;
using Obmevel.Report.Style;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Obmevel.RTF;
using Obmevel.RTF.Properties;
using RTFReader = Obmevel.RTF.Reader;
using RTFFont = Obmevel.RTF.Resources.Font;
using RTFColor = Obmevel.RTF.Resources.Color;

namespace Obmevel.Report.IO.RTF {
	
	public class Reader : IReader, ICallback {
		private IReport _report;
		/// <summary>
		/// Section receiving all new text and images; chosen once in StartDocument.
		/// </summary>
		private ISection _section;
		/// <summary>
		/// Paragraph currently being filled; null between paragraphs, so the next character starts
		/// a new text block.
		/// </summary>
		private IText _text;
		/// <summary>
		/// Character style given to each added character, replaced whenever the character
		/// properties change.
		/// </summary>
		private IStyle _style;

		/// <summary>
		/// Styles already created, reused when the same font and brush pair comes up again.
		/// </summary>
		private ObjectArray _styles;
		/// <summary>
		/// Brushes indexed like the parser's color table, filled on first use.
		/// </summary>
		private BrushCollection _brushes;
		private FontManager _fontManager;
		
		public Reader() {
			_report = null;
			_section = null;
			_text = null;
			_style = null;
			
			_styles = new ObjectArray();
			_brushes = new BrushCollection();
			_fontManager = new FontManager();
		}

		public IReport Report {
			get {
				return _report;
			}
			set {
				_report = value;
			}
		}
		
		public void Read(string fileName) {
			// Opened read-only, and closed once the parser returns.
			FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read);
			RTFReader reader = new RTFReader(fileStream, this);
			
			reader.Read();
			fileStream.Close();
		}
		
		/// <summary>
		/// Leaves the stream open; the caller keeps ownership of it.
		/// </summary>
		public void Read(Stream stream) {
			RTFReader reader = new RTFReader(stream, this);
			
			reader.Read();
		}
		
		public void Read(System.IO.TextReader reader) {
			// The RTF parser reads a Stream, so the text is copied into memory first;
			// BinaryWriter.Write(char[]) encodes the characters with its default UTF-8 encoding.
			MemoryStream fileStream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(fileStream);
			
			writer.Write(reader.ReadToEnd().ToCharArray());
			writer.Flush();
			
			// Rewind so the parser starts at the first byte written.
			fileStream.Position = 0;
			RTFReader rtfReader = new RTFReader(fileStream, this);
			rtfReader.Read();
			fileStream.Close();
		}
		
		public void StartDocument(RTFReader reader) {
			// Content goes into the report's last section, or into a new one if the report has
			// none, so repeated reads add to the same section.
			int size = _report.Sections.Size;
			
			if (size == 0) {
				_section = _report.AddSection();
			} else {
				_section = _report.Sections[size - 1];
			}
		}

		public void EndDocument(RTFReader reader) {
		}
		
		public void ProcessInfo(RTFReader reader, Obmevel.RTF.Info info) {
			// Only title, subject, author and keywords are copied; with the preference set, the
			// report's existing info stays untouched.
			if (!_report.Preferences.RTF.IgnoreInfo) {
				_report.Info.Title = info.Title;
				_report.Info.Subject = info.Subject;
				_report.Info.Author = info.Author;
				_report.Info.Keywords = info.Keywords;
			}
		}
		
		public void ProcessKeyword(RTFReader reader, Obmevel.RTF.Keywords.Keyword keyword) {
			ParagraphProperties paragraphProperties = reader.State.ParagraphProperties;
			
			// Any of these three symbols ends the current paragraph; clearing _text makes
			// ProcessChar open a fresh block for the next character.
			if (keyword.Symbol == 'G' || keyword.Symbol == 'S' || keyword.Symbol == '>') {
				// EOP
				if (_text != null) {
					// Nothing happens when no character has arrived since the last paragraph end,
					// so consecutive paragraph marks add no empty blocks.
					_text.AddEOP();
					_text = null;
				}
			}
		}
		
		public void ProcessChar(RTFReader reader, char ch) {
			if (_text == null) {
				// The pattern is applied before the paragraph style, so the RTF alignment and
				// indents are written afterwards and take precedence over any the pattern set.
				_text = _section.AddText();
				_report.Preferences.RTF.TextPattern.Apply(_text);
				// Needed because UpdateParagraphStyle does nothing while _text is null, and the
				// paragraph flag may already have been cleared by an earlier CheckState.
				UpdateParagraphStyle(reader);
			}
			
			// Char content
			CheckState(reader);
			// CheckState runs first so _style reflects any formatting change made just before this
			// character.
			_text.AddContent(ch, _style);
		}
		
		public void ProcessImage(RTFReader reader, System.Drawing.Image image, int width, int height) {
			// Image content
			CheckState(reader);
			
			// The image is added straight to the section, apart from any open text block; sizes
			// arrive in twips and are converted to points, with a fixed width rather than a
			// percentage.
			IImage imageElement = _section.AddImage();
			imageElement.InternalImage = image;
			
			imageElement.Width = Converter.TwipsToPoints(width);
			imageElement.Height = Converter.TwipsToPoints(height);
			imageElement.WidthPercentage = 0.0f;
			imageElement.WidthIsFixed = true;
		}
		
		// *** PRIVATE METHODS **********************************************
		
		// Check the state and update the report item properties if something
		// has been changed
		private void CheckState(RTFReader reader) {
			// A general change refreshes all four groups; otherwise only the groups whose own flag
			// is set are refreshed. Each Update method clears its own flag, so a group is not
			// reapplied until the parser marks it again.
			if (reader.State.Changed) {
				UpdateDocumentStyle(reader);
				UpdateSectionStyle(reader);
				UpdateParagraphStyle(reader);
				UpdateCharacterStyle(reader);
				
				reader.State.Changed = false;
			} else {
				// Document properties
				if (reader.State.DocumentProperties.Changed) {
					UpdateDocumentStyle(reader);
				}

				// Section properties
				if (reader.State.SectionProperties.Changed) {
					UpdateSectionStyle(reader);
				}
				
				// Paragraph properties
				if (reader.State.ParagraphProperties.Changed) {
					UpdateParagraphStyle(reader);
				}
				
				// Character properties
				if (reader.State.CharacterProperties.Changed) {
					UpdateCharacterStyle(reader);
				}
			}
		}
		
		/// <summary>
		/// Only clears the flag; document properties are not mapped onto the report.
		/// </summary>
		private void UpdateDocumentStyle(RTFReader reader) {
			DocumentProperties documentProperties = reader.State.DocumentProperties;
			
			documentProperties.Changed = false;
		}
		
		/// <summary>
		/// Likewise only clears the section flag.
		/// </summary>
		private void UpdateSectionStyle(RTFReader reader) {
			SectionProperties sectionProperties = reader.State.SectionProperties;
			
			sectionProperties.Changed = false;
		}
		
		private void UpdateParagraphStyle(RTFReader reader) {
			ParagraphProperties paragraphProperties = reader.State.ParagraphProperties;
			
			// Without an open text block nothing is applied, yet the flag is still cleared;
			// ProcessChar calls this again when it creates the block.
			if (_text != null) {
				// Left is the fallback for any alignment the switch does not list; Rejustify maps
				// to Justify.
				_text.Alignment = TextAlignment.Left;
				
				switch (paragraphProperties.Alignment) {
					case ParagraphAlignment.Left: _text.Alignment = TextAlignment.Left; break;
					case ParagraphAlignment.Right: _text.Alignment = TextAlignment.Right; break;
					case ParagraphAlignment.Center: _text.Alignment = TextAlignment.Center; break;
					case ParagraphAlignment.Justify: _text.Alignment = TextAlignment.Justify; break;
					case ParagraphAlignment.Rejustify: _text.Alignment = TextAlignment.Justify; break;
				}
				
				_text.Indents.First = Converter.TwipsToPoints(paragraphProperties.FirstIndent);
				_text.Indents.Left = Converter.TwipsToPoints(paragraphProperties.LeftIndent);
				_text.Indents.Right = Converter.TwipsToPoints(paragraphProperties.RightIndent);
				
				// Negative indents from the RTF, such as a hanging first-line indent, are clamped
				// to 0 points.
				if (_text.Indents.First < 0) {
					_text.Indents.First = 0;
				}
				if (_text.Indents.Left < 0) {
					_text.Indents.Left = 0;
				}
				if (_text.Indents.Right < 0) {
					_text.Indents.Right = 0;
				}
			}
			
			paragraphProperties.Changed = false;
		}
		
		private void UpdateCharacterStyle(RTFReader reader) {
			CharacterProperties characterProperties = reader.State.CharacterProperties;
			// Only bold, italic and underline carry over into the style.
			FontStyle fontStyle = 0;
			
			if (characterProperties.Bold)
				fontStyle |= FontStyle.Bold;
			if (characterProperties.Italic)
				fontStyle |= FontStyle.Italic;
			if (characterProperties.Underline)
				fontStyle |= FontStyle.Underline;
				
			// FontSize is halved because RTF gives sizes in half-points: a value of 24 becomes a
			// 12-point font.
			Font font = GetFont(reader, characterProperties.FontIndex, characterProperties.FontSize / 2, fontStyle);
			Brush brush = GetBrush(reader, characterProperties.Color);
			
			_style = GetStyle(font, brush);
			
			characterProperties.Changed = false;
		}
		
		private IStyle GetStyle(Font font, Brush brush) {
			IStyle style = null;
			
			// Linear search using reference equality on Font and Brush, so a style is reused only
			// when both are the very instances stored before. Brushes come back as the same
			// instance per index, so reuse for a font depends on FontManager returning shared Font
			// objects.
			for (int i=0,j=_styles.Size; i<j; i++) {
				style = (IStyle) _styles[i];
				
				if (style.Font == font && style.Brush == brush) {
					// Existing style
					return style;
				}
			}
			
			// New style
			style = new Style.Style(font, brush, null);
			_styles.Add(style);
			
			return style;
		}
		
		private Brush GetBrush(RTFReader reader, int index) {
			int size = _brushes.Size;
			
			// Built from the parser's color table on first use and never rebuilt, so the index
			// maps directly to a color table entry.
			if (size == 0) {
				// Not created yet
				Obmevel.RTF.Resources.ColorCollection colors = reader.ColorManager.Colors;
				int count = colors.Size;
				
				for (int i=0; i<count; ++i) {
					RTFColor rtfColor = colors[i];
					_brushes.Add(new SolidBrush(Color.FromArgb(rtfColor.Red, rtfColor.Green, rtfColor.Blue)));
				}
				
				// An empty color table still yields one black brush, so index 0 resolves.
				if (count == 0) {
					_brushes.Add(new SolidBrush(Color.Black));
				}
			}
			
			return _brushes[index];
		}
		
		/// <summary>
		/// A negative index falls back to the parser's default font, and a size of zero or less to
		/// 12 points. The name comes from the parser's font table; a missing entry, Symbol or
		/// System is replaced by Arial before the font is fetched from the shared FontManager.
		/// </summary>
		private Font GetFont(RTFReader reader, int index, int fontSize, FontStyle fontStyle) {
			// Check default font
			if (index < 0)
				index = reader.FontManager.DefaultIndex;
			
			// Check font size
			if (fontSize <= 0)
				fontSize = 12;
			
			// Font name (convert Symbol Font)
			RTFFont rtfFont = reader.FontManager.GetFont(index);
			string name = null;
			
			if (rtfFont != null) {
				name = rtfFont.Name;
			}
			
			if (name == null || name.Equals("Symbol") || name.Equals("System")) {
				name = "Arial";
			}
			
			return _fontManager.GetFont(name, fontSize, fontStyle);
		}
    }
    
}
