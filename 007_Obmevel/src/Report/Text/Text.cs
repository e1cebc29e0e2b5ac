/*
 * Lays out a report paragraph. The Add methods collect inline blocks, and Measure, through Layout
 * and the nested LineBuilder, turns them into lines of measured units sized to the element's
 * width. Measure then places the lines from _marker that fit in the composition's remaining height
 * as one projection area, advances _marker and reports whether lines remain, so repeated calls
 * continue the text on later pages. The line list is built once and kept while pieces are placed.
 * GetStateImpl and SetStateImpl save and restore it together with the layout width and marker, and
 * Reset clears them so the next Measure lays out again.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Projection;
using Obmevel.Report.Text.Blocks;

using P = Obmevel.Report.Projection.Text;

namespace Obmevel.Report.Text
{
	/// <summary>
	/// Paragraph element: inline blocks broken into lines to the element's width. Lines that do
	/// not fit on a page go on the next one, resuming from _marker.
	/// </summary>
	internal class Text : Element, IText, IChain
	{
		/// <summary>
		/// Snapshot used by GetStateImpl and SetStateImpl to roll a measure back. It holds the
		/// element's own line list by reference. Layout always assigns a new list instead of
		/// editing the old one, so a saved snapshot keeps the lines it was taken with.
		/// </summary>
		private class TextState : ElementState
		{
			private List<P.Line> _lines;
			private float _layoutWidth;
			private int _marker;

			public TextState(List<P.Line> lines, float layoutWidth, int marker, Area area)
				: base(area)
			{
				_lines = lines;
				_layoutWidth = layoutWidth;
				_marker = marker;
			}

			public List<P.Line> Lines { get { return _lines; } }
			public float LayoutWidth { get { return _layoutWidth; } }
			public int Marker { get { return _marker; } }
		}

		/// <summary>
		/// Tab stops are this far apart, in points, counted from the start of the line.
		/// </summary>
		private const float TabStop = 36.0f;

		/// <summary>
		/// One instance shared by every Text. The Style getter replaces it with a fresh Style
		/// before handing it out, so edits made through the property never reach the shared
		/// default; GetStyle and layout read it as is.
		/// </summary>
		private static readonly Style _defaultStyle =
			new Style(new Obmevel.Graphics.Fonts.Arial(12), new SolidColorBrush(Colors.Black));

		private Location _location;
		private DataBinding _binding;
		private Style _style;
		private Hyperlink _hyperlink;
		private Width _width;
		private Spacings _spacings;
		private DropCap _dropCap;
		private TextAlignment _alignment;
		private TextFlow _flow;
		private float _indent;
		/// <summary>
		/// Extra gap between consecutive lines. Measure counts it when filling a page, and
		/// LineBuilder counts it when tracking line tops against the drop cap.
		/// </summary>
		private float _interval;
		private Leader _leader;
		private bool _keepSolid;
		private bool _keepWithNext;
		private List<Block> _blocks;

		/// <summary>
		/// Lines of the whole text laid out for _layoutWidth; null until the first measure after a
		/// reset.
		/// </summary>
		private List<P.Line> _lines;
		private P.DropCap _dropCapArea;
		/// <summary>
		/// Width the current _lines were built for. Measure lays out again when a text that has not
		/// started yet gets a different width.
		/// </summary>
		private float _layoutWidth;
		/// <summary>
		/// Index of the first line not yet placed on a page.
		/// </summary>
		private int _marker;

		/// <summary>
		/// No Location is set, so the text flows in the composition. Style, width and spacings
		/// point at shared defaults until a property getter replaces them.
		/// </summary>
		public Text(Report report, IElement parent)
			: base(report, parent)
		{
			_style = _defaultStyle;
			_width = DefaultWidth;
			_spacings = DefaultSpacings;
			_alignment = TextAlignment.Left;
			_flow = TextFlow.LTR;
			_blocks = new List<Block>();
		}

		public Text(Report report, IElement parent, Location location)
			: this(report, parent)
		{
			_location = location;
		}

		/// <summary>
		/// Arial 12 in black, shared by every element that has no style of its own.
		/// </summary>
		public static Style DefaultStyle
		{
			get { return _defaultStyle; }
		}

		public override ElementType Type
		{
			get { return ElementType.Text; }
		}

		public Location Location
		{
			get { return _location; }
		}

		public DataBinding Binding
		{
			get { return _binding; }
			set { _binding = value; }
		}

		public Style Style
		{
			get
			{
				// Swaps the shared default for a copy the caller may change without altering other
				// elements. Assigning null goes back to sharing the default.
				if (_style == _defaultStyle)
					_style = new Style();
				return _style;
			}
			set
			{
				if (value != null)
					_style = value;
				else
					_style = _defaultStyle;
			}
		}

		public Hyperlink Hyperlink
		{
			get { return _hyperlink; }
			set { _hyperlink = value; }
		}

		public Width Width
		{
			get
			{
				// Same copy-on-read rule as Style: the shared DefaultWidth is replaced by an
				// instance of this element's own before it is returned.
				if (_width == DefaultWidth)
					_width = new Width();
				return _width;
			}
			set
			{
				if (value != null)
					_width = value;
				else
					_width = DefaultWidth;
			}
		}

		public Spacings Spacings
		{
			get
			{
				// Same copy-on-read rule for the shared DefaultSpacings.
				if (_spacings == DefaultSpacings)
					_spacings = new Spacings();
				return _spacings;
			}
			set
			{
				if (value != null)
					_spacings = value;
				else
					_spacings = DefaultSpacings;
			}
		}

		public DropCap DropCap
		{
			get { return _dropCap; }
			set { _dropCap = value; }
		}

		public TextAlignment Alignment
		{
			get { return _alignment; }
			set { _alignment = value; }
		}

		public TextFlow Flow
		{
			get { return _flow; }
			set { _flow = value; }
		}

		public float Indent
		{
			get { return _indent; }
			set { _indent = value; }
		}

		public float Interval
		{
			get { return _interval; }
			set { _interval = value; }
		}

		public Leader Leader
		{
			get { return _leader; }
			set { _leader = value; }
		}

		public bool KeepSolid
		{
			get { return _keepSolid; }
			set { _keepSolid = value; }
		}

		public bool KeepWithNext
		{
			get { return _keepWithNext; }
			set { _keepWithNext = value; }
		}

		public List<Block> Blocks
		{
			get { return _blocks; }
		}

		/// <summary>
		/// Returns the field as is, without swapping the shared default for a copy as the Style
		/// property does.
		/// </summary>
		public Style GetStyle()
		{
			return _style;
		}

		public Width GetWidth()
		{
			return _width;
		}

		public Spacings GetSpacings()
		{
			return _spacings;
		}

		public IRun AddLineBreak()
		{
			// A line break is a run holding a single newline, which LineBuilder ends as a terminal
			// line.
			return AddContent("\n", null, null);
		}

		public IRun AddContent(string text)
		{
			return AddContent(text, null, null);
		}

		public IRun AddContent(string text, Style style)
		{
			return AddContent(text, style, null);
		}

		public IRun AddContent(string text, Hyperlink hyperlink)
		{
			return AddContent(text, null, hyperlink);
		}

		/// <summary>
		/// A null text adds nothing: the reader passes an absent Content attribute on as null.
		/// </summary>
		public IRun AddContent(string text, Style style, Hyperlink hyperlink)
		{
			if (text == null)
				return null;
			var run = new Run(this, text, style, hyperlink);
			_blocks.Add(run);
			return run;
		}

		public void AddHTMLContent(string text)
		{
			// Passes this element and the markup to the report's HTML reader.
			_report.HTMLReader.Read(this, text);
		}

		public void AddRTFContent(Stream stream)
		{
			_report.RTFReader.Read(this, stream);
		}

		public IBinder AddBinder(DataBinding binding)
		{
			return AddBinder(binding, null, null);
		}

		public IBinder AddBinder(DataBinding binding, Style style)
		{
			return AddBinder(binding, style, null);
		}

		public IBinder AddBinder(DataBinding binding, Hyperlink hyperlink)
		{
			return AddBinder(binding, null, hyperlink);
		}

		public IBinder AddBinder(DataBinding binding, Style style, Hyperlink hyperlink)
		{
			var binder = new Binder(this, binding, style, hyperlink);
			_blocks.Add(binder);
			return binder;
		}

		public ISpacer AddSpacer(float width, float height)
		{
			return AddSpacer(width, height, null, null);
		}

		public ISpacer AddSpacer(float width, float height, Style style)
		{
			return AddSpacer(width, height, style, null);
		}

		public ISpacer AddSpacer(float width, float height, Hyperlink hyperlink)
		{
			return AddSpacer(width, height, null, hyperlink);
		}

		public ISpacer AddSpacer(float width, float height, Style style, Hyperlink hyperlink)
		{
			var spacer = new Spacer(this, width, height, style, hyperlink);
			_blocks.Add(spacer);
			return spacer;
		}

		public Blocks.IImage AddImage(Obmevel.Graphics.Image image)
		{
			return AddImage(image, null, null, null);
		}

		public Blocks.IImage AddImage(Obmevel.Graphics.Image image, Hyperlink hyperlink)
		{
			return AddImage(image, null, null, hyperlink);
		}

		public Blocks.IImage AddImage(Obmevel.Graphics.Image image, float? width, float? height)
		{
			return AddImage(image, width, height, null);
		}

		public Blocks.IImage AddImage(Obmevel.Graphics.Image image, float? width, float? height, Hyperlink hyperlink)
		{
			var block = new Blocks.Image(this, image, width, height, hyperlink);
			_blocks.Add(block);
			return block;
		}

		public Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
		{
			return AddMetafile(metafile, null, null);
		}

		public Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, Hyperlink hyperlink)
		{
			return AddMetafile(metafile, null, hyperlink);
		}

		public Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float? width)
		{
			return AddMetafile(metafile, width, null);
		}

		public Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float? width, Hyperlink hyperlink)
		{
			var block = new Blocks.Metafile(this, metafile, width, hyperlink);
			_blocks.Add(block);
			return block;
		}

		public IPlot AddPlot(IDrawing drawing, float width, float height)
		{
			return AddPlot(drawing, width, height, null);
		}

		public IPlot AddPlot(IDrawing drawing, float width, float height, Hyperlink hyperlink)
		{
			var plot = new Plot(this, drawing, width, height, hyperlink);
			_blocks.Add(plot);
			return plot;
		}

		public IFlowControl AddFlowControl(TextFlowControl control)
		{
			var block = new FlowControl(this, control);
			_blocks.Add(block);
			return block;
		}

		public void Clear()
		{
			_blocks.Clear();
		}

		public void Remove(IBlock block)
		{
			// The argument must be a Block. List.Remove takes out only its first occurrence and
			// ignores a block that is not in the list.
			_blocks.Remove((Block)block);
		}

		public IBlock Find(Predicate<IBlock> match)
		{
			foreach (var block in _blocks)
			{
				if (match(block))
					return block;
			}
			return null;
		}

		public IBlock Find(Func<IBlock, int, bool> match)
		{
			// The index passed to match is the block's position in the whole list, so blocks that
			// do not match are counted too.
			int index = 0;
			foreach (var block in _blocks)
			{
				if (match(block, index))
					return block;
				index++;
			}
			return null;
		}

		public List<IBlock> Select(Predicate<IBlock> match)
		{
			var blocks = new List<IBlock>();
			// Keeps the matching blocks in list order.
			Perform(match, block => blocks.Add(block));
			return blocks;
		}

		public List<IBlock> Select(Func<IBlock, int, bool> match)
		{
			var blocks = new List<IBlock>();
			Perform(match, block => blocks.Add(block));
			return blocks;
		}

		public void Perform(Predicate<IBlock> match, Action<IBlock> action)
		{
			foreach (var block in _blocks)
			{
				if (match(block))
					action(block);
			}
		}

		public void Perform(Func<IBlock, int, bool> match, Action<IBlock> action)
		{
			int index = 0;
			foreach (var block in _blocks)
			{
				if (match(block, index))
					action(block);
				index++;
			}
		}

		/// <summary>
		/// Places the lines from _marker that fit in the room left. Returns None when not one line
		/// fits (on a fresh page the first line is placed anyway), or when a KeepSolid text would
		/// be split; Some when lines remain for the next page; All when the text is done.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			// The Default width is the scene width less the left and right spacings. Relative
			// takes a percentage of that: scene 500, spacings 20 and 20, value 50 gives 230.
			// Direct is used as given.
			float width = 0.0f;
			switch (_width.Type)
			{
				case WidthType.Default:
					width = composition.Scene.Width - _spacings.Left - _spacings.Right;
					break;
				case WidthType.Direct:
					width = ((DirectWidth)_width).Value;
					break;
				case WidthType.Relative:
					width = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value / 100.0f;
					break;
			}
			// Spacings wider than the scene would give a negative width, so it is held at zero.
			if (width < 0.0f)
				width = 0.0f;

			// A text that has started on an earlier page keeps its lines, so the rest follows
			// on from where it stopped.
			if (_lines == null || (_marker == 0 && width != _layoutWidth))
				Layout(graphics, width);

			// Height left for this piece: the composition's residual height less this element's
			// own top and bottom spacings.
			float room = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
			var area = new P.Text(this);
			float height = 0.0f;
			// With no blocks and no binding the line list is empty. Nothing is placed, and the
			// result is All with zero height, or with the drop cap's height.
			int count = _lines.Count;
			int i = _marker;
			while (i < count)
			{
				float lineHeight = _lines[i].Height;
				// Each line after the first one of this piece adds the interval. Lines of 14 with
				// interval 2 in room 100 take 14 + 16 × 5 = 94; a seventh line would need 110, so
				// six are placed.
				if (i > _marker)
					lineHeight += _interval;
				// A text with a Location is placed at fixed coordinates, so it gets no room check
				// and places all remaining lines.
				if (_location == null && height + lineHeight > room)
					break;
				height += lineHeight;
				area.Lines.Add(_lines[i]);
				i++;
			}

			if (i < count)
			{
				// A KeepSolid text that would be split returns None without touching _marker, so
				// the caller can move it whole. With breakApart it is split anyway.
				if (_keepSolid && !breakApart)
					return MeasureResult.None;
				// No line fit. Without breakApart the caller may try a fresh page. With it, one
				// line is placed even though it overflows, so the text still advances.
				if (i == _marker)
				{
					if (!breakApart)
						return MeasureResult.None;
					height += _lines[i].Height;
					area.Lines.Add(_lines[i]);
					i++;
				}
			}

			// The drop cap stands beside the first lines, so only the first piece gets it.
			if (_marker == 0 && _dropCapArea != null)
			{
				area.DropCap = _dropCapArea;
				if (height < _dropCapArea.Height)
					height = _dropCapArea.Height;
			}

			// The area starts at the scene's top-left corner; the offsets below move it into
			// place.
			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top;
			area.Width = width;
			area.Height = height;
			area.Spacings = _spacings;

			if (_location != null)
			{
				// Location offsets are relative to the scene and carry the rotation angle.
				area.Left += _location.Left;
				area.Top += _location.Top;
				area.Angle = _location.Angle;
			}
			else
			{
				// Flowed text sits below what the composition has already filled, inside its own
				// spacings.
				area.Left += _spacings.Left;
				area.Top += composition.ActiveHeight + _spacings.Top;
			}
			area.ResetScene();
			// Only the first piece is aligned with the first-line indent.
			area.Align(_marker == 0 ? _indent : 0.0f);

			composition.Content.Add(area);
			// _area keeps the first piece placed since the last reset.
			if (_area == null)
				_area = area;

			// Only flowed text uses up vertical room; a located text leaves ActiveHeight as it is.
			if (_location == null)
				composition.ActiveHeight += height + _spacings.Top + _spacings.Bottom;

			// The next call starts at the first line not placed here.
			_marker = i;
			return i < count ? MeasureResult.Some : MeasureResult.All;
		}

		/// <summary>
		/// Breaks the blocks into lines of the given width. Words wrap at spaces; a word longer
		/// than a whole line is broken between characters.
		/// </summary>
		private void Layout(IGraphics graphics, float width)
		{
			// A new list is made rather than clearing the old one, so states saved earlier keep
			// their lines.
			_lines = new List<P.Line>();
			_layoutWidth = width;
			_dropCapArea = null;

			var builder = new LineBuilder(this, graphics, width);

			if (_dropCap != null)
			{
				// The drop cap uses its own style or the text's. It is measured with the variant
				// font where one is set and with no character spacing. Its box is the character's
				// width and the font height, each with the drop cap's spacings added.
				var style = _dropCap.Style != null ? _dropCap.Style : _style;
				var spacings = _dropCap.GetSpacings();
				graphics.Font = style.FontVariant != FontVariant.Normal ? style.GetFont() : style.Font;
				graphics.CharSpacing = 0.0f;
				_dropCapArea = new P.DropCap(_dropCap);
				_dropCapArea.Width = graphics.CharWidth(_dropCap.Char) + spacings.Left + spacings.Right;
				_dropCapArea.Height = graphics.FontMetrics.Height + spacings.Top + spacings.Bottom;
				builder.SetDropCap(_dropCapArea.Width, _dropCapArea.Height);
			}

			// The bound value comes before the blocks, in the text's own style.
			if (_binding != null)
				builder.AddText(_binding.EvaluateToString(this), _style, null);

			foreach (var block in _blocks)
			{
				// A block without a style of its own uses the text's.
				var style = block.Style != null ? block.Style : _style;
				switch (block.Type)
				{
					case BlockType.Run:
						builder.AddText(((Run)block).Text, style, block.Hyperlink);
						break;
					case BlockType.Binder:
						builder.AddText(((Binder)block).GetValue(), style, block.Hyperlink);
						break;
					case BlockType.Spacer:
						var spacer = (Spacer)block;
						builder.AddSpacer(spacer.Width, spacer.Height, style, block.Hyperlink);
						break;
					case BlockType.Image:
						var image = (Blocks.Image)block;
						var ips = image.GetSpacings();
						// Objects enter the line with their outer size, spacings included.
						builder.AddObject(new P.Image(image, block.Hyperlink),
							image.GetWidth() + ips.Left + ips.Right, image.GetHeight() + ips.Top + ips.Bottom);
						break;
					case BlockType.Metafile:
						var metafile = (Blocks.Metafile)block;
						var spacings = metafile.GetSpacings();
						builder.AddObject(new P.Metafile(metafile, block.Hyperlink),
							metafile.GetWidth() + spacings.Left + spacings.Right, metafile.GetHeight() + spacings.Top + spacings.Bottom);
						break;
					case BlockType.Plot:
						var plot = (Plot)block;
						var pps = plot.GetSpacings();
						builder.AddObject(new P.Plot(plot, block.Hyperlink),
							plot.Width + pps.Left + pps.Right, plot.Height + pps.Top + pps.Bottom);
						break;
				}
			}

			// The leader is the last unit, after all content.
			if (_leader != null)
				builder.AddLeader(_leader.Style != null ? _leader.Style : _style, _leader.Hyperlink);

			// Closes the last open line and copies the finished lines into _lines.
			builder.Finish(_lines);
		}

		protected override IElementState GetStateImpl()
		{
			// Captures the lines, layout width, marker and first area so SetStateImpl can return
			// to this point.
			return new TextState(_lines, _layoutWidth, _marker, _area);
		}

		protected override void SetStateImpl(IElementState state)
		{
			var textState = (TextState)state;
			_lines = textState.Lines;
			_layoutWidth = textState.LayoutWidth;
			_marker = textState.Marker;
			base.SetStateImpl(state);
		}

		public override void Reset()
		{
			// With the lines gone and the marker at zero, the next Measure lays the text out from
			// the start.
			_lines = null;
			_dropCapArea = null;
			_marker = 0;
			base.Reset();
		}

		public override void Process(IVisitor visitor)
		{
			// The visitor sees the text, then each block in order, then the exit call.
			visitor.Process((IText)this);
			foreach (var block in _blocks)
				block.Process(visitor);
			visitor.Exit((IText)this);
		}

		/// <summary>
		/// Fills lines unit by unit. Units are measured with the style's font as they are added;
		/// a line's height and baseline are settled when it is closed.
		/// </summary>
		private class LineBuilder
		{
			private readonly Text _text;
			private readonly IGraphics _graphics;
			private readonly float _width;
			private readonly List<P.Line> _done;
			private P.Line _line;
			/// <summary>
			/// Width already used on the open line.
			/// </summary>
			private float _x;
			/// <summary>
			/// Width the open line may hold: the full width less any drop cap offset, and less the
			/// indent on the first LTR line.
			/// </summary>
			private float _room;
			/// <summary>
			/// Sum of closed line heights and intervals, that is, the top of the next line. Open
			/// compares it with the drop cap height.
			/// </summary>
			private float _top;
			/// <summary>
			/// True when the last line was closed by a wrap, so leading spaces of the next line are
			/// dropped.
			/// </summary>
			private bool _wrapped;
			private float _dropCapWidth;
			private float _dropCapHeight;
			// Ascent and height of the style last used, for lines that hold no units.
			private float _ascent;
			private float _height;

			public LineBuilder(Text text, IGraphics graphics, float width)
			{
				_text = text;
				_graphics = graphics;
				_width = width;
				_done = new List<P.Line>();
				// Sets the measuring font and metrics up front, so an empty line closed before any
				// text still gets a height.
				SetFont(text._style);
			}

			public void SetDropCap(float width, float height)
			{
				_dropCapWidth = width;
				_dropCapHeight = height;
			}

			public void AddText(string value, Style style, Hyperlink hyperlink)
			{
				SetFont(style);
				int i = 0, n = value.Length;
				while (i < n)
				{
					char ch = value[i];
					if (ch == '\n')
					{
						// A newline closes the open line, or an empty one, as terminal. An empty
						// line takes the current style's height.
						Open();
						Close(true);
						i++;
					}
					else if (ch == '\r')
					{
						// Carriage returns are skipped, so "\r\n" ends one line.
						i++;
					}
					else if (ch == ' ')
					{
						Open();
						// Spaces that a wrap carried over are dropped from the new line.
						if (!(_wrapped && _line.Units.Count == 0))
						{
							var space = new P.Space(style, hyperlink);
							// Spaces never force a wrap (Add with false), so trailing spaces may
							// run past the room. Close keeps them out of the active width.
							space.Width = _graphics.CharWidth(' ') + style.WordSpacing;
							Add(space, false);
						}
						i++;
					}
					else if (ch == '\t')
					{
						Open();
						var tab = new P.Tab(style, hyperlink);
						// Position from the line's start, counting the drop cap offset and the
						// first-line indent. At 50 the tab is 36 − 14 = 22 wide and ends at 72; at
						// 72 it is a full 36, so a tab is never empty.
						float x = _x + (_width - _room);
						tab.Width = TabStop - x % TabStop;
						Add(tab, false);
						i++;
					}
					else
					{
						int start = i;
						// A word is a run of characters up to the next space, newline, carriage
						// return or tab.
						while (i < n && value[i] != ' ' && value[i] != '\n' && value[i] != '\r' && value[i] != '\t')
							i++;
						AddWord(value.Substring(start, i - start), style, hyperlink);
					}
				}
			}

			public void AddSpacer(float width, float height, Style style, Hyperlink hyperlink)
			{
				SetFont(style);
				var spacer = new P.Spacer(style, hyperlink);
				spacer.Width = width;
				// A spacer with a height sits on the baseline with that height. Otherwise Add
				// gives it the current font's ascent and height.
				if (height > 0.0f)
				{
					spacer.Ascent = height;
					spacer.Height = height;
				}
				Add(spacer, true);
			}

			/// <summary>
			/// Image, metafile or plot box of the given outer size.
			/// </summary>
			public void AddObject(P.Unit unit, float width, float height)
			{
				unit.Width = width;
				unit.Height = height;
				Add(unit, true);
			}

			public void AddLeader(Style style, Hyperlink hyperlink)
			{
				SetFont(style);
				Open();
				var leader = new P.Leader(style, hyperlink);
				// The leader is zero wide here and is added without a wrap check, with the current
				// font's metrics.
				leader.Width = 0.0f;
				leader.Ascent = _ascent;
				leader.Height = _height;
				_line.Units.Add(leader);
			}

			public void Finish(List<P.Line> lines)
			{
				// If no line was ever opened, no line is added.
				if (_line != null)
					Close(true);
				lines.AddRange(_done);
			}

			private void AddWord(string word, Style style, Hyperlink hyperlink)
			{
				while (word.Length > 0)
				{
					Open();
					// Width of the rest of the word measured as one string, so kerning and
					// character spacing are included.
					float w = _graphics.StringWidth(word);
					// Words just before, with no space between, are earlier runs of this word
					// (a style change inside it) and wrap with it.
					var units = _line.Units;
					int start = units.Count;
					float before = 0.0f;
					// start ends at the first of those earlier runs, and before holds their width.
					while (start > 0 && units[start - 1].Type == P.UnitType.Word)
						before += units[--start].Width;
					// The word overflows and something other than spaces precedes its runs. The
					// runs move to a new line with it, and the loop tries again.
					if (_x + w > _room && HasActive(start))
					{
						var carried = units.GetRange(start, units.Count - start);
						units.RemoveRange(start, carried.Count);
						Close(false);
						foreach (var run in carried)
							Add(run, false);
						continue;
					}
					string piece = word;
					// Even the word's runs alone would exceed the room, so the word must be broken
					// between characters.
					if (before + w > _room)
					{
						// Alone on its line and still too long: keep as many characters as fit,
						// at least one where no earlier run of the word is on the line.
						int k = start < units.Count ? 0 : 1;
						// k starts at 1 when the word begins this line, so at least one character
						// is placed even if it alone is too wide; without this the loop could
						// never end.
						float pw = k == 1 ? _graphics.CharWidth(word[0]) : 0.0f;
						while (k < word.Length && pw + _graphics.CharWidth(word[k]) <= _room - _x)
						{
							pw += _graphics.CharWidth(word[k]);
							k++;
						}
						// Earlier runs fill the line and no character fits after them, so the line
						// is closed and the loop retries on a fresh line.
						if (k == 0)
						{
							Close(false);
							continue;
						}
						piece = word.Substring(0, k);
						// The piece is measured again as a string, so its width may differ from
						// the sum of its character widths.
						w = _graphics.StringWidth(piece);
					}
					var unit = new P.Word(style, hyperlink);
					unit.Text = piece;
					unit.Width = w;
					unit.Ascent = _ascent;
					unit.Height = _height;
					_line.Units.Add(unit);
					_x += w;
					word = word.Substring(piece.Length);
					// What is left of the word goes on the next line. With room 100, a
					// 25-character word of 10-point characters on an empty line places 10
					// characters, wraps, places 10 more, wraps and places 5.
					if (word.Length > 0)
						Close(false);
				}
			}

			private void Add(P.Unit unit, bool wrap)
			{
				Open();
				// A unit wraps only when it overflows and the line holds something other than
				// spaces, so one wide object alone stays on its line.
				if (wrap && _x + unit.Width > _room && HasActive(_line.Units.Count))
				{
					Close(false);
					Open();
				}
				// Images, metafiles and plots keep their box height. Other units with no height
				// take the current font's ascent and height.
				if (unit.Type != P.UnitType.Image && unit.Type != P.UnitType.Metafile && unit.Type != P.UnitType.Plot)
				{
					if (unit.Height == 0.0f)
					{
						unit.Ascent = _ascent;
						unit.Height = _height;
					}
				}
				_line.Units.Add(unit);
				_x += unit.Width;
			}

			/// <summary>
			/// Sets the measuring font. Sub- and superscript take the half-size font; the
			/// superscript's top meets the full font's, the subscript drops below the baseline
			/// by the full font's descent.
			/// </summary>
			private void SetFont(Style style)
			{
				_graphics.Font = style.Font;
				var full = _graphics.FontMetrics;
				// Example: full ascent 10 and height 12, half-size ascent 5 and height 6. A
				// superscript gets ascent 10, so its top meets the full font's top. A subscript
				// gets 5 − 2 = 3, which puts its bottom 3 below the baseline.
				if (style.FontVariant != FontVariant.Normal)
				{
					_graphics.Font = style.GetFont();
					var small = _graphics.FontMetrics;
					_height = small.Height;
					if (style.FontVariant == FontVariant.Superscript)
						_ascent = full.Ascent;
					else
						_ascent = small.Ascent - (full.Height - full.Ascent);
				}
				else
				{
					_ascent = full.Ascent;
					_height = full.Height;
				}
				_graphics.CharSpacing = style.CharSpacing;
			}

			private bool HasActive(int count)
			{
				// True if any of the first count units is not a space.
				for (int k = 0; k < count; k++)
				{
					if (_line.Units[k].Type != P.UnitType.Space)
						return true;
				}
				return false;
			}

			private void Open()
			{
				// Only one line is open at a time, and repeated calls reuse it.
				if (_line != null)
					return;
				_line = new P.Line();
				_x = 0.0f;
				// Lines that start above the drop cap's bottom are shifted right by its width.
				// With drop cap height 30 and lines of 14 with no interval, the lines with tops 0,
				// 14 and 28 are shifted and the line at 42 is not.
				float offset = _top < _dropCapHeight ? _dropCapWidth : 0.0f;
				_line.Offset = offset;
				_line.Width = _width - offset;
				_room = _width - offset;
				// The first line is shortened by the first-line indent.
				if (_done.Count == 0 && _text._flow == TextFlow.LTR)
					_room -= _text._indent;
			}

			/// <summary>
			/// Settles the line's active range, baseline and height. Boxes aligned to the
			/// baseline rise above it; Top, Middle and Bottom boxes sit in the line's height.
			/// Each box's Ascent is then set to its offset from the line's top, as drawing reads
			/// it.
			/// </summary>
			private void Close(bool terminal)
			{
				var line = _line;
				var units = line.Units;
				float x = 0.0f;
				float ascent = 0.0f;
				float descent = 0.0f;
				bool text = false;
				for (int k = 0; k < units.Count; k++)
				{
					var unit = units[k];
					x += unit.Width;
					if (unit.Type != P.UnitType.Space)
					{
						// ActiveStart and ActiveEnd mark the first and last non-space units.
						// ActiveWidth is the width up to the last one, so trailing spaces do not
						// count.
						if (line.ActiveEnd == -1)
							line.ActiveStart = k;
						line.ActiveEnd = k;
						line.ActiveWidth = x;
					}
					var alignment = GetAlignment(unit);
					if (alignment == null)
					{
						// Text-like units share one baseline, and the line takes their largest
						// ascent and descent.
						text = true;
						ascent = Math.Max(ascent, unit.Ascent);
						descent = Math.Max(descent, unit.Height - unit.Ascent);
					}
					else if (alignment == BaselineAlignment.Baseline)
					{
						// Baseline-aligned objects rise their full height above the baseline and
						// add no descent.
						ascent = Math.Max(ascent, unit.Height);
					}
				}
				if (!text && units.Count == 0)
				{
					// An empty line, such as the blank one from a double newline, uses the current
					// font's metrics.
					ascent = _ascent;
					descent = _height - _ascent;
				}
				float height = ascent + descent;
				foreach (var unit in units)
				{
					var alignment = GetAlignment(unit);
					// Top, Middle and Bottom objects only need the line to be tall enough. Text
					// with ascent 10 and descent 3 plus a Middle image 60 high gives height 60 and
					// places the image at (60 − 60) / 2 = 0. A Baseline image 40 high gives ascent
					// 40 and height 43 instead.
					if (alignment != null && alignment != BaselineAlignment.Baseline)
						height = Math.Max(height, unit.Height);
				}
				foreach (var unit in units)
				{
					switch (GetAlignment(unit))
					{
						case BaselineAlignment.Baseline:
							unit.Ascent = ascent - unit.Height;
							break;
						case BaselineAlignment.Top:
							unit.Ascent = 0.0f;
							break;
						case BaselineAlignment.Middle:
							unit.Ascent = (height - unit.Height) / 2.0f;
							break;
						case BaselineAlignment.Bottom:
							unit.Ascent = height - unit.Height;
							break;
					}
				}
				line.Ascent = ascent;
				line.Height = height;
				line.Terminal = terminal;
				_done.Add(line);
				// Advances the top used for drop cap checks by the line height plus the interval.
				_top += height + _text._interval;
				_line = null;
				// A non-terminal close is a wrap.
				_wrapped = !terminal;
			}

			/// <summary>
			/// Null marks a text-like unit; objects report their block's alignment.
			/// </summary>
			private static BaselineAlignment? GetAlignment(P.Unit unit)
			{
				switch (unit.Type)
				{
					case P.UnitType.Image:
						return ((P.Image)unit).Value.Alignment;
					case P.UnitType.Metafile:
						return ((P.Metafile)unit).Value.Alignment;
					case P.UnitType.Plot:
						return ((P.Plot)unit).Value.Alignment;
				}
				return null;
			}
		}
	}
}
