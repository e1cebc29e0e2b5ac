/*
 * Holds a piece of text and its position, and places a LabelArea into a composition when measured.
 * AddContent builds the text piece by piece, turning line breaks and tabs into spaces so the
 * stored text stays on one line. Measure uses the inherited _measureState to go Start, Create, End
 * once, and a second call while the state is End adds nothing.
 */
using System;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Shape;
using Obmevel.Utility;
using Obmevel.Xml;
using Obmevel.Drawing;

namespace Obmevel.Report.Shape
{
	/// <summary>
	///  可视化文字
	/// </summary>
	public class Label : Element, ILabel
	{
		private float _x;
		private float _y;
		/// <summary>
		/// Null until text is set; the Content setter stores a value as given, without the
		/// replacements AddContent makes.
		/// </summary>
		private string _content;

		/// <summary>
		/// 可视化文字构造方法
		/// </summary>
		public Label()
		{
			_type = ElementType.Label;
			_x = 0;
			_y = 0;
			_content = null;
		}
		
		/// <summary>
		/// 可视化文字X坐标
		/// </summary>
		public float X
		{
			get
			{
				return _x;
			}
			set
			{
				_x = value;
			}
		}

		/// <summary>
		/// 可视化文字Y坐标
		/// </summary>
		public float Y
		{
			get
			{
				return _y;
			}
			set
			{
				_y = value;
			}
		}

		/// <summary>
		/// 报表内容
		/// </summary>
		public string Content
		{
			get
			{
				return _content;
			} 
			set
			{
				_content = value;
			}
		}
		
		/// <summary>
		/// 向报表内容后添加文本
		/// </summary>
		/// <param name="text">向报表内容后添加的文本</param>
		public void AddContent(string text)
		{
			if(text == null)
				return;
			// CRLF is replaced before a lone LF so each Windows line break becomes one space, not
			// two; a lone CR is left as it is. Example: "a\r\nb\tc" becomes "a b c".
			text = text.Replace("\r\n", " ");
			text = text.Replace("\n"  , " ");
			text = text.Replace("\t"  , " ");
			// A null text returned earlier, so appending here never adds the text "null"; the
			// first piece simply becomes the content.
			if(_content == null)
				_content = text;
			else
				_content += text;
		}
		
		/// <summary>
		/// 可视化文字的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// Width and height are zero, so the rotation spot built in Measure is a point at
				// the label's offset.
				return new Location(_x, _y, 0, 0, _rotationAngle, _rotationBase);
			}
		}
		
		/// <summary>
		/// 可视化文字测量方法，这个方法继承父类所定义的测量方法，提供对复合流计算中对可视化文字的计算
		/// </summary>
		/// <param name="composition">可视化文字当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，可视化文字测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建可视化文字的区域</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			LabelArea area = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
						// Without flushing, a composition with no height left gets no label area,
						// while the call still reports Ok.
						_freshBreak = false;
						if(flushing)
						{
							_measureState = Measuring.State.Create;
							continue;
						}
						if(composition.ResidualHeight > 0)
						{
							_measureState = Measuring.State.Create;
							continue;
						}
						_measureState = Measuring.State.End;
						continue;
					case Measuring.State.Create:
						area = new LabelArea();
						area.Parent = composition;
						area.Label = this;
						area.Left = composition.Scene.Left;
						area.Top = composition.Scene.Top;
						area.Width = composition.Scene.Width;
						area.Height = composition.Scene.Height;
						area.RotationAngle = _rotationAngle;
						area.RotationBase = _rotationBase;
						ILocation l = this.Location;
						// The spot is the scene corner shifted by the label's X and Y; a scene at
						// (4, 6) and a label at (10, 2) give (14, 8) with zero size.
						area.RotationSpot = new RotationSpot(area.Left+l.Left, 
							area.Top+l.Top, 
							l.Width, 
							l.Height);
						area.ResetScene();
						composition.Content.Add(area);
						_measureState = Measuring.State.End;
						continue;
				}
			}
			#endregion

		MEASURE_END:
			_measured = true;
			return Measuring.Status.Ok;
		}
	}
}
