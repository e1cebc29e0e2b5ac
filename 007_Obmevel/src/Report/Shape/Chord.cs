/*
 * Holds a chord's bounding rectangle and its start and end angles, and turns them into a ChordArea
 * when a composition is measured. Measure runs a small state machine on the inherited
 * _measureState: Start decides whether an area is made, Create builds one, and End stops. The
 * state is kept between calls, so while it stays End a repeated call returns Ok at once and adds
 * no second area. Location is rebuilt from the fields on every read, so a change to X, Y, Width or
 * Height is seen by the next measure.
 */
using System.Collections;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Image;
using Obmevel.Report.Projection.Shape;
using Obmevel.Utility;
using Obmevel.Xml;
using Obmevel.Drawing;

namespace Obmevel.Report.Shape
{
	/// <summary>
	///  可视化弓形
	/// </summary>
	public class Chord : Element, IChord
	{
		private float _x;
		private float _y;
		private float _width;
		private float _height;
		/// <summary>
		/// Neither Location nor Measure reads the two angles; they travel only with the Chord
		/// reference handed to the area.
		/// </summary>
		private float _startAngle;
		private float _endAngle;
		
		/// <summary>
		/// 可视化弓形构造方法
		/// </summary>
		public Chord() : this(0f, 0f, 0f, 0f, 0f ,0f)
		{
			_type = ElementType.Chord;
		}
		
		/// <summary>
		/// 可视化弓形构造方法
		/// </summary>
		public Chord(float x, float y, float width, float height, float startAngle, float endAngle)
		{
			_x = x;
			_y = y;
			_width = width;
			_height = height;
			_startAngle = startAngle;
			_endAngle = endAngle;
			_type = ElementType.Chord;
		}

		/// <summary>
		/// 弓形外接矩形的起点X坐标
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
		/// 弓形外接矩形的起点Y坐标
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
		/// 弓形外接矩形的宽度
		/// </summary>
		public float Width
		{
			get
			{
				return _width;
			}
			set
			{
				_width = value;
			}
		}

		/// <summary>
		/// 弓形外接矩形的高度
		/// </summary>
		public float Height
		{
			get
			{
				return _height;
			}
			set
			{
				_height = value;
			}
		}

		/// <summary>
		/// 弓形角度的起始点
		/// </summary>
		public float StartAngle
		{
			get
			{
				return _startAngle;
			}
			set
			{
				_startAngle = value;
			}
		}

		/// <summary>
		/// 弓形角度的终止点
		/// </summary>
		public float EndAngle
		{
			get
			{
				return _endAngle;
			}
			set
			{
				_endAngle = value;
			}
		}

		/// <summary>
		/// 弓形的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// Only the bounding box and rotation go into the location, so the rotation spot
				// covers the whole ellipse box rather than the chord alone.
				return new Location(_x, _y, _width, _height, _rotationAngle, _rotationBase);
			}
		}
		
		/// <summary>
		/// 可视化弓形测量方法，这个方法继承父类所定义的测量方法，提供对复合流计算中对可视化弓形的计算
		/// </summary>
		/// <param name="composition">可视化弓形当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，可视化弓形测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建可视化弓形的区域</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			ChordArea area = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
						// flushing forces an area even when no room is left; otherwise a residual
						// height of zero or less ends measuring with no area, and the result is
						// still Ok.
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
						area = new ChordArea();
						area.Parent = composition;
						area.Chord = this;
						// The area spans the composition's whole scene; the chord's own offset is
						// applied only through the rotation spot. Example: a scene at (10, 20)
						// with X=5, Y=7, Width=30, Height=40 gives a spot at (15, 27) sized 30 by
						// 40.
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
			
		// Both paths end here, so _measured is set and Ok returned whether or not an area was
		// added.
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
			// A chord has no styles to scan, so the table is left as it was.
			return;
		}
	}
}
