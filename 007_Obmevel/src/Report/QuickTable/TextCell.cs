using System;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.QuickText;
using Obmevel.Report.QuickText;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Text cell.
	/// </summary>
	internal class TextCell : Cell, ITextCell
	{
		private string _content;
		private Font _font;
		private Brush _brush;
		private float _indent;
		private float _interval;
		
		private UnitCollection _units;
		/// <summary>
		/// Index of the first unit not yet laid out. It carries the split point between pages and
		/// returns to 0 on Reset.
		/// </summary>
		private int _marker;
		
		/// <summary>
		/// Creates a new instance of TextCell.
		/// </summary>
		public TextCell(Report report, Row row, string content):base(report, row)
		{
			_font = Obmevel.Graphics.Fonts.Arial;
			_brush = Obmevel.Graphics.Brushes.Black;
			_content = content;
		}

		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTableTextCell;
			}
		}

		/// <summary>
		/// Gets a content of the cell.
		/// </summary>
		public string Content
		{
			get
			{
				return _content;
			}
		}
		
		/// <summary>
		/// Gets or sets a font of the content.
		/// </summary>
		public Font Font
		{
			get
			{
				return _font;
			}
			set
			{
				if (value == null)
					throw new ArgumentNullException();
				
				_font = value;
			}
		}

		/// <summary>
		/// Gets or sets a brush of the content.
		/// </summary>
		public Brush Brush
		{
			get
			{
				return _brush;
			}
			set
			{
				if (value == null)
					throw new ArgumentNullException();
				
				_brush = value;
			}
		}

		/// <summary>
		/// Gets or sets a text line indent.
		/// </summary>
		public float Indent
		{
			get
			{
				return _indent;
			}
			set
			{
				_indent = value;
			}
		}

		/// <summary>
		/// Gets or sets a text line interval.
		/// </summary>
		public float Interval
		{
			get
			{
				return _interval;
			}
			set
			{
				_interval = value;
			}
		}

		/// <summary>
		/// Measures a visual size of the content.
		/// </summary>
		/// <param name="composition">A <see cref="Composition"/> instance.</param>
		/// <param name="graphics">An <see cref="IGraphics"/> instance.</param>
		/// <param name="mode"><see cref="MeasureMode"/> enumeration constant.</param>
		/// <returns><see cref="MeasureResult"/> enumeration constant.</returns>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			QuickTextComposition area = null;
			
			//измерение
			graphics.Font = _font;
			// Font and char spacing are set before the loop because units are composed and
			// measured against this graphics state.
			graphics.CharSpacing = 0.0f;
			
			while(true)
			{
				switch(_state)
				{
					case MeasureState.Start:
						_freshBreak = false;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							case MeasureMode.Flush:
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						// Units are composed once per measuring pass. End clears them, so a later
						// Measure composes them again from the content while _marker keeps the
						// position.
						if (_units == null) _units = QuickText.QuickText.ComposeUnits(_content, graphics);
						break;
						
					case MeasureState.FreshBreak:
						_freshBreak = true;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							case MeasureMode.Flush:
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						break;
						
					case MeasureState.CheckOffset:
						
						// The text height is not known yet, so only the vertical spacings must fit
						// here.
						float actualHeight = _spacings.Top + _spacings.Bottom; //высоту текста вычислим позже
						if (composition.Scene.Height < actualHeight)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						
						_state = MeasureState.Create;
						break;

					case MeasureState.Create:
						area = new QuickTextComposition(_font, _brush);
						area.Parent = composition;
						area.Left = composition.Scene.Left + _spacings.Left;
						area.Top = composition.Scene.Top + _spacings.Top;
						area.Width = _activeWidth - _spacings.Left - _spacings.Right;
						// The area takes all remaining scene height and is trimmed by
						// ResidualHeight after the lines are composed.
						area.Height = composition.Scene.Height - _spacings.Top - _spacings.Bottom;
						area.Borders = _borders;
						area.Spacings = _spacings;
						area.Paddings = _paddings;
						area.Background = _background;
						area.ResetScene();

						if (mode == MeasureMode.Normal)
							_state = MeasureState.Layout;
						else
							_state = MeasureState.Flush;

						break;
						
					case MeasureState.Layout:
						
						bool breakContent = false;
						// A local copy, so the stored marker advances only when this page's lines
						// are committed. After a BreakBefore it stays where it was.
						int marker = _marker;
						MeasureResult result = QuickText.QuickText.ComposeBody(area, graphics, _units, _indent, _interval, ref marker, false);
						
						if (result != MeasureResult.Ok)
						{
							// On a fresh page there is no better place to wait for. The partial
							// lines are dropped and the body is composed again with the last
							// argument true, placing what fits instead of breaking again.
							if (_freshBreak && result == MeasureResult.BreakBefore)
							{
								//бросим все строки, будем рисовать то что есть
								area.Lines.Clear();
								marker = _marker;
								QuickText.QuickText.ComposeBody(area, graphics, _units, _indent, _interval, ref marker, true);
							}
							else
							{
								if (result == MeasureResult.BreakBefore)
								{
									_state = MeasureState.FreshBreak;
									return MeasureResult.BreakBefore;
								}

								// Some lines fit. They are kept and ContentBreak is returned, so
								// the rest continues on the next page from the advanced marker.
								breakContent = true;
							}
						}
						
						composition.Content.Add(area);
						
						if (area.ResidualHeight > 0.0f)
							area.Height -= area.ResidualHeight;
						
						area.ResetScene();
						
						// First and Last tell Align whether this fragment opens or closes the
						// text. Last holds only when every unit has been used.
						area.First = _marker == 0;
						area.Last = marker == _units.Count;
						_marker = marker;
						
						if (breakContent)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.ContentBreak;
						}
						
						_state = MeasureState.End;
						break;

					case MeasureState.Flush:
						
						int flushMarker = _marker;
						// Flush modes compose the remaining units with the last argument true and
						// never report a break.
						QuickText.QuickText.ComposeBody(area, graphics, _units, _indent, _interval, ref flushMarker, true);
						
						composition.Content.Add(area);
						
						if (area.ResidualHeight > 0.0f)
							area.Height -= area.ResidualHeight;
						
						area.ResetScene();
						
						area.First = _marker == 0;
						area.Last = flushMarker == _units.Count;
						_marker = flushMarker;

						_state = MeasureState.End;
						break;
						
					case MeasureState.End:
						_units = null;
						return MeasureResult.Ok;
				}
			}
		}

		/// <summary>
		/// Notifies a cell to align its content after all measure iterations.
		/// </summary>
		/// <param name="area">A flushed content area instance.</param>
		public override void Align(Area area)
		{
			if (area is QuickTextComposition)
			{
				QuickTextComposition composition = (QuickTextComposition)area;
				QuickText.QuickText.Align(composition, _indent, _interval, _alignment.Horizontal, _alignment.Vertical, composition.First, composition.Last);
				
				// The composition is attached only when the report has a file buffer.
				if (_report.FileBuffer != null)
					composition.Attach(_report.FileBuffer);
			}
		}

		/// <summary>
		/// Resets the element to the begin state.
		/// </summary>
		public override void Reset()
		{
			_units = null;
			_marker = 0;
			
			base.Reset();
		}

		/// <summary>
		/// Processes an element by visitor.
		/// </summary>
		/// <param name="visitor"><see cref="Visitor"/> instance.</param>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}
	}
}
