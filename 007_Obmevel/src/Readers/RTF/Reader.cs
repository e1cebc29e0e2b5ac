/*
 * Parses an RTF byte stream and reports what it finds through ICallback: characters, structural
 * keywords, document info and decoded images. Read pulls bytes one at a time. Braces push and pop
 * copies of State, a backslash goes to ReadKeyword, and other bytes go to ProcessChar (decoded
 * from two hex digits first where needed). ReadKeyword looks each control word up in the static
 * keyword table and ProcessKeyword sends it by Target to a Process* handler. The handlers update
 * the current State, the font and color tables, the info block or the picture parameters.
 * ProcessChar then routes each character according to the current destination, while _format,
 * _mode and the counters decide whether a byte is raw binary, a hex digit, an ignored Unicode
 * fallback or part of a skipped group.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;

using Obmevel.Utils;
using Obmevel.RTF;

namespace Obmevel.Readers.RTF
{
	internal class Reader
	{
        /// <summary>
        /// Shared by every Reader and built once. ProcessKeyword writes each parsed parameter into
        /// these shared keyword objects just before dispatch, so a handler must read Value or
        /// Active during that same call.
        /// </summary>
        private static Dictionary<string, Keyword> _keywords;

        /// <summary>
        /// Both are set once by the constructor, which rejects null for either.
        /// </summary>
        private Stream _stream;
		private ICallback _callback;

        /// <summary>
        /// A lookback window over the most recent bytes, so that UnreadChar can step back.
        /// _position is the index of the next byte to hand out, and _capacity is the window size.
        /// </summary>
        private List<Byte> _buffer;
		private Int32 _capacity;
        private Int32 _position;

        private Format _format;
		/// <summary>
		/// While this is Skip, ProcessChar emits nothing and ProcessKeyword lets only Target.Format
		/// keywords through. It returns to Default when _skipCounter drops to 0 in PopState.
		/// </summary>
		private Mode _mode;

		/// <summary>
		/// The brace depth. A '}' with no matching '{' makes it negative, and Read then stops at
		/// the top of its next pass.
		/// </summary>
		private Int32 _groupCounter;
		private Int32 _unicodeCounter;
		/// <summary>
		/// The number of raw bytes left in the current \bin run. ProcessChar counts it down.
		/// </summary>
		private Int32 _binaryCounter;

		/// <summary>
		/// Set by \* and cleared by the next known keyword. If the next keyword is unknown instead,
		/// its whole group is skipped.
		/// </summary>
		private Boolean _marked;
		/// <summary>
		/// The depth of nested groups inside the skipped region. PushState and PopState adjust it
		/// only while _mode is Skip.
		/// </summary>
		private Int32 _skipCounter;

		/// <summary>
		/// _state is the live state for the current group. _states holds copies saved when groups
		/// opened, and popping one restores the values from before the group.
		/// </summary>
		private Stack<State> _states;
		private State _state;

        /// <summary>
        /// Fonts are keyed by the \f index declared in the font table. Colors are keyed by their
        /// order of appearance, which matches the \cf and \cb numbering.
        /// </summary>
        private Dictionary<Int32, Font> _fonts;
		private Dictionary<Int32, Color> _colors;

        /// <summary>
        /// The table entry that the font-table keywords and name characters, or the color
        /// components, currently fill.
        /// </summary>
        private Font _activeFont;
		private Color _activeColor;

		/// <summary>
		/// Both stay -1 until \deff, or \colortbl, supplies a value.
		/// </summary>
		private Int32 _defaultFontIndex;
		private Int32 _defaultColorIndex;

		/// <summary>
		/// Gathers the title, author and other info text. It is handed to OnInfo when the \info
		/// group closes.
		/// </summary>
		private Info _info;

        /// <summary>
        /// Receives the raw bytes of the current \pict, decoded from hex.
        /// </summary>
        private MemoryStream _imageStream;
        /// <summary>
        /// Holds the same picture bytes as two-digit uppercase hex text, used to rebuild an RTF
        /// picture on the EMF path in PopState.
        /// </summary>
        private System.Text.StringBuilder miostrPict;

        /// <summary>
        /// Created on the first EMF picture and reused for later ones.
        /// </summary>
        private micrtf micrtfEx;

        //{{ image params
        private Int32 _imageWidth;
		/// <summary>
		/// The goal sizes take priority over \picw and \pich when they are non-zero. The scale
		/// values are percentages, and 0 means no scaling.
		/// </summary>
		private Int32 _imageWidthGoal;
		private Int32 _imageHeight;
		private Int32 _imageHeightGoal;
		private Int32 _picscaleX;
		private Int32 _picscaleY;
        //}}

        private Byte _charset;
		/// <summary>
		/// _isRightToLeft is set by \rtlch and cleared by \ltrch. _isDBCS is recomputed whenever \f
		/// selects a known font.
		/// </summary>
		private Boolean _isRightToLeft;
        private Boolean _isDBCS;

        /// <summary>
        /// Only PlayMetaFileRecord reads this field, and that method replays records onto it.
        /// </summary>
        private System.Drawing.Imaging.Metafile _Metafile = null;

        /// <summary>
        /// Registers each recognized control word with a numeric symbol and a Target. The Target
        /// picks the Process* handler, and the handlers, ProcessChar and PopState all switch on the
        /// symbol numbers, so renumbering an entry means changing every matching case.
        /// </summary>
        static Reader()
		{
            // 500 is only the dictionary's initial capacity.
            _keywords = new Dictionary<String, Keyword>(500);

            // \rtf switches the destination to 1, the body text destination that ProcessChar
            // passes to the callback.
            _keywords.Add("rtf", new DestinationKeyword(1, Target.Default));
            _keywords.Add("bin", new ValueKeyword(2, Target.Format));
            _keywords.Add("*", new SymbolKeyword(3, Target.Symbol));
            _keywords.Add("'", new SymbolKeyword(4, Target.Symbol));
            _keywords.Add("-", new SymbolKeyword(5, Target.Symbol));
            _keywords.Add(":", new SymbolKeyword(6, Target.Symbol));
            _keywords.Add("\\", new SymbolKeyword(7, Target.Symbol));
            _keywords.Add("_", new SymbolKeyword(8, Target.Symbol));
            _keywords.Add("{", new SymbolKeyword(9, Target.Symbol));
            _keywords.Add("|", new SymbolKeyword(10, Target.Symbol));
            _keywords.Add("}", new SymbolKeyword(11, Target.Symbol));
            _keywords.Add("~", new SymbolKeyword(12, Target.Symbol));
            _keywords.Add("line", new SymbolKeyword(13, Target.Symbol));
            _keywords.Add("lquote", new SymbolKeyword(14, Target.Symbol));
            _keywords.Add("rquote", new SymbolKeyword(15, Target.Symbol));
            _keywords.Add("ldblquote", new SymbolKeyword(16, Target.Symbol));
            _keywords.Add("rdblquote", new SymbolKeyword(17, Target.Symbol));
            _keywords.Add("tab", new SymbolKeyword(18, Target.Symbol));
            _keywords.Add("emdash", new SymbolKeyword(19, Target.Symbol));
            _keywords.Add("endash", new SymbolKeyword(20, Target.Symbol));
            _keywords.Add("emspace", new SymbolKeyword(21, Target.Symbol));
            _keywords.Add("enspace", new SymbolKeyword(22, Target.Symbol));
            _keywords.Add("qmspace", new SymbolKeyword(23, Target.Symbol));
            _keywords.Add("bullet", new SymbolKeyword(24, Target.Symbol));
            _keywords.Add("upr", new DestinationKeyword(25, Target.Unicode));
            _keywords.Add("ud", new DestinationKeyword(26, Target.Unicode));
            _keywords.Add("u", new ValueKeyword(27, Target.Unicode, 0));
            _keywords.Add("uc", new ValueKeyword(28, Target.Unicode, 1));
            _keywords.Add("fonttbl", new DestinationKeyword(29, Target.FontTable));
            _keywords.Add("f", new ValueKeyword(30, Target.FontTable, 0));
            _keywords.Add("fnil", new FlagKeyword(31, Target.FontTable));
            _keywords.Add("froman", new FlagKeyword(32, Target.FontTable));
            _keywords.Add("fswiss", new FlagKeyword(33, Target.FontTable));
            _keywords.Add("fmodern", new FlagKeyword(34, Target.FontTable));
            _keywords.Add("fscript", new FlagKeyword(35, Target.FontTable));
            _keywords.Add("fdecor", new FlagKeyword(36, Target.FontTable));
            _keywords.Add("ftech", new FlagKeyword(37, Target.FontTable));
            _keywords.Add("fbidi", new FlagKeyword(38, Target.FontTable));
            _keywords.Add("fcharset", new ValueKeyword(39, Target.FontTable, 1));
            _keywords.Add("deff", new ValueKeyword(40, Target.FontTable, -1));
            // \lang, \rtlch and \ltrch are filed under FontTable with symbols 107 to 109, so
            // ProcessFontTable handles them wherever they appear.
            _keywords.Add("lang", new ValueKeyword(107, Target.FontTable, 0));
            _keywords.Add("rtlch", new SymbolKeyword(108, Target.FontTable));
            _keywords.Add("ltrch", new SymbolKeyword(109, Target.FontTable));
            _keywords.Add("colortbl", new DestinationKeyword(41, Target.ColorTable));
            _keywords.Add("red", new ValueKeyword(42, Target.ColorTable, 0));
            _keywords.Add("green", new ValueKeyword(43, Target.ColorTable, 0));
            _keywords.Add("blue", new ValueKeyword(44, Target.ColorTable, 0));
            _keywords.Add("info", new DestinationKeyword(45, Target.InfoGroup));
            _keywords.Add("title", new DestinationKeyword(46, Target.InfoGroup));
            _keywords.Add("subject", new DestinationKeyword(47, Target.InfoGroup));
            _keywords.Add("author", new DestinationKeyword(48, Target.InfoGroup));
            _keywords.Add("manager", new DestinationKeyword(49, Target.InfoGroup));
            _keywords.Add("company", new DestinationKeyword(50, Target.InfoGroup));
            _keywords.Add("operator", new DestinationKeyword(51, Target.InfoGroup));
            _keywords.Add("category", new DestinationKeyword(52, Target.InfoGroup));
            _keywords.Add("keywords", new DestinationKeyword(53, Target.InfoGroup));
            _keywords.Add("deftab", new ValueKeyword(54, Target.DocumentProperties, 720));
            _keywords.Add("paperw", new ValueKeyword(55, Target.DocumentProperties, 12240));
            _keywords.Add("paperh", new ValueKeyword(56, Target.DocumentProperties, 15840));
            _keywords.Add("margl", new ValueKeyword(57, Target.DocumentProperties, 1800));
            _keywords.Add("margt", new ValueKeyword(58, Target.DocumentProperties, 1440));
            _keywords.Add("margr", new ValueKeyword(59, Target.DocumentProperties, 1800));
            _keywords.Add("margb", new ValueKeyword(60, Target.DocumentProperties, 1440));
            _keywords.Add("landscape", new FlagKeyword(61, Target.DocumentProperties));
            _keywords.Add("sect", new SymbolKeyword(62, Target.SectionProperties));
            _keywords.Add("sectd", new FlagKeyword(63, Target.SectionProperties));
            _keywords.Add("pgwsxn", new ValueKeyword(64, Target.SectionProperties, 12240));
            _keywords.Add("pghsxn", new ValueKeyword(65, Target.SectionProperties, 15840));
            _keywords.Add("marglsxn", new ValueKeyword(66, Target.SectionProperties, 1800));
            _keywords.Add("margtsxn", new ValueKeyword(67, Target.SectionProperties, 1440));
            _keywords.Add("margrsxn", new ValueKeyword(68, Target.SectionProperties, 1800));
            _keywords.Add("margbsxn", new ValueKeyword(69, Target.SectionProperties, 1440));
            _keywords.Add("lndscpsxn", new FlagKeyword(70, Target.SectionProperties));
            _keywords.Add("par", new SymbolKeyword(71, Target.ParagraphProperties));
            _keywords.Add("pard", new FlagKeyword(72, Target.ParagraphProperties));
            _keywords.Add("rtlpar", new FlagKeyword(110, Target.ParagraphProperties));
            _keywords.Add("ltrpar", new FlagKeyword(111, Target.ParagraphProperties));
            _keywords.Add("intbl", new FlagKeyword(73, Target.ParagraphProperties));
            _keywords.Add("qc", new FlagKeyword(74, Target.ParagraphProperties));
            _keywords.Add("qj", new FlagKeyword(75, Target.ParagraphProperties));
            _keywords.Add("ql", new FlagKeyword(76, Target.ParagraphProperties));
            _keywords.Add("qr", new FlagKeyword(77, Target.ParagraphProperties));
            _keywords.Add("qd", new FlagKeyword(78, Target.ParagraphProperties));
            _keywords.Add("li", new ValueKeyword(79, Target.ParagraphProperties, 0));
            _keywords.Add("fi", new ValueKeyword(80, Target.ParagraphProperties, 0));
            _keywords.Add("ri", new ValueKeyword(81, Target.ParagraphProperties, 0));
            _keywords.Add("row", new SymbolKeyword(82, Target.TableProperties));
            _keywords.Add("cell", new SymbolKeyword(83, Target.TableProperties));
            _keywords.Add("plain", new FlagKeyword(84, Target.CharacterProperties));
            // For toggles, a bare word or a non-zero parameter turns the property on, and a
            // parameter of 0 turns it off: \b and \b1 set bold, and \b0 clears it.
            _keywords.Add("b", new ToggleKeyword(85, Target.CharacterProperties, false));
            _keywords.Add("caps", new ToggleKeyword(86, Target.CharacterProperties, false));
            _keywords.Add("cb", new ValueKeyword(87, Target.CharacterProperties, -1));
            _keywords.Add("cf", new ValueKeyword(88, Target.CharacterProperties, -1));
            _keywords.Add("fs", new ValueKeyword(89, Target.CharacterProperties, -1));
            _keywords.Add("i", new ToggleKeyword(90, Target.CharacterProperties, false));
            _keywords.Add("sub", new FlagKeyword(92, Target.CharacterProperties));
            _keywords.Add("super", new FlagKeyword(93, Target.CharacterProperties));
            _keywords.Add("ul", new ToggleKeyword(94, Target.CharacterProperties, false));
            _keywords.Add("ulnone", new FlagKeyword(95, Target.CharacterProperties));
            _keywords.Add("field", new DestinationKeyword(96, Target.Field));
            _keywords.Add("fldrslt", new DestinationKeyword(97, Target.Field));
            _keywords.Add("shppict", new DestinationKeyword(98, Target.Image));
            _keywords.Add("pict", new DestinationKeyword(99, Target.Image));
            _keywords.Add("wmetafile", new ValueKeyword(100, Target.Image, 1));
            _keywords.Add("picw", new ValueKeyword(101, Target.Image, 0));
            _keywords.Add("pich", new ValueKeyword(102, Target.Image, 0));
            _keywords.Add("picwgoal", new ValueKeyword(103, Target.Image, 0));
            _keywords.Add("pichgoal", new ValueKeyword(104, Target.Image, 0));
            _keywords.Add("picscalex", new ValueKeyword(105, Target.Image, 0));
            _keywords.Add("picscaley", new ValueKeyword(106, Target.Image, 0));
            // Each of these switches the destination to 0. ProcessChar has no case for 0, so text
            // inside them is dropped until the group closes and restores the earlier destination.
            _keywords.Add("aftncn", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("aftnsep", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("aftnsepc", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("annotation", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atnauthor", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atndate", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atnicn", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atnid", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atnparent", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atnref", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atntime", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atrfend", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("atrfstart", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("background", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("bkmkend", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("bkmkstart", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("buptim", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("comment", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("creatim", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("datafield", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("do", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("doccomm", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("docvar", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("dptxbxtext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("falt", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fchars", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffdeftext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffentrymcr", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffexitmcr", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffformat", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffhelptext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffname", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ffstattext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("file", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("filetbl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fldinst", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fldtype", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fname", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fontemb", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("fontfile", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("footer", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("footerf", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("footerl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("footnote", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("formfield", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ftncn", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ftnsep", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("ftnsepc", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("g", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("gcw", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("generator", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("gridtbl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("header", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("headerf", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("headerl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("htmltag", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("keycode", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("lchars", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("levelnumbers", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("listname", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("listtext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("mhtmltag", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("nesttableprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("nextfile", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("nonesttables", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objalias", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objclass", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objdata", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("object", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objname", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objsect", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("objtime", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("oldcprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("oldpprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("oldsprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("oldtprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("panose", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pgp", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pgptbl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("picprop", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pn", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pnseclvl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pntext", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pntxta", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pntxtb", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("printim", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("private", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pwd", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("pxe", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("result", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("revtbl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("revtim", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("rsidtbl", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("rxe", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("stylesheet", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("tc", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("template", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("txe", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("urtf", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("userprops", new DestinationKeyword(0, Target.Skip));
            _keywords.Add("xe", new DestinationKeyword(0, Target.Skip));
		}

        /// <summary>
        /// Both arguments are required. Reading starts only when Read is called.
        /// </summary>
        public Reader(Stream stream, ICallback callback)
		{
            if (stream == null)
                throw new ArgumentNullException("stream");

            if (callback == null)
                throw new ArgumentNullException("callback");

            _stream = stream;
            _callback = callback;

            // A window of 25 bytes is far more than the single-byte step back that ReadKeyword
            // uses.
            _buffer = new List<Byte>(25);
            _capacity = 25;

            _format = Format.Default;
            _mode = Mode.Default;

            _states = new Stack<State>();
            _state = new State();
            // The state starts flagged as changed, the same way PopState flags every restored
            // state.
            _state.Changed = true;

            // This charset applies until a font or \lang sets another.
            _charset = 238;

            _fonts = new Dictionary<Int32, Font>(25);
            _colors = new Dictionary<Int32, Color>(25);

            // -1 means no \deff or color table has been seen yet.
            _defaultFontIndex = -1;
            _defaultColorIndex = -1;

            _info = new Info();

            _isRightToLeft = false;
            _isDBCS = false;
        }

        /// <summary>
        /// Returns the live state object, which keeps changing while Read runs.
        /// </summary>
        public State State
        {
            get
            {
                return _state;
            }
        }

        public Int32 DefaultFontIndex
        {
            get
			{
				return _defaultFontIndex;
			}
        }

		public Int32 DefaultColorIndex
		{
			get
			{
				return _defaultColorIndex;
			}
		}

        /// <summary>
        /// These are the live dictionaries, filled as the font and color tables are parsed.
        /// </summary>
        public Dictionary<Int32, Font> Fonts
        {
            get
			{
				return _fonts;
			}
        }

		public Dictionary<Int32, Color> Colors
		{
			get
			{
				return _colors;
			}
		}

		public Info Info
		{
			get
			{
				return _info;
			}
		}

		/// <summary>
		/// Returns the next byte (0 to 255), or -1 at end of stream. A byte stepped back over by
		/// UnreadChar is replayed from _buffer before the stream is read again.
		/// </summary>
		private Int32 ReadChar()
		{
			Int32 result = -1;

			// This replay happens when UnreadChar has moved _position behind the last buffered
			// byte.
			if (_position < _buffer.Count)
			{
				result = _buffer[_position];
				_position++;
			}
			else
			{
				result = _stream.ReadByte();

				if (result != -1)
				{
					// Once the window is full, the oldest byte is dropped and _position stays at
					// the end. For example, with 25 bytes held and _position at 25, the new byte
					// becomes _buffer[24], so one UnreadChar followed by ReadChar returns it
					// again.
					if (_position < _capacity)
					{
						_buffer.Add((Byte)result);
						_position++;
					}
					else
					{
						_buffer.RemoveAt(0);
						_buffer.Add((Byte)result);
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Steps back by one byte. The lower bound of 0 keeps an unread at the very start from
		/// going negative.
		/// </summary>
		private void UnreadChar()
		{
			_position--;
			if (_position < 0)
				_position = 0;
		}

		/// <summary>
		/// Drives the whole parse. OnStart is raised first. OnEnd is raised only when the stream
		/// runs out: an unmatched '}' or a failed ReadKeyword returns without it.
		/// </summary>
		public void Read()
		{
			_callback.OnStart();

            // These two carry one pair of hex digits across loop passes, for \' escapes and for
            // picture data.
            Byte hex = 0;
            Int32 count = 0;

            while (true)
			{
					if (_groupCounter < 0)
						return;

					Int32 ch = this.ReadChar();
					if (ch == -1)
					{
						break;
					}

					// Inside a \bin run, every byte, including braces and backslashes, is data.
					// ProcessChar counts the run down and ends it.
					if (_format == Format.Bin)
					{
						this.ProcessChar(ch);
					}
					else
					{

                    switch (ch)
					{
						case '{':
								this.PushState();
							break;

						case '}':
								this.PopState();
							break;

						case '\\':
								if (this.ReadKeyword() == false)
									return;
							break;

						// Line breaks in the RTF source carry no meaning. Text breaks come from
						// \line and \par instead.
						case '\r':
						case '\n':
							break;

						default:
                            // Ordinary bytes are text unless a \' escape set Format.Hex or the
                            // destination is 99 (\pict), where they are hex digits. For example,
                            // \'e9 gives 'e' (14) and then '9', so hex = 14*16+9 = 233 goes to
                            // ProcessChar. The picture text "1f" gives the byte 31.
                            if (_format == Format.Default && State.Destination != 99)
                            {
                                ProcessChar(ch);
                            }
                            else
                            {
                                count++;
                                hex <<= 4;

                                if ((ch >= '0') && (ch <= '9'))
                                    hex += (Byte)(ch - '0');

                                if ((ch >= 'a') && (ch <= 'f'))
                                    hex += (Byte)((ch - 'a') + 10);

                                if ((ch >= 'A') && (ch <= 'F'))
                                    hex += (Byte)((ch - 'A') + 10);

                                // _format returns to Default after each pair, so a \' escape
                                // covers exactly two digits. Picture data keeps decoding because
                                // it is chosen by destination, not by format.
                                if( count == 2 )
                                {
                                    ProcessChar( hex );

                                    _format = Format.Default;
                                    hex = 0;
                                    count = 0;
                                }
                            }
							break;
					}

				}
			}

			_callback.OnEnd();
		}

		/// <summary>
		/// Pushes a copy, so that changes made inside the group affect only _state until PopState
		/// restores the copy. Each new group also cancels any pending hex or Unicode format.
		/// </summary>
		private void PushState()
		{
			State state = new State(_state);
            _states.Push( state );

            _format = Format.Default;
			_groupCounter++;

			// Nested groups inside a skipped region are counted, so skip mode ends only at the
			// matching close.
			if (_mode == Mode.Skip)
				_skipCounter++;
		}

		/// <summary>
		/// Restores the outer group's state. When the destination changes as a result, it completes
		/// whatever the closed group was building: charset after the font table, OnInfo after
		/// \info, and the decoded image after \pict.
		/// </summary>
		private void PopState()
		{
			// The destination is captured before the restore, because the comparison below needs
			// both the inner and the outer value.
			Int32 destination = _state.Destination;

            // An extra '}' leaves the current state unchanged, but it still lowers _groupCounter.
            if( _states.Count > 0 )
            {
                _state = _states.Pop();
                _state.Changed = true;
            }

            _groupCounter--;

            if (_mode == Mode.Skip)
			{
				_skipCounter--;

				// For example, in {\*\foo {x} y}, the unknown \foo sets the counter to 1. The
				// inner '{' raises it to 2, its '}' lowers it to 1, and the outer '}' brings it to
				// 0, so skip mode ends with the group that \* marked.
				if (_skipCounter == 0)
					_mode = Mode.Default;
			}
			else
			{
				if (destination != _state.Destination)
				{
					switch (destination)
					{
                        // Leaving the font table: if the \deff font was declared, its charset
                        // becomes the starting charset for body text.
                        case 29:
						{
							if (_fonts.ContainsKey(_defaultFontIndex))
								_charset = _fonts[_defaultFontIndex].Charset;
						}
						break;

						// This fires when \info itself closes. Its title and author subgroups
						// return to 45 and do not match here.
						case 45:
						{
							_callback.OnInfo(_info);
						}
						break;

						// Leaving \pict: the collected bytes are decoded and delivered. An
						// undecodable stream makes Image.FromStream throw, and the exception
						// propagates out of Read.
						case 99:
						{
							_imageStream.Position = 0;
                            System.Drawing.Image image = System.Drawing.Image.FromStream(_imageStream);

                            Obmevel.Graphics.Image obmevelImage;

                            // The goal size wins over the raw size, and a positive scale is
                            // applied as a percentage. For example,
                            // \picw2000\picwgoal1440\picscalex50 gives 1440*50/100 = 720.
                            Int32 imageWidth = _imageWidthGoal != 0 ? _imageWidthGoal : _imageWidth;
                            Int32 imageHeight = _imageHeightGoal != 0 ? _imageHeightGoal : _imageHeight;

                            if (_picscaleX > 0)
                                imageWidth = imageWidth * _picscaleX / 100;

                            if (_picscaleY > 0)
                                imageHeight = imageHeight * _picscaleY / 100;

                            // EMF pictures are not delivered directly. A one-picture RTF is
                            // rebuilt instead, with the raw sizes, any goal sizes and the original
                            // hex text.
                            if ( image.RawFormat.Equals( System.Drawing.Imaging.ImageFormat.Emf ) )
                            {
                                System.Text.StringBuilder strbuf = new System.Text.StringBuilder(); 

                                strbuf.Append( "{\\rtf1{\\pict\\wmetafile8");

                                strbuf.AppendFormat( "\\picw{0}", _imageWidth.ToString() );
                                strbuf.AppendFormat( "\\pich{0}", _imageHeight.ToString() );

                                if( _imageWidthGoal > 0 )
                                    strbuf.AppendFormat( "\\picwgoal{0}", _imageWidthGoal.ToString() );

                                if( _imageHeightGoal > 0 )
                                    strbuf.AppendFormat( "\\pichgoal{0}", _imageHeightGoal.ToString() );

                                strbuf.AppendLine();

                                strbuf.Append( miostrPict.ToString() );

                                strbuf.Append( "}}" );

                                // A bitmap is sized from the scaled size, converted twips to
                                // points to pixels, and passed to FormatRangeABmp together with
                                // the range from 0 to micrtfEx.TextLength. The resulting bitmap is
                                // wrapped before the using block disposes it.
                                if( micrtfEx == null ) micrtfEx = new micrtf();

                                micrtfEx.Rtf = strbuf.ToString();

                                using( Bitmap parsedImage = new Bitmap( (int)Converter.PointsToPixels( Converter.TwipsToPoints( imageWidth ) ),
                                                                        (int)Converter.PointsToPixels( Converter.TwipsToPoints( imageHeight ) ) ) )
                                { 

                                    micrtfEx.FormatRangeABmp( false, parsedImage, 0, micrtfEx.TextLength );

                                    obmevelImage = new Obmevel.Wrappers.GDIPlus.Image( parsedImage );
                                }
                            }
                            else
                            {
                                obmevelImage = new Obmevel.Wrappers.GDIPlus.Image( image );
                            }

                            // Both branches report the scaled size, not the pixel size of the
                            // decoded image.
                            _callback.OnImage(obmevelImage, imageWidth, imageHeight);
						}
						break;
					}
				}
			}
		}

        /// <summary>
        /// A metafile record callback. It copies dataSize bytes from the unmanaged pointer into a
        /// managed array, or passes null when the pointer is zero, replays the record on _Metafile,
        /// and always returns true.
        /// </summary>
        private Boolean PlayMetaFileRecord(System.Drawing.Imaging.EmfPlusRecordType recordType, Int32 flags, Int32 dataSize, IntPtr data, System.Drawing.Imaging.PlayRecordCallback callbackData)
        {
            byte[] dataArray = null;

            if( data != IntPtr.Zero )
            {
                dataArray = new byte[dataSize];

                System.Runtime.InteropServices.Marshal.Copy(data, dataArray, 0, dataSize);
            }

            _Metafile.PlayRecord( recordType, flags, dataSize, dataArray);

            return true;
        }

		private void ChangeDestination(Int32 destination)
		{
            if (destination == 25 || destination == 26)
                return;

			_state.Destination = destination;
		}

		/// <summary>
		/// Called after a backslash has been read. It reads the control word and its optional
		/// signed number, then hands them to ProcessKeyword. It returns false, which stops Read, on
		/// end of stream right after the backslash or after a '-', and on a '-' that is not
		/// followed by digits.
		/// </summary>
		private Boolean ReadKeyword()
		{
            Int32 ch = ReadChar();
            if (ch == -1)
                return false;

            // A control symbol such as \' or \{ is a single non-letter. Nothing is stepped back,
            // so the \' hex digits are read next by Read.
            if (Char.IsLetter((Char)ch) == false)//просто спецсимвол
            {
                //! отдельный процесс для спецсимвола
                ProcessKeyword(Char.ToString((Char)ch), 0, false);
                return true;
            }

			// The buffer collects the letters of the name first, then is cleared and reused for
			// the digits.
			CharBuffer name = new CharBuffer(30);

            while (Char.IsLetter((Char)ch))
			{
                name.Add((Char)ch);

                ch = ReadChar();
                // End of stream in the middle of a name still reports the word, without a
                // parameter.
                if (ch == -1)
                {
                    ProcessKeyword(name.ToString(), 0, false);
                    return true;
                }
			}

			String keyword = name.ToString();

			name.Clear();

			Boolean minus = false;

			if (ch == '-')
			{
				minus = true;

                ch = this.ReadChar();
                if (ch == -1)
                    return false;
			}

			// For example, "\li-360" gives the name "li", minus set, digits "360" and the value
			// -360. A digit run beyond the Int32 range makes Convert.ToInt32 throw an
			// OverflowException.
			if (Char.IsDigit((Char)ch))
			{
                for( ; (ch != -1) && Char.IsDigit((Char)ch) ; ch = ReadChar())
				{
                    name.Add((Char)ch);
                }

                Int32 value = Convert.ToInt32(name.ToString());

				if (minus)
					value = -value;

				ProcessKeyword(keyword, value, true);
			}
			else
			{
				if (minus)
					return false;

				ProcessKeyword(keyword, 0, false);
			}

            // A single space after a control word is part of it and is consumed. Any other
            // delimiter is stepped back. For example, in "\b0\i" the second backslash is left for
            // Read.
            if (ch != (Int32)(' '))
                UnreadChar();

            return true;
		}

		/// <summary>
		/// Finds the keyword, stores its parameter in the shared keyword object, switches the
		/// destination for destination words, and calls the handler for its Target.
		/// </summary>
		private void ProcessKeyword(String name, Int32 value, Boolean assigned)
		{
            Keyword keyword = null;

            if (_keywords.ContainsKey(name))
				keyword = _keywords[name];

			// An unknown word is ignored unless \* came just before it. In that case the group it
			// opens is skipped, with the counter at 1 because that group is already open.
			if (keyword == null)
			{
				if (_marked)
				{
					_mode = Mode.Skip;
					_skipCounter = 1;
					_marked = false;
				}
			}
			else
			{
				_marked = false;

				// In skip mode, only \bin gets through, so binary data inside a skipped group is
				// still consumed as raw bytes. Every other keyword stops here.
				if (_mode == Mode.Skip)
				{
					if (keyword.Target == Target.Format)
						ProcessFormat(keyword);
					else
						return;
				}

				// A ValueKeyword used without a parameter keeps whatever Value it already held.
				if (assigned)
				{
					if (keyword is ValueKeyword)
						((ValueKeyword)keyword).Value = value;

					if (keyword is ToggleKeyword)
					{
						if (value != 0)
							((ToggleKeyword)keyword).Active = true;
						else
							((ToggleKeyword)keyword).Active = false;
					}
				}
				else
				{
					if (keyword is ToggleKeyword)
						((ToggleKeyword)keyword).Active = true;
				}

                // The destination changes before the handler runs, so \pict's handler and every
                // following byte already see destination 99.
                if (keyword is DestinationKeyword)
					ChangeDestination(keyword.Symbol);

				// Target.Skip has no case here: the destination change to 0 above is all those
				// words do.
				switch (keyword.Target)
				{
					case Target.Default:		ProcessDefault(keyword); break;
					case Target.Format:			ProcessFormat(keyword); break;
					case Target.Symbol:			ProcessSymbol(keyword); break;
					case Target.Unicode:		ProcessUnicode(keyword); break;
					case Target.FontTable:		ProcessFontTable(keyword); break;
					case Target.ColorTable:		ProcessColorTable(keyword); break;
					case Target.InfoGroup:		ProcessInfoGroup(keyword); break;
					case Target.DocumentProperties: ProcessDocumentProperties(keyword); break;
					case Target.SectionProperties: ProcessSectionProperties(keyword); break;
					case Target.ParagraphProperties: ProcessParagraphProperties(keyword); break;
					case Target.TableProperties: ProcessTableProperties(keyword); break;
					case Target.CharacterProperties: ProcessCharacterProperties(keyword); break;
					case Target.Field:			ProcessField(keyword); break;
					case Target.Image:			ProcessImage(keyword); break;
				}
			}
		}

		/// <summary>
		/// \rtf needs nothing beyond the change to destination 1 that ProcessKeyword has already
		/// made.
		/// </summary>
		private void ProcessDefault(Keyword keyword)
		{
			;
		}

		/// <summary>
		/// \bin N switches Read into raw mode for the next N bytes.
		/// </summary>
		private void ProcessFormat(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 2:
					{
						_format = Format.Bin;
						_binaryCounter = ((ValueKeyword)keyword).Value;
					}
					break;
			}
		}

		/// <summary>
		/// Handles \* and \' and turns escaped characters and typographic words into plain
		/// characters.
		/// </summary>
		private void ProcessSymbol(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				// Setting the mark lets the next keyword decide whether its group is skipped.
				case 3: _marked = true; break;
				case 4: _format = Format.Hex; break;
				case 5: ProcessChar('-'); break;
				case 6: ProcessChar(':'); break;
				case 7: ProcessChar('\\'); break;
				case 8: ProcessChar('_'); break;
				case 9: ProcessChar('{'); break;
				case 10: ProcessChar('|'); break;
				case 11: ProcessChar('}'); break;
				// \line becomes '\r'. The em and en forms collapse to '-' and the spacing words to
				// ' '.
				case 12: ProcessChar('~'); break;
				case 13: ProcessChar('\r'); break;
				case 14: ProcessChar('\''); break;
				case 15: ProcessChar('\''); break;
				case 16: ProcessChar('"'); break;
				case 17: ProcessChar('"'); break;
				case 18: ProcessChar('\t'); break;
				case 19: ProcessChar('-'); break;
				case 20: ProcessChar('-'); break;
				case 21: ProcessChar(' '); break;
				case 22: ProcessChar(' '); break;
				case 23: ProcessChar(' '); break;
				// The bullet is a code point above 255, so EncodeChar passes it through without
				// charset translation.
				case 24: ProcessChar(0x25CF); break;
			}
		}

		private void ProcessUnicode(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 25:
					{
						_mode = Mode.Skip;
						_skipCounter = 0;
					}
					break;

				case 26:
					break;

				// _unicodeCounter is set here so ProcessChar drops the fallback that follows.
				// Format.Unicode keeps this character itself from being counted as fallback.
				case 27:
					{
						_unicodeCounter = _state.UnicodeCounter;
						_format = Format.Unicode;

						Int32 value = ((ValueKeyword)keyword).Value;

						if (value < 0)
							value += 65536;

						ProcessChar(value);
					}
					break;

				// The value is stored in the state, so it lasts only until the current group
				// closes.
				case 28:
					_state.UnicodeCounter = ((ValueKeyword)keyword).Value;
					break;
			}
		}

		/// <summary>
		/// Builds font table entries and handles the words filed under FontTable. A \f outside the
		/// table selects a font instead.
		/// </summary>
		private void ProcessFontTable(Keyword keyword)
		{
            switch (keyword.Symbol)
			{
                case 30:
					if(_state.Destination == 29)
					{
                        Int32 idx = ((ValueKeyword)keyword).Value;
						// A repeated index keeps its first entry and does not make that entry
						// active.
						if (!_fonts.ContainsKey(idx))
						{
							_activeFont = new Font();
							_fonts.Add(idx, _activeFont);
						}
					}
					else
					{
						ProcessCharacterProperties(keyword);
					}
					break;

                case 109:
					_isRightToLeft = false;
					break;

				case 108:
					_isRightToLeft = true;
					break;

				// Only the language ID 1048 changes the charset. Every other value leaves it as it
				// is.
				case 107:
					int lid = ((ValueKeyword)keyword).Value;

					switch (lid)
					{
						case 1048:
                            _charset = 238;
							break;

						default:
							break;
					}
					break;

				case 31:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Default;
					break;

				case 32:
					if(_activeFont != null)
						_activeFont.Family = FontFamily.Roman;
					break;

				case 33:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Swiss;
					break;

				case 34:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Modern;
					break;

				case 35:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Script;
					break;

				case 36:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Decor;
					break;

				case 37:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Tech;
					break;

				case 38:
					if (_activeFont != null)
						_activeFont.Family = FontFamily.Bidi;
					break;

				// The family and charset words change the font most recently declared. A value
				// above 255 is truncated by the cast to Byte.
				case 39:
					if (_activeFont != null)
						_activeFont.Charset = (Byte)((ValueKeyword)keyword).Value;
					break;

				// Only the index is recorded here. The charset is taken from that font when the
				// font table closes.
				case 40:
					_defaultFontIndex = ((ValueKeyword)keyword).Value;
					break;
			}
		}

		/// <summary>
		/// Each color entry starts out empty and takes its RGB from the \red, \green and \blue
		/// words that follow it.
		/// </summary>
		private void ProcessColorTable(Keyword keyword)
		{
            switch (keyword.Symbol)
			{
                // \colortbl opens entry 0, and ProcessChar adds a new entry for each ';'. For
                // example, {\colortbl;\red255\green0\blue0;} fills entry 1 with red and leaves 0
                // and 2 empty, which matches \cf1.
                case 41:
                    _activeColor = new Color();
                    _colors.Add(_colors.Count, _activeColor);

                    _defaultColorIndex = 0;
                    break;

				// The component values are cast to Byte, so the values above 255 are truncated.
				case 42:
					if (_activeColor != null)
						_activeColor.R = (Byte)((ValueKeyword)keyword).Value;
					break;

				case 43:
					if (_activeColor != null)
						_activeColor.G = (Byte)((ValueKeyword)keyword).Value;
					break;

				case 44:
					if (_activeColor != null)
						_activeColor.B = (Byte)((ValueKeyword)keyword).Value;
					break;
			}
		}
		/// <summary>
		/// The info text is routed by destination in ProcessChar, so the info words need no action
		/// here.
		/// </summary>
		private void ProcessInfoGroup(Keyword keyword)
		{
			;
		}

		/// <summary>
		/// Each document-wide page setting is copied into the section as well, so the current
		/// section follows it until section words override it.
		/// </summary>
		private void ProcessDocumentProperties(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 54:
					_state.Document.TabWidth = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					break;

				case 55:
					_state.Document.PaperWidth = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.PageWidth = _state.Document.PaperWidth;
					_state.Section.Changed = true;
					break;

				case 56:
					_state.Document.PaperHeight = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.PageHeight = _state.Document.PaperHeight;
					_state.Section.Changed = true;
					break;

				case 57:
					_state.Document.LeftMargin = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.LeftMargin = _state.Document.LeftMargin;
					_state.Section.Changed = true;
					break;

				case 58:
					_state.Document.TopMargin = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.TopMargin = _state.Document.TopMargin;
					_state.Section.Changed = true;
					break;

				case 59:
					_state.Document.RightMargin = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.RightMargin = _state.Document.RightMargin;
					_state.Section.Changed = true;
					break;

				case 60:
					_state.Document.BottomMargin = ((ValueKeyword)keyword).Value;
					_state.Document.Changed = true;
					_state.Section.BottomMargin = _state.Document.BottomMargin;
					_state.Section.Changed = true;
					break;

				case 61:
					_state.Document.Landscape = true;
					_state.Document.Changed = true;
					_state.Section.Landscape = _state.Document.Landscape;
					_state.Section.Changed = true;
					break;
			}
		}

		/// <summary>
		/// \sect is passed to the callback. \sectd resets the section to the document values. The
		/// rest set one section value each.
		/// </summary>
		private void ProcessSectionProperties(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 62:
					_callback.OnKeyword(keyword);
					break;

				case 63:
					_state.Section.PageWidth = _state.Document.PaperWidth;
					_state.Section.PageHeight = _state.Document.PaperHeight;
					_state.Section.LeftMargin = _state.Document.LeftMargin;
					_state.Section.TopMargin = _state.Document.TopMargin;
					_state.Section.RightMargin = _state.Document.RightMargin;
					_state.Section.BottomMargin = _state.Document.BottomMargin;
					_state.Section.Landscape = _state.Document.Landscape;
					_state.Section.Changed = true;
					break;

				case 64:
					_state.Section.PageWidth = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 65:
					_state.Section.PageHeight = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 66:
					_state.Section.LeftMargin = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 67:
					_state.Section.TopMargin = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 68:
					_state.Section.RightMargin = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 69:
					_state.Section.BottomMargin = ((ValueKeyword)keyword).Value;
					_state.Section.Changed = true;
					break;

				case 70:
					_state.Section.Landscape = true;
					_state.Section.Changed = true;
					break;
			}
		}

        /// <summary>
        /// Table row and cell ends are only passed to the callback. The paragraph flag \intbl is
        /// tracked separately.
        /// </summary>
        private void ProcessTableProperties(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 82:
					_callback.OnKeyword(keyword);
					break;

				case 83:
					_callback.OnKeyword(keyword);
					break;
			}
		}

		/// <summary>
		/// \par is passed to the callback. \pard resets the paragraph state. The other words set
		/// one property each.
		/// </summary>
		private void ProcessParagraphProperties(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 71:
					_callback.OnKeyword(keyword);
					break;

				case 73:
					_state.Paragraph.InTable = true;
					_state.Paragraph.Changed = true;
					break;

				case 72:
					_state.Paragraph.InTable = false;
					_state.Paragraph.Alignment = ParagraphAlignment.LeftAligned;
					_state.Paragraph.FirstIndent = 0;
					_state.Paragraph.LeftIndent = 0;
					_state.Paragraph.RightIndent = 0;
                    _state.Paragraph.IsRightToLeft = false;
					_state.Paragraph.Changed = true;
					break;

                case 110:
                    _state.Paragraph.IsRightToLeft = true;
                    _state.Paragraph.Changed = true;
                    break;

                case 111:
                    _state.Paragraph.IsRightToLeft = false;
                    _state.Paragraph.Changed = true;
                    break;

                case 74:
					_state.Paragraph.Alignment = ParagraphAlignment.Centered;
					_state.Paragraph.Changed = true;
					break;

				case 75:
					_state.Paragraph.Alignment = ParagraphAlignment.Justified;
					_state.Paragraph.Changed = true;
					break;

				case 76:
					_state.Paragraph.Alignment = ParagraphAlignment.LeftAligned;
					_state.Paragraph.Changed = true;
					break;

				case 77:
					_state.Paragraph.Alignment = ParagraphAlignment.RightAligned;
					_state.Paragraph.Changed = true;
					break;

				case 78:
					_state.Paragraph.Alignment = ParagraphAlignment.Distributed;
					_state.Paragraph.Changed = true;
					break;

				case 80:
					_state.Paragraph.FirstIndent = ((ValueKeyword)keyword).Value;
					_state.Paragraph.Changed = true;
					break;

				case 79:
					_state.Paragraph.LeftIndent = ((ValueKeyword)keyword).Value;
					_state.Paragraph.Changed = true;
					break;

				case 81:
					_state.Paragraph.RightIndent = ((ValueKeyword)keyword).Value;
					_state.Paragraph.Changed = true;
					break;
			}
		}

		/// <summary>
		/// Updates character formatting in the current state. A value of -1 means no font, size or
		/// color has been chosen.
		/// </summary>
		private void ProcessCharacterProperties(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 84:
					_state.Character.Bold = false;
					_state.Character.Italic = false;
					_state.Character.Underline = false;
					_state.Character.Capital = false;
					_state.Character.Subscript = false;
					_state.Character.Superscript = false;
					_state.Character.FontIndex = -1;
					_state.Character.FontSize = -1;
					_state.Character.ColorIndex = -1;
					_state.Character.BackColorIndex = -1;
					_state.Character.Changed = true;
					break;

				case 85:
					_state.Character.Bold = ((ToggleKeyword)keyword).Active;
					_state.Character.Changed = true;
					break;

				case 86:
					_state.Character.Capital = ((ToggleKeyword)keyword).Active;
					_state.Character.Changed = true;
					break;

				case 87:
					_state.Character.BackColorIndex = ((ValueKeyword)keyword).Value;
					_state.Character.Changed = true;
					break;

				case 88:
					_state.Character.ColorIndex = ((ValueKeyword)keyword).Value;
					_state.Character.Changed = true;
					break;

				// Selecting a known font also switches the charset, and _isDBCS becomes true only
				// for the four listed charset values. An unknown index changes only FontIndex.
				case 30:
					_state.Character.FontIndex = ((ValueKeyword)keyword).Value;
					_state.Character.Changed = true;
                    if (_fonts.ContainsKey(_state.Character.FontIndex))
                    {
                        _charset = _fonts[_state.Character.FontIndex].Charset;
                        _isDBCS = _charset == 128 || _charset == 129 || _charset == 134 || _charset == 136;
                    }
					break;

				case 89:
					_state.Character.FontSize = ((ValueKeyword)keyword).Value;
					_state.Character.Changed = true;
					break;

				case 90:
					_state.Character.Italic = ((ToggleKeyword)keyword).Active;
					_state.Character.Changed = true;
					break;

				case 91:
					_state.Character.Subscript = false;
					_state.Character.Superscript = false;
					_state.Character.Changed = true;
					break;

				case 92:
					_state.Character.Subscript = true;
					_state.Character.Changed = true;
					break;

				case 93:
					_state.Character.Superscript = true;
					_state.Character.Changed = true;
					break;

				case 94:
					_state.Character.Underline = ((ToggleKeyword)keyword).Active;
					_state.Character.Changed = true;
					break;

				case 95:
					_state.Character.Underline = false;
					_state.Character.Changed = true;
					break;
			}
		}

		/// <summary>
		/// Text in \fldrslt (97) reaches OnChar through ProcessChar, so the field words need no
		/// action here.
		/// </summary>
		private void ProcessField(Keyword keyword)
		{
			;
		}

		private void ProcessImage(Keyword keyword)
		{
			switch (keyword.Symbol)
			{
				case 98:
					_mode = Mode.Skip;
					_skipCounter = 0;
					break;

				// Each \pict starts with fresh buffers and zeroed sizes, so no value carries over
				// from an earlier picture.
				case 99:
                    _imageStream = new MemoryStream();
                    miostrPict = new System.Text.StringBuilder();
					_picscaleX = 0;
					_picscaleY = 0;
					_imageHeight = 0;
					_imageHeightGoal = 0;
					_imageWidth = 0;
					_imageWidthGoal = 0;
					break;

				case 100:
					break;

				case 101:
					_imageWidth = ((ValueKeyword)keyword).Value;
					break;

				case 102:
					_imageHeight = ((ValueKeyword)keyword).Value;
					break;

				case 103:
					_imageWidthGoal = ((ValueKeyword)keyword).Value;
					break;

				case 104:
					_imageHeightGoal = ((ValueKeyword)keyword).Value;
					break;

				case 105:
					_picscaleX = ((ValueKeyword)keyword).Value;
					break;

				case 106:
					_picscaleY = ((ValueKeyword)keyword).Value;
					break;
			}
		}

		private Char EncodeChar( Int32 ch )
		{
            if( ch <= 255 )
                ch = TextEncoding.GetEncoding( _charset ).Encode( ( byte )ch );

			if (_state.Character.Capital)
				ch = Char.ToUpper( ( Char )ch );

			return (Char)ch;
		}

        /// <summary>
        /// Handles one decoded character or byte: counts down a \bin run, drops Unicode fallbacks,
        /// then routes the result by destination.
        /// </summary>
        private void ProcessChar(Int32 ch)
		{
            // For example, with \bin3 the third byte brings the counter to 0, and the format
            // returns to Default while that byte is still routed below.
            if (_format == Format.Bin)
			{
				_binaryCounter--;

				if (_binaryCounter <= 0)
					_format = Format.Default;
			}

			if (_format == Format.Default || _format == Format.Hex)
			{
				if (_unicodeCounter > 0)
				{
					_unicodeCounter--;
					return;
				}
			}

			if (_format == Format.Unicode)
				_format = Format.Default;

			if (_mode != Mode.Skip)
			{
				switch (_state.Destination)
				{
					case 1:
						{
                            // Right-to-left text, set at character or paragraph level, takes
                            // priority. Otherwise, under a DBCS charset, single bytes are passed
                            // raw with their encoding so the callback can combine byte pairs.
                            if (_isRightToLeft || State.Paragraph.IsRightToLeft)
                                _callback.OnCharRTL(EncodeChar(ch));
                            else if (_isDBCS)
                            {
                                if (ch <= 255)
                                    _callback.OnCharDBCS((Byte)ch, TextEncoding.GetEncoding(_charset));
                                else
                                    _callback.OnChar(EncodeChar(ch));
                            }
                            else
                                _callback.OnChar(EncodeChar(ch));
						}
						break;

					// The visible result of a field is passed on like body text.
					case 97:
						_callback.OnChar(EncodeChar(ch));
						break;

					// Characters in the font table build the name of the active font.
					case 29:
						if (_activeFont != null)
                            _activeFont.ProcessName((Char)ch);
						break;

					// Each ';' in the color table closes one entry and opens the next.
					case 41:
						if (ch == ';')
						{
                            _activeColor = new Color();
                            _colors.Add(_colors.Count, _activeColor);
						}
						break;

					case 46:
						_info.ProcessTitle(EncodeChar(ch));
						break;

					case 47:
						_info.ProcessSubject(EncodeChar(ch));
						break;

					case 48:
						_info.ProcessAuthor(EncodeChar(ch));
						break;

					case 49:
						_info.ProcessManager(EncodeChar(ch));
						break;

					case 50:
						_info.ProcessCompany(EncodeChar(ch));
						break;

					case 51:
						_info.ProcessOperator(EncodeChar(ch));
						break;

					case 52:
						_info.ProcessCategory(EncodeChar(ch));
						break;

					case 53:
						_info.ProcessKeywords(EncodeChar(ch));
						break;

					// Each picture byte is stored twice: raw for Image.FromStream, and as hex text
					// for the EMF rebuild. For example, 31 becomes "1F".
					case 99:
						_imageStream.WriteByte((Byte)ch);

                        miostrPict.Append(ch.ToString("X2"));
						break;
				}
			}
		}

		/// <summary>
		/// How Read and ProcessChar treat the bytes that follow.
		/// </summary>
		private enum Format
		{
			Default = 0,
			Bin = 1,
			Hex = 2,
			Unicode = 3
		}

		/// <summary>
		/// Skip suppresses output until the skipped group closes.
		/// </summary>
		private enum Mode
		{
			Default,
			Skip
		}
	}
}
