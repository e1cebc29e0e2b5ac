/*
 * Holds a straight segment between two points and, when measured, adds a LineArea for it to the
 * composition. Location turns the two end points into a box whose width and height are plain
 * differences, so they keep their sign. Measure walks the inherited _measureState through Start,
 * Create and End; with the state kept, the area is added once, and later calls while in End return
 * Ok without adding.
 */
using System.Collections;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Shape;
using Obmevel.Utility;
using Obmevel.Xml;
using Obmevel.Drawing;

namespace Obmevel.Report.Shape
{
	/// <summary>
	/// 可视化折线
	/// </summary>
	public class Line : Element, ILine
	{
		private float _x1;
		private float _y1;
		private float _x2;
		/// <summary>
		/// (_x1, _y1) is where the segment starts and (_x2, _y2) where it ends; the order matters
		/// because Location measures from the start point.
		/// </summary>
		private float _y2;
		
		/// <summary>
		/// 可视化折线构造方法
		/// </summary>
		public Line() : this(0f, 0f, 0f, 0f)
		{
			_type = ElementType.Line;
		}
		
		/// <summary>
		/// 可视化折线构造方法
		/// </summary>
		/// <param name="x1">折线起点X坐标</param>
		/// <param name="y1">折线起点Y坐标</param>
		/// <param name="x2">折线终点X坐标</param>
		/// <param name="y2">折线终点Y坐标</param>
		public Line(float x1, float y1, float x2, float y2)
		{
			_x1 = x1;
			_y1 = y1;
			_x2 = x2;
			_y2 = y2;
			_type = ElementType.Line;
		}

		/// <summary>
		/// 折线起点X坐标
		/// </summary>
		public float X1
		{
			get
			{
				return _x1;
			}
			set
			{
				_x1 = value;
			}
		}

		/// <summary>
		/// 折线起点Y坐标
		/// </summary>
		public float Y1
		{
			get
			{
				return _y1;
			}
			set
			{
				_y1 = value;
			}
		}

		/// <summary>
		/// 折线终点X坐标
		/// </summary>
		public float X2
		{
			get
			{
				return _x2;
			}
			set
			{
				_x2 = value;
			}
		}

		/// <summary>
		/// 折线终点Y坐标
		/// </summary>
		public float Y2
		{
			get
			{
				return _y2;
			}
			set
			{
				_y2 = value;
			}
		}
		
		/// <summary>
		/// 折线的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// No min or max is taken, so a segment drawn leftward or upward yields a negative
				// size. Example: from (10, 20) to (4, 30) gives left 10, top 20, width -6, height
				// 10.
				float width  = _x2 - _x1;
				float height = _y2 - _y1;
				return new Location(_x1, _y1, width, height, _rotationAngle, _rotationBase);
			}
		}
		
		/// <summary>
		/// 可视化折线测量方法，这个方法继承父类所定义的测量方法，提供对复合流计算中对可视化折线的计算
		/// </summary>
		/// <param name="composition">可视化折线当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，可视化折线测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建可视化折线的区域</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			LineArea area = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
						// Moves to Create when flushing, or when ResidualHeight is above zero;
						// otherwise goes to End with no area.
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
						area = new LineArea();
						area.Parent = composition;
						area.Line = this;
						// The area takes the full scene; the segment's start point and signed size
						// only reach it through the rotation spot, e.g. a scene at (0, 100) and
						// the segment above give a spot at (10, 120) sized -6 by 10.
						area.Left = composition.Scene.Left;
						area.Top = composition.Scene.Top;
						area.Width = composition.Scene.Width;
						area.Height = composition.Scene.Height;
						area.RotationAngle = _rotationAngle;
						area.RotationBase = _rotationBase;
						Obmevel.Report.Projection.ILocation l = this.Location;
						area.RotationSpot = new RotationSpot(
							area.Left+l.Left, 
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
			
		// Reached from End on every path, so _measured is true after any call.
		MEASURE_END:
			_measured = true;
			return Measuring.Status.Ok;
		}

		/// <summary>
		/// 声明报表件组件进行样式扫描和预处理
		/// </summary>
		/// <param name="hash">对装载了非常规声明件的列表</param>
		public override void ScanStyles(Hashtable hash)
		{
			// A line has no styles to process here.
			return;
		}
	}
}
