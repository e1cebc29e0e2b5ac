/*
 * Lays out a bulleted or numbered list of text items, possibly across several areas. Measure is a
 * resumable state machine: each call continues from the stored state and from _marker, the index
 * of the first item not yet placed. After a BreakBefore or ContentBreak, the caller can move to a
 * new area and call again. Each pass wraps the items in a child Composition inset by the list's
 * spacings and measures each Item into it with Interval between neighbours. It then adds that
 * child to the parent and grows the parent's ActiveHeight. Reset rewinds the items and _marker
 * before a new layout.
 */
using System;
using System.Diagnostics;

using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.QuickText;
using Obmevel.Utils;

namespace Obmevel.Report.QuickList
{
	/// <summary>
	/// Элемент, содержащий список.
	/// </summary>
	internal class QuickList:
		Block,
		IQuickList
	{
		private Font _font;
		private Brush _brush;
		private bool _numbered;
		private float _interval;
		private ItemCollection _items;
		private bool _keepSolid;
		/// <summary>
		/// Index of the first item still to be laid out. It survives between Measure calls so that
		/// a list split across areas resumes where it stopped, and only Reset sets it back to 0.
		/// </summary>
		private int _marker;










		/// <summary>
		/// Инициализирует новый экземпляр типа QuickList.
		/// </summary>
		/// <param name="report">Отчет.</param>
		public QuickList(Report report):
			base(report)
		{
			_font = Fonts.Arial;
			_brush = Brushes.Black;
			_interval = 5;
			_items = new ItemCollection();
		}










		#region IQuickList
		/// <summary>
		/// Возвращает тип элемента отчета.
		/// </summary>
		public override ElementType Type{
			get{return ElementType.QuickList;}
		}


		/// <summary>
		/// Возвращает или задает шрифт, которым рисуется текст элементов списка.
		/// </summary>
		public Font Font{
			get{return _font;}
			set{
				// Null is refused because Measure and each Item assign this font to the graphics
				// before measuring text.
				if(value == null) throw new ArgumentNullException();
				_font = value;
			}
		}


		/// <summary>
		/// Возвращает или задает кисть, которой рисуется текст элементов списка.
		/// </summary>
		public Brush Brush{
			get{return _brush;}
			set{
				if(value == null) throw new ArgumentNullException();
				_brush = value;
			}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что перед каждым элементом списка нужно отображать его порядковый номер, иначе отображается маркер.
		/// </summary>
		public bool Numbered{
			get{return _numbered;}
			set{_numbered = value;}
		}


		/// <summary>
		/// Возвращает или задает интервал между элементами списка.
		/// </summary>
		public float Interval{
			get{return _interval;}
			set{_interval = value;}
		}


		/// <summary>
		/// Возвращает коллекцию элементов списка.
		/// </summary>
		public ItemCollection Items{
			get{return _items;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что список должен быть цельным.
		/// </summary>
		public bool KeepSolid{
			get{return _keepSolid;}
			set{_keepSolid = value;}
		}






		/// <summary>
		/// Добавляет новый элемент списка.
		/// </summary>
		/// <param name="text">Текст элемента списка.</param>
		/// <exception cref="ArgumentNullException"><paramref name="text"/> имеет пустую ссылку.</exception>
		public IItem AddItem(string text)
		{
			if(text == null) throw new ArgumentNullException("text");
			Item item = new Item(_report, this, text);
			_items.Add(item);
			return item;
		}
		#endregion










		/// <summary>
		/// Получает набор сцен.
		/// </summary>
		/// <param name="composition">Область разметки.</param>
		/// <param name="graphics">Графическое представление.</param>
		/// <param name="mode">Режим разметки.</param>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			// Child area for the items. It is built in Create, and only Create sets the Layout or
			// Flush states, so it is never used unset.
			Composition composite = null;
			graphics.Font = _font;
			graphics.CharSpacing = 0;

			for(;;){switch(_state){
			case MeasureState.Start:
				_freshBreak = false;
				// Normal mode checks for room first. Flush lays out only if some height is left,
				// otherwise it ends with nothing added. MasterFlush always lays out.
				switch(mode){
				case MeasureMode.Normal:
					_state = MeasureState.CheckOffset;
					break;
				case MeasureMode.Flush:
					if(composition.ResidualHeight > 0) _state = MeasureState.Create;
					else _state = MeasureState.End;
					break;
				case MeasureMode.MasterFlush:
					_state = MeasureState.Create;
					break;
				}
				break;
			case MeasureState.FreshBreak:
				// Reached on the call after a break. _freshBreak tells Layout that the list now
				// starts on a new area, so a further failure is handled differently instead of
				// pushing the whole list again.
				_freshBreak = true;
				switch(mode){
				case MeasureMode.Normal:
					_state = MeasureState.CheckOffset;
					break;
				case MeasureMode.Flush:
					if(composition.ResidualHeight > 0) _state = MeasureState.Create;
					else _state = MeasureState.End;
					break;
				case MeasureMode.MasterFlush:
					_state = MeasureState.Create;
					break;
				}
				break;
			case MeasureState.CheckOffset:
				// The list needs at least its top and bottom spacing; for example, spacings 4 and
				// 6 need a residual height of 10.
				float free = _spacings.Top + _spacings.Bottom;
				if(composition.ResidualHeight < free){
					_state = MeasureState.FreshBreak;
					return MeasureResult.BreakBefore;
				}
				_state = MeasureState.Create;
				break;
			case MeasureState.Create:
				composite = new Composition();
				composite.Parent = composition;
				// The child is inset by the spacings and starts below what the parent already
				// holds; with parent width 500 and side spacings 10 and 20, items get width 470.
				composite.Left = composition.Scene.Left + _spacings.Left;
				composite.Top = composition.Scene.Top + composition.ActiveHeight + _spacings.Top;
				composite.Width = composition.Scene.Width - _spacings.Left - _spacings.Right;
				composite.Height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
				composite.Spacings = _spacings;
				composite.ResetScene();
				if(mode == MeasureMode.Normal) _state = MeasureState.Layout;
				else _state = MeasureState.Flush;
				break;
			case MeasureState.Layout:
				bool breakContent = false;
				int pos = _marker;
				int count = _items.Count;
				bool empty;
				// Solid list: the first failure on a non-fresh area resets every item measured so
				// far in this call and moves the whole list on.
				if(_keepSolid){
					while(!breakContent && pos < count){
						Item item = _items[pos];
						item.Index = pos;
						MeasureResult result = item.Measure(composite, graphics, MeasureMode.Normal);
						if(result == MeasureResult.BreakBefore || result == MeasureResult.ContentBreak){
							if(!_freshBreak){
								int i = _marker;
								while(i <= pos){
									item = _items[i];
									item.Reset();
									i++;
								}
								_state = MeasureState.FreshBreak;
								return MeasureResult.BreakBefore;
							}
							// On a fresh area, BreakBefore is returned again only if the very
							// first item cannot start. Otherwise the list splits here, and the
							// failed item resumes at pos next time.
							if(_marker == pos){
								if(result == MeasureResult.BreakBefore){
									_state = MeasureState.FreshBreak;
									return MeasureResult.BreakBefore;
								}
							}
							breakContent = true;
						}
						else if(result == MeasureResult.Ok){
							pos++;
							// The interval goes only between items: three items with interval 5
							// add 10.
							if(pos < count) composite.ActiveHeight += _interval;
						}
					}
				}
				else{
					// fresh stays true only until an item is placed, so forcing an item in applies
					// just to the first item on a new area.
					bool fresh = _freshBreak;
					int keepPos = -1;
					while(!breakContent && pos < count){
						Item item = _items[pos];
						item.Index = pos;
						// Start of a KeepWithNext chain: its index is kept and the child's content
						// is marked so the chain can be removed together.
						if(!fresh && item.KeepWithNext && keepPos == -1){
							keepPos = pos;
							composite.Mark();
						}
						MeasureResult result = item.Measure(composite, graphics, MeasureMode.Normal);
						if(result != MeasureResult.Ok){
							// The first item does not fit even on a new area, so it is flushed in
							// whole to make progress, then the list breaks before the next item.
							if(fresh && result == MeasureResult.BreakBefore){
								item.Measure(composite, graphics, MeasureMode.Flush);
								keepPos = -1;
								pos++;
								if(pos < count){
									composite.ActiveHeight += _interval;
									breakContent = true;
								}
							}
							else{
								// Nothing of the list is placed yet, so the whole list moves
								// rather than leaving an empty fragment.
								if(_marker == pos){
									if(result == MeasureResult.BreakBefore){
										_state = MeasureState.FreshBreak;
										return MeasureResult.BreakBefore;
									}
								}
								if(result == MeasureResult.BreakBefore || result == MeasureResult.ContentBreak){
									// The chain is rolled back when the failing item is itself
									// bound to the next one or could not start at all. Its items
									// are reset and pos returns to the chain start, so they move
									// together.
									if(keepPos >= 0){
										if(item.KeepWithNext || result == MeasureResult.BreakBefore){
											composite.Rollback();
											int i = keepPos;
											while(i <= pos){
												item = _items[i];
												item.Reset();
												i++;
											}
											pos = keepPos;
											keepPos = -1;
										}
									}
								}
								else{
									keepPos = -1;
								}
								breakContent = true;
							}
						}
						else{
							pos++;
							if(pos < count) composite.ActiveHeight += _interval;
							fresh = false;
						}
						// A chain ends at the first item without KeepWithNext.
						if(!item.KeepWithNext) keepPos = -1;
					}
				}
				// An empty child is not added. Otherwise the child is shrunk to its used height,
				// and the parent grows by that height plus the spacings.
				empty = composite.Content.Count == 0;
				if(!empty){
					composition.Content.Add(composite);
					if(composite.ResidualHeight > 0) composite.Height -= composite.ResidualHeight;
					composition.ActiveHeight += composite.Height + _spacings.Top + _spacings.Bottom;
				}
				_marker = pos;
				// State FreshBreak makes the next call resume at _marker on the new area.
				if(breakContent){
					_state = MeasureState.FreshBreak;
					return MeasureResult.ContentBreak;
				}
				_state = MeasureState.End;
				break;
			// Every remaining item is placed with MasterFlush, and the child is added even if it
			// stays empty.
			case MeasureState.Flush:
				pos = _marker;
				count = _items.Count;
				while(pos < count){
					Item item = _items[pos];
					item.Index = pos;
					item.Measure(composite, graphics, MeasureMode.MasterFlush);
					pos++;
					if(pos < count) composite.ActiveHeight += _interval;
				}
				composition.Content.Add(composite);
				if(composite.ResidualHeight > 0) composite.Height -= composite.ResidualHeight;
				composition.ActiveHeight += composite.Height + _spacings.Top + _spacings.Bottom;
				_marker = pos;
				_state = MeasureState.End;
				break;
			case MeasureState.End:
				return MeasureResult.Ok;
			}}
		}





		/// <summary>
		/// Сбрасывает состояние элемента отчета и дочерние элементы (если имеются) к первоначальному виду и готовит их к новой разметке в области просмотра.
		/// </summary>
		public override void Reset()
		{
			// Items are reset too, since each keeps its own progress and text units between calls.
			foreach(Item item in _items){
				item.Reset();
			}
			_marker = 0;
			base.Reset();
		}








		/// <summary>
		/// Обрабатывает активную структуру (дерево) проекции.
		/// </summary>
		/// <param name="visitor">Посетитель.</param>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			foreach(Item item in _items){
				item.Process(visitor);
			}
			visitor.Exit(this);
		}
	}
}
