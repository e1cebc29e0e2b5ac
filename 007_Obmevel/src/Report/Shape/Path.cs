/*
 * Describes a path as an ordered list of drawing commands and places a PathArea for it into a
 * composition when measured. MoveTo, LineTo, CurveTo and ClosePath only append commands, so
 * calling order is the drawing order. Location walks the commands and takes the box of the points
 * each one ends at; curve control points are not included, so a bulging curve can reach outside
 * that box. Measure uses the inherited _measureState to go through Start, Create and End, adding
 * the area once.
 */
using System;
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
using Obmevel.Report.Shape.Commands;

namespace Obmevel.Report.Shape
{
	/// <summary>
	/// 用于可视化路径的排版块
	/// </summary>
	public class Path : Element, IPath
	{
		/// <summary>
		/// Created in the constructor and never replaced, so Content is never null and the append
		/// methods can add straight to it.
		/// </summary>
		private ICommandCollection _content;

		/// <summary>
		/// 用于可视化路径的排版块构造方法
		/// </summary>
		public Path()
		{
			_type = ElementType.Path;
			// The list starts empty; an empty path's Location is a zero box at (0, 0).
			_content = new CommandCollection();
		}
		
		/// <summary>
		/// 排版块的内容，这是排版块所描述的可视化路径的指令集
		/// </summary>
		public ICommandCollection Content
		{
			get
			{
				return _content;
			}
		}

		/// <summary>
		///  建立将移动命令
		/// </summary>
		public void MoveTo(float x, float y)
		{
			MoveTo m = new MoveTo(x, y);
			_content.Add(m);
		}

		/// <summary>
		///  建立划线命令
		/// </summary>
		public void LineTo(float x, float y)
		{
			LineTo l = new LineTo(x, y);
			_content.Add(l);
		}
		
		/// <summary>
		///  建立曲线命令
		/// </summary>
		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
			CurveTo c = new CurveTo(x1, y1, x2, y2, x3, y3);
			_content.Add(c);
		}
		
		/// <summary>
		/// 建立路径闭合命令
		/// </summary>
		public void ClosePath()
		{
			ClosePath c = new ClosePath();
			_content.Add(c);
		}
		
		/// <summary>
		/// 用于可视化路径的排版块的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// start marks that no drawing point has been seen yet, so the first one seeds all
				// four edges instead of comparing against the zero defaults.
				bool start = true;
				float left=0, top=0, right=0, bottom=0;
				float x = 0, y = 0;
				float x1, y1;
				int i,s;
				bool c;
				ICommand cmd;

				IMoveTo  mt;
				ILineTo  lt;
				ICurveTo ct;
				for(i=0, s=_content.Size; i<s; i++)
				{
					c = false;
					cmd = _content[i];
					// Only MoveTo, LineTo and CurveTo set c; ClosePath and any other command leave
					// the box unchanged.
					switch(cmd.Type)
					{
						case CommandType.MoveTo:
							mt = (IMoveTo)cmd;
							x = mt.X;
							y = mt.Y;
							c = true;
							break;
						case CommandType.LineTo:
							lt = (ILineTo)cmd;
							x = lt.X;
							y = lt.Y;
							c = true;
							break;
						// A curve counts only by its end point X3, Y3; its two control points are
						// skipped.
						case CommandType.CurveTo:
							ct = (ICurveTo)cmd;
							x1 = ct.X3;
							y1 = ct.Y3;
							x = x1;
							y = y1;
							c = true;
							break;
					}
					//路径命令中包含了影响图形的命令时，检查其边界
					if(c)
					{	
						// Example: MoveTo(5, 5), LineTo(1, 9) and a curve ending at (3, 2) give
						// left 1, top 2, right 5, bottom 9.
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
							if(left   > x) left = x;
							if(top    > y) top = y;
							if(right  < x) right = x;
							if(bottom < y) bottom = y;
						}
					}
				}
				// For the example above this is width 4 and height 7; a path with one point has
				// size zero.
				float width  = right - left;
				float height = bottom - top;
				return new Location(left, top, width, height, _rotationAngle, _rotationBase);
			}
		}
		
		/// <summary>
		/// 可视化路径排版块测量方法
		/// </summary>
		/// <param name="composition">可视化路径同版块当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，可视化路径排版块测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建可视化路径的区域</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			PathArea area = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
						// With flushing off and no residual height, the path ends measuring with
						// no area and Ok.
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
						area = new PathArea();
						area.Parent = composition;
						area.Path = this;
						area.Left = composition.Scene.Left;
						area.Top = composition.Scene.Top;
						area.Width = composition.Scene.Width;
						area.Height = composition.Scene.Height;
						area.RotationAngle = _rotationAngle;
						area.RotationBase = _rotationBase;
						// The box is computed once per measure; the spot adds its corner to the
						// scene's, so a scene at (20, 30) with the example box gives (21, 32)
						// sized 4 by 7.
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
			// A path brings no styles to scan.
			return;
		}
	}
}
