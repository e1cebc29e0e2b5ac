/*
 * Shape is a block that holds child report elements and lays them out inside a composition of its
 * own. Each Add method creates one child, sets its Site to this shape, appends it to the content
 * and returns it. The Add methods from Canvas to Rule also set the child's WidthPercentage to 100.
 * Measure is a state machine on _measureState: it checks that the shape's height plus spacings
 * fits the parent's residual height, asks for a break before if not, then builds a child
 * composition, measures every child into it and adds it to the parent. DropLayout and ScanStyles
 * pass down to each child before calling the base.
 */
using Obmevel.Report;
using Obmevel.Report.Text;

namespace Obmevel.Report.Shape
{
	/// <summary>
	/// Implements <c>IShape</c>.
	/// </summary>
	public class Shape : Block, IShape
	{
		/// <summary>
		/// Children in the order they were added; Measure, DropLayout and ScanStyles walk it by
		/// index.
		/// </summary>
		private IElementCollection _content;
		/// <summary>
		/// Parameterless class constructor.
		/// </summary>
		public Shape()
		{
			_type          = ElementType.Shape;
			// DropLayout sets this back to true, so a reset shape keeps a fixed height.
			_heightIsFixed = true;
			_content       = new ElementCollection();
		}

		public IElementCollection Content
		{
			get { return _content; }
		}

		///<summary>Adds <c>Label</c> and returns it.</summary>
		public ILabel AddLabel()
		{ Label c = new Label(); c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Line</c> and returns it.</summary>
		public ILine AddLine()
		{ Line c = new Line();   c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Polyline</c> and returns it.</summary>
		public IPolyline AddPolyline()
		{ Polyline c = new Polyline(); c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Rectangle</c> and returns it.</summary>
		public IRectangle AddRectangle()
		{ Rectangle c = new Rectangle();  c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>RoundRect</c> and returns it.</summary>
		public IRoundRect AddRoundRect()
		{ RoundRect c = new RoundRect(); c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Arc</c> and returns it.</summary>
		public IArc AddArc()
		{ Arc c = new Arc();    c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Pie</c> and returns it.</summary>
		public IPie AddPie()
		{ Pie c = new Pie();    c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Chord</c> and returns it.</summary>
		public IChord AddChord()
		{ Chord c = new Chord();  c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Ellipse</c> and returns it.</summary>
		public IEllipse AddEllipse()
		{ Ellipse c = new Ellipse();  c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Path</c> and returns it.</summary>
		public IPath AddPath()
		{ Path c = new Path();   c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Figure</c> and returns it.</summary>
		public IFigure AddFigure()
		{ Figure c = new Figure(); c.Site = this; _content.Add(c);    return c; }

		///<summary>Adds <c>Canvas</c> and returns it.</summary>
		public ICanvas AddCanvas()
		{ Canvas c = new Canvas(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Text</c> and returns it.</summary>
		public IText AddText()
		{ Text.Text c = new Text.Text(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Image</c> and returns it.</summary>
		public IImage AddImage()
		{ Image c = new Image(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Group</c> and returns it.</summary>
		public IGroup AddGroup()
		{ Group c = new Group(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Band</c> and returns it.</summary>
		public Obmevel.Report.Band.IBand AddBand()
		{ Obmevel.Report.Band.Band c = new Obmevel.Report.Band.Band(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Flow</c> and returns it.</summary>
		public Obmevel.Report.Flow.IFlow AddFlow()
		{ Obmevel.Report.Flow.Flow c = new Obmevel.Report.Flow.Flow(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Table</c> and returns it.</summary>
		public Obmevel.Report.Table.ITable AddTable()
		{ Obmevel.Report.Table.Table c = new Obmevel.Report.Table.Table(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Grid</c> and returns it.</summary>
		public Obmevel.Report.Grid.IGrid AddGrid()
		{ Obmevel.Report.Grid.Grid c = new Obmevel.Report.Grid.Grid(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>List</c> and returns it.</summary>
		public Obmevel.Report.List.IList AddList()
		{ Obmevel.Report.List.List c = new Obmevel.Report.List.List(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Tree</c> and returns it.</summary>
		public Obmevel.Report.Tree.ITree AddTree()
		{ Obmevel.Report.Tree.Tree c = new Obmevel.Report.Tree.Tree(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Shape</c> and returns it.</summary>
		public IShape AddShape()
		{ Shape c = new Shape();    c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }

		///<summary>Adds <c>Rule</c> and returns it.</summary>
		public IRule AddRule()
		{ Rule c = new Rule(); c.Site = this; c.WidthPercentage = 100; _content.Add(c);    return c; }


		/// <summary>
		/// See base.
		/// </summary>
		public override Obmevel.Report.Measuring.Status Measure
			(
			Obmevel.Report.Projection.IComposition composition,
			Obmevel.Drawing.IGraphics graphics,
			bool flush, bool flushing)
		{
			// Layout and Flush are reached only after Create has run in the same call, because the
			// only early return happens before Create, so comp is set when they use it.
			Obmevel.Report.Projection.IComposition comp = null;
			// The loop exits only at End or through the BreakBefore return. If the state is
			// already End on entry, nothing is measured and Ok is returned.
			while (_measureState != Obmevel.Report.Measuring.State.End)
			{
				switch (_measureState)
				{
					case Obmevel.Report.Measuring.State.Start:
						_freshBreak = false;
						_measureState = Obmevel.Report.Measuring.State.CheckOffset;

						// While flushing, the room check is skipped and the shape is always
						// created.
						if (flushing)
						{ _measureState = Obmevel.Report.Measuring.State.Create; break; }

						// A flush without flushing creates the shape only if the parent still has
						// residual height. Otherwise it ends with no output but still returns Ok.
						if (flush)
						{
							if (composition.ResidualHeight > 0)
							{ _measureState = Obmevel.Report.Measuring.State.Create; break; }
							_measureState = Obmevel.Report.Measuring.State.End; break;
						}

						// The normal path goes on to CheckOffset in the same loop.
						break;

					// Reached on the call after a BreakBefore. On a flush the shape is created
					// without checking the room again. Otherwise the shape is placed on the new
					// area even if it does not fit there.
					case Obmevel.Report.Measuring.State.FreshBreak:
						_freshBreak   = true;
						_measureState = Obmevel.Report.Measuring.State.CheckOffset;

						// Outside a flush, CheckOffset runs again, but with _freshBreak set its
						// room test is bypassed.
						if (!flush) { break; }

						_measureState = Obmevel.Report.Measuring.State.Create; break;

					case Obmevel.Report.Measuring.State.CheckOffset:

						// The needed room counts top and bottom spacing. For example, height 50
						// with spacings of 5 and 5 needs 60, so a residual height of 55 leads to
						// BreakBefore.
						float height = _height;
						if (null != _spacings)
							height += _spacings.Top + _spacings.Bottom;

						// Without the _freshBreak test, a shape taller than a whole area would ask
						// for a break on every call and never be placed.
						if (!_freshBreak && composition.ResidualHeight < height)
						{
							_measureState = Obmevel.Report.Measuring.State.FreshBreak;
							// The state is left at FreshBreak so the next call resumes there
							// instead of at Start.
							return Obmevel.Report.Measuring.Status.BreakBefore;
						}

						_measureState = Obmevel.Report.Measuring.State.Create;

						break;

					case Obmevel.Report.Measuring.State.Create:

						comp             = new Obmevel.Report.Projection.Composition();
						comp.Parent      = composition;
						comp.Left        = composition.Scene.Left;
						comp.Top         = composition.Scene.Top;
						comp.Width       = _width;
						comp.Height      = _height;
						comp.Spacings    = _spacings;
						comp.Borders     = _borders;
						comp.Paddings    = _paddings;
						comp.Background  = _background;

						// A shape with no site is placed in the flow, offset by its spacings and
						// below the parent's ActiveHeight. A sited shape is placed at _left and
						// _top from the scene origin and takes the rotation settings.
						if (null == _site)
						{
							if (null != _spacings)
							{
								comp.Left += _spacings.Left;
								comp.Top  += _spacings.Top;
							}
							comp.Top += composition.ActiveHeight;
						}
						else
						{
							comp.Left += _left;
							comp.Top  += _top;
							comp.RotationAngle   = _rotationAngle;
							comp.RotationBase    = _rotationBase;
						}

						// An unfixed width is a percentage of the scene width minus left and right
						// spacing. For example, scene 400, spacings 10 and 10, percentage 50 gives
						// 190.
						if (!_widthIsFixed)
						{
							float sceneWidth = composition.Scene.Width;
							if (null != _spacings)
								sceneWidth -= _spacings.Left + _spacings.Right;
							comp.Width = sceneWidth * _widthPercentage/100;
						}

						comp.ResetScene();

						// A flush sends the children through the Flush state instead of Layout.
						if (flush)
						{ _measureState = Obmevel.Report.Measuring.State.Flush; break; }

						_measureState = Obmevel.Report.Measuring.State.Layout;
						break;

					case Obmevel.Report.Measuring.State.Layout:

						// Children are measured with flush true and flushing false, and the status
						// they return is not checked.
						for (int i = 0, len = _content.Size; i < len; i++)
						{
							Obmevel.Report.IElement el = _content[i];
							el.Measure(comp, graphics, true, false);
						}

						// The composition is added to the parent only after all children have been
						// measured into it.
						composition.Content.Add(comp);

						// Only an unsited shape uses up flow space. For example, height 50 with
						// spacings of 5 and 5 raises ActiveHeight by 60.
						if (null == _site)
						{
							composition.ActiveHeight += _height;
							if (null != _spacings)
								composition.ActiveHeight += _spacings.Top + _spacings.Bottom;
						}

						_measureState = Obmevel.Report.Measuring.State.End;
						break;

					case Obmevel.Report.Measuring.State.Flush:

						// This is the same as Layout except the children are measured with
						// flushing true.
						for (int i = 0, len = _content.Size; i < len; i++)
						{
							Obmevel.Report.IElement el = _content[i];
							el.Measure(comp, graphics, true, true);
						}

						composition.Content.Add(comp);

						if (null == _site)
						{
							composition.ActiveHeight += _height;
							if (null != _spacings)
								composition.ActiveHeight += _spacings.Top + _spacings.Bottom;
						}

						_measureState = Obmevel.Report.Measuring.State.End;
						break;
				}
			}

			// _measured is set on every Ok return, including a flush that produced nothing.
			_measured = true;
			return Obmevel.Report.Measuring.Status.Ok;
		}

		/// <summary>
		/// See base.
		/// </summary>
		public override void DropLayout()
		{
			_heightIsFixed = true;
			// Children drop their layout before the base does.
			for (int i = 0, len = _content.Size; i < len; i++)
			{
				Obmevel.Report.IElement el = _content[i];
				el.DropLayout();
			}
			base.DropLayout ();
		}


		/// <summary>
		/// See base.
		/// </summary>
		public override void ScanStyles(System.Collections.Hashtable hash)
		{
			// Children add their styles to the hash before the base adds this block's own.
			for (int i = 0, len = _content.Size; i < len; i++)
			{
				Obmevel.Report.IElement el = _content[i];
				el.ScanStyles(hash);
			}

			base.ScanStyles ( hash );
		}
	}
}
