/*
 * Holds an open or closed chain of points and adds a PolylineArea to a composition when measured.
 * Points exposes the live list, so callers fill it directly and Location reads whatever it holds
 * at that moment. Location computes the box around all points; Measure goes through Start, Create
 * and End on the inherited _measureState and adds the area once.
 */
using System.Collections;
using System.Drawing;
using Obmevel.Report;
using Obmevel.Report.Measuring;
using Obmevel.Report.Area;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Shape;
using Obmevel.Utility;
using Obmevel.Xml;
using Obmevel.Drawing;

namespace Obmevel.Report.Shape
{
	/// <summary>
	/// 可视化多段划线
	/// </summary>
	public class Polyline : Element, IPolyline
	{
		private bool _close;
		/// <summary>
		/// Each item must be a PointF; Location unboxes every entry with a cast, so any other item
		/// type throws InvalidCastException there.
		/// </summary>
		private ArrayList _points;
		
		/// <summary>
		/// 可视化多段划线构造方法
		/// </summary>
		public Polyline()
		{
			_type = ElementType.Polyline;
			_close = false;
			_points = new ArrayList();
		}

		/// <summary>
		/// 多段线是否首尾闭合
		/// </summary>
		public bool Close
		{
			get
			{
				return _close;
			}
			 set
			 {
				 _close = value;
			 }
		}

		/// <summary>
		/// 多段线点列的所有顶点
		/// </summary>
		public ArrayList Points
		{
			get
			{
				// Returns the list itself, not a copy, so adding or removing points changes the
				// polyline.
				return _points;
			}
		}
		
		/// <summary>
		/// 多段划线的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// The first point seeds all four edges, so the box never includes the origin
				// unless a point lies there.
				bool start = true;
				float left=0, top=0, right=0, bottom=0;
				int i,s;
				PointF p;
				float x, y;

				for(i=0, s=_points.Count; i<s; i++)
				{
					p = (PointF)_points[i];
					x = p.X;
					y = p.Y;
					if(start)
					{
						left = x;
						top = y;
						right = left;
						bottom = top;
						start = false;
					}
					else
					{
						// Example: points (3, 8), (7, 2) and (5, 5) give left 3, top 2, right 7,
						// bottom 8.
						if(left   > x) left = x;
						if(top    > y) top = y;
						if(right  < x) right = x;
						if(bottom < y) bottom = y;
					}
				}
				// For that example the size is 4 by 6; no points, or one point, gives size zero.
				float width  = right - left;
				float height = bottom - top;
				return new Location(left, top, width, height, _rotationAngle, _rotationBase);
			}
		}
		
		/// <summary>
		/// 可视化多段划线测量方法，这个方法继承父类所定义的测量方法，提供对复合流计算中对可视化多段划线的计算
		/// </summary>
		/// <param name="composition">可视化多段划线当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，可视化多段划线测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建可视化多段划线的区域</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			PolylineArea area = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
						_freshBreak = false;
						// Flushing or remaining height sends measuring to Create; otherwise it
						// ends without an area.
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
						area = new PolylineArea();
						area.Parent = composition;
						area.Polyline = this;
						area.Left = composition.Scene.Left;
						area.Top = composition.Scene.Top;
						area.Width = composition.Scene.Width;
						area.Height = composition.Scene.Height;
						area.RotationAngle = _rotationAngle;
						area.RotationBase = _rotationBase;
						// The box is computed fresh each time; a scene at (10, 10) with the
						// example points gives a spot at (13, 12) sized 4 by 6.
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
			
		// _measured is set here whether or not an area was added.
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
			// A polyline has nothing to add to the style table.
			return;
		}
	}
}
