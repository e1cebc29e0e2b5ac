/*
 * Places a named figure at an offset inside a composition by measuring that figure's elements into
 * a nested composition. The figure is found by Source through the report's FigureManager at
 * measure time, not when Source is set. Measure follows the same Start, Create, End states as the
 * other shapes, but Create builds an unframed child composition sized to the figure and then
 * measures every element of the figure into it.
 */
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Shape;
using Obmevel.Utility;
using Obmevel.Xml;
using Obmevel.Drawing;

namespace Obmevel.Report.Shape
{
	/// <summary>
	/// 用于可视化图元的排版块
	/// </summary>
	public class Figure : Element, IFigure
	{
		private float _x;
		private float _y;
		/// <summary>
		/// Source is the key passed to FigureManager.GetFigure; if no figure matches, measuring
		/// adds nothing.
		/// </summary>
		private string _source;
		
		/// <summary>
		/// 用于可视化图元的排版块构造方法
		/// </summary>
		public Figure() : this(0f, 0f, null)
		{
			_type = ElementType.Figure;
		}

		/// <summary>
		/// 用于可视化图元的排版块构造方法
		/// </summary>
		public Figure(float x, float y, string source)
		{
			_x = x;
			_y = y;
			_source = source;
			_type = ElementType.Figure;
		}

		/// <summary>
		/// 排版块在声明中的X坐标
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
		/// 排版块在声明中的Y坐标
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
		/// 被排版引用的排版块身份描述
		/// </summary>
		public string Source
		{
			get
			{
				return _source;
			}
			set
			{
				_source = value;
			}
		}
		
		/// <summary>
		/// 用于可视化图元的排版块的几何定位
		/// </summary>
		public override ILocation Location
		{
			get
			{
				// The size is zero here because the real size comes from the figure itself during
				// Measure.
				return new Location(_x, _y, 0f, 0f, _rotationAngle, _rotationBase);
			}
		}

		/// <summary>
		/// 用于可视化图元的排版块测量方法，这个方法继承父类所定义的测量方法，提供对复合流计算中对排版块的计算
		/// </summary>
		/// <param name="composition">用于可视化图元的排版块当前所在的复合流</param>
		/// <param name="graphics">负责执行声明构建报表对象时所需要的计算，产品中一般会指定为打印机图形对象。</param>
		/// <param name="flush">一个开关，用于可视化图元的排版块测量过程中不予理睬</param>
		/// <param name="flushing">一个开关，为真时即使复合流没有剩余高度也会创建排版块的复合流</param>
		/// <returns>测量结果状态</returns>
		public override Measuring.Status Measure(IComposition composition, IGraphics graphics, bool flush, bool flushing)
		{
			IComposition c = null;

			#region 状态机
			while (true)
			{
				switch(_measureState)
				{
					case Measuring.State.End:
						goto MEASURE_END;
					case Measuring.State.Start:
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
						// Reaches the report through Site and Section, so the figure must already
						// belong to a section when measured.
						IReport report = this.Site.Section.Report;
						Obmevel.Report.Figure.IFigure fig = report.FigureManager.GetFigure(_source);
						// An unknown source skips the whole block yet still ends in End with Ok.
						if(fig != null)
						{							
							c = new Composition();
							c.Framed = false;
							c.Parent = composition;
							// The child's corner is the scene corner plus the figure's offset;
							// with a scene at (10, 20) and X=5, Y=3 the child starts at (15, 23)
							// with the figure's own width and height.
							c.Left = composition.Scene.Left + _x;
							c.Top = composition.Scene.Top + _y;
							c.Width = fig.Width;
							c.Height = fig.Height;
							c.RotationAngle = _rotationAngle;
							c.RotationBase = _rotationBase;
							c.ResetScene();
							IElementCollection elems = fig.Content;
							// The shown shape Measure methods add nothing while their state is
							// End, so each element goes through DropLayout before being measured
							// into c with flush and flushing both true, which places it even when
							// c has no residual height.
							for(int i=0, s=elems.Size; i<s; i++ )
							{
								IElement e = elems[i];
								e.DropLayout();
								e.Measure(c, graphics, true, true);
							}
							// The child is added only after all its elements are measured into it.
							composition.Content.Add(c);
						}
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
