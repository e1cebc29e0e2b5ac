using System;
using System.Diagnostics;

using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.QuickText;
using Obmevel.Report.QuickText;
using Obmevel.Utils;

namespace Obmevel.Report.QuickList
{
	/// <summary>
	/// Элемент списка.
	/// </summary>
	internal class Item:
		Element,
		IItem
	{
		private QuickList _list;
		private string _content;
		private bool _keepSolid;
		private bool _keepWithNext;
		private int _index;
		private bool _showBullet;
		private UnitCollection _units;
		private int _marker;










		/// <summary>
		/// Инициализирует новый экземпляр типа Item.
		/// </summary>
		/// <param name="report">Отчет.</param>
		/// <param name="list">Родительский List.</param>
		/// <param name="content">Содержимое.</param>
		public Item(Report report, QuickList list, string content): base(report)
		{
			_list = list;
			_content = content;
			_showBullet = true;
		}







		#region IItem
		/// <summary>
		/// Возвращает тип элемента отчета.
		/// </summary>
		public override ElementType Type{
			get{return ElementType.QuickListItem;}
		}


		/// <summary>
		/// Возвращает список.
		/// </summary>
		public QuickList List{
			get{return _list;}
		}


		/// <summary>
		/// Возвращает содержимое.
		/// </summary>
		public string Content{
			get{return _content;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что элемент списка должен быть цельным.
		/// </summary>
		/// <remarks>
		/// Если значение равно true, то элемент будет оттеснен на новую страницу, а при отсутствии возможности мелких переносов информация об этом свойстве будет передана в родительский элемент отчета.
		/// </remarks>
		public bool KeepSolid{
			get{return _keepSolid;}
			set{_keepSolid = value;}
		}


		/// <summary>
		/// Возвращает или задает значение, указывающее, что элемент списка должен быть неразрывно связан со следующим элементом.
		/// </summary>
		public bool KeepWithNext{
			get{return _keepWithNext;}
			set{_keepWithNext = value;}
		}
		#endregion


		/// <summary>
		/// Возвращает или задает порядковый номер элемента в списке.
		/// </summary>
		public int Index{
			get{return _index;}
			set{_index = value;}
		}










		/// <summary>
		/// Получает набор сцен.
		/// </summary>
		/// <param name="composition">Область разметки.</param>
		/// <param name="graphics">Графическое представление.</param>
		/// <param name="mode">Режим разметки.</param>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			QuickTextComposition paragraph = null;
			graphics.Font = _list.Font;
			graphics.CharSpacing = 0;

			for(;;){switch(_state){
			case MeasureState.Start:
				_freshBreak = false;
				switch(mode){
				case MeasureMode.Normal:
					_state = MeasureState.CheckOffset;
					break;
				case MeasureMode.Flush:
				case MeasureMode.MasterFlush:
					_state = MeasureState.Create;
					break;
				}
				// Text units are composed once and kept across page breaks. End and Reset drop
				// them.
				if(_units == null) _units = QuickText.QuickText.ComposeUnits(_content, graphics);
				break;
			case MeasureState.FreshBreak:
				_freshBreak = true;
				switch(mode){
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
				// Only a negative residual height breaks here, so zero space still goes on to
				// Create.
				if(composition.ResidualHeight < 0){
					_state = MeasureState.FreshBreak;
					return MeasureResult.BreakBefore;
				}
				_state = MeasureState.Create;
				break;
			case MeasureState.Create:
				paragraph = new QuickTextComposition(_list.Font, _list.Brush);
				paragraph.Fake = true;
				paragraph.Parent = composition;
				paragraph.Left = composition.Scene.Left;
				paragraph.Top = composition.Scene.Top + composition.ActiveHeight;
				paragraph.Width = composition.Scene.Width;
				paragraph.Height = composition.ResidualHeight;
				if(_list.Numbered){
					// Reserves room for the widest number: one '0' per decimal digit of the item
					// count, plus '.', plus a gap of one font height. For example, 120 items give
					// "000.".
					paragraph.Number = _index + 1;
					CharBuffer buffer = new CharBuffer();
					int n = _list.Items.Count;
					while(n > 0){
						buffer.Add('0');
						n /= 10;
					}
					buffer.Add('.');
					paragraph.OffsetX = graphics.FontMetrics.Height + graphics.StringWidth(buffer.ToString());
				}
				else{
					// A bulleted item reserves the width of the bullet plus a gap of one font
					// height.
					paragraph.OffsetX = graphics.FontMetrics.Height + graphics.CharWidth('●');
				}
				paragraph.ResetScene();
				if(mode == MeasureMode.Normal) _state = MeasureState.Layout;
				else _state = MeasureState.Flush;
				break;
			case MeasureState.Layout:
				bool breakContent = false;
				// _marker is the unit position where the next fragment resumes, and ComposeBody
				// advances pos from it.
				int pos = _marker;
				if(_keepSolid){
					MeasureResult result = QuickText.QuickText.ComposeBody(paragraph, graphics, _units, 0, 0, ref pos, false);
					if(result == MeasureResult.BreakBefore){
						_state = MeasureState.FreshBreak;
						return MeasureResult.BreakBefore;
					}
					if(result == MeasureResult.ContentBreak){
						// A solid item that would split moves whole to the next page, unless it
						// already sits at the top of a fresh one.
						if(!_freshBreak){
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						breakContent = true;
					}
				}
				else{
					MeasureResult result = QuickText.QuickText.ComposeBody(paragraph, graphics, _units, 0, 0, ref pos, false);
					if(result != MeasureResult.Ok){
						// On a fresh page where nothing fits, the lines are cleared and the text
						// is composed again in forced mode, so the page makes progress.
						if(_freshBreak && result == MeasureResult.BreakBefore){
							paragraph.Lines.Clear();
							pos = _marker;
							QuickText.QuickText.ComposeBody(paragraph, graphics, _units, 0, 0, ref pos, true);
						}
						else{
							if(result == MeasureResult.BreakBefore){
								_state = MeasureState.FreshBreak;
								return MeasureResult.BreakBefore;
							}
							breakContent = true;
						}
					}
				}
				composition.Content.Add(paragraph);
				// Only the first non-empty fragment gets the bullet or number. Reset restores this
				// for a new layout.
				if(_showBullet && !paragraph.Empty){
					paragraph.ShowBullet = true;
					_showBullet = false;
				}
				// Unused height is trimmed, so the list advances only by what the text took.
				if(paragraph.ResidualHeight > 0) paragraph.Height -= paragraph.ResidualHeight;
				paragraph.ResetScene();
				composition.ActiveHeight += paragraph.Height;
				if(_report.FileBuffer != null) paragraph.Attach(_report.FileBuffer);
				_marker = pos;
				if(breakContent){
					_state = MeasureState.FreshBreak;
					return MeasureResult.ContentBreak;
				}
				_state = MeasureState.End;
				break;
			case MeasureState.Flush:
				pos = _marker;
				QuickText.QuickText.ComposeBody(paragraph, graphics, _units, 0, 0, ref pos, true);
				composition.Content.Add(paragraph);
				if(_showBullet && !paragraph.Empty){
					paragraph.ShowBullet = true;
					_showBullet = false;
				}
				if(paragraph.ResidualHeight > 0) paragraph.Height -= paragraph.ResidualHeight;
				paragraph.ResetScene();
				composition.ActiveHeight += paragraph.Height;
				_marker = pos;
				if(_report.FileBuffer != null) paragraph.Attach(_report.FileBuffer);
				_state = MeasureState.End;
				break;
			case MeasureState.End:
				_units = null;
				return MeasureResult.Ok;
			}}
		}





		/// <summary>
		/// Сбрасывает состояние элемента отчета к первоначальному виду и готовит его к новой разметке в области просмотра.
		/// </summary>
		public override void Reset()
		{
			_showBullet = true;
			_units = null;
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
			visitor.Exit(this);
		}
	}
}
