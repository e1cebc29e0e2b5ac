/*
 * Reserves empty vertical space in a composition. Measure converts the height setting to points,
 * clamps it to zero or more, and appends an empty Area at the current ActiveHeight. It then
 * advances ActiveHeight by that amount. Process only notifies the visitor, since a gap has no
 * children.
 */
namespace Obmevel.Report
{
	using Obmevel.Report.Projection;
	using Obmevel.Graphics;

	/// <summary>
	/// Empty vertical space between flow elements.
	/// </summary>
	internal class Gap : Element, IGap, IChain
	{
		private Height _height;
		private bool _keepWithNext;
		private bool _collapseOnBreak;

		public Gap(Report report, IElement parent) : base(report, parent)
		{
			_height = DefaultHeight;
		}

		public override ElementType Type
		{
			get { return ElementType.Gap; }
		}

		public Height Height
		{
			get
			{
				// Reading the property replaces the shared DefaultHeight with a new Height;
				// GetHeight returns the field without that swap.
				if (_height == DefaultHeight)
					_height = new Height();
				return _height;
			}
			set
			{
				if (value != null)
					_height = value;
				else
					_height = DefaultHeight;
			}
		}

		public bool KeepWithNext
		{
			get { return _keepWithNext; }
			set { _keepWithNext = value; }
		}

		public bool CollapseOnBreak
		{
			get { return _collapseOnBreak; }
			set { _collapseOnBreak = value; }
		}

		public Height GetHeight()
		{
			return _height;
		}

		/// <summary>
		/// A Default height takes no room. A gap that does not fit moves to the next page, or,
		/// with CollapseOnBreak, ends the page and is not carried over.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			float height = 0.0f;
			// Any other height type leaves the gap at zero height.
			switch (_height.Type)
			{
				case HeightType.Direct:
					height = ((DirectHeight)_height).Value;
					break;
				case HeightType.Relative:
					// Percent of the space left: with 400 points remaining and a value of 25, the
					// gap is 100 points.
					height = composition.ResidualHeight * ((RelativeHeight)_height).Value / 100.0f;
					break;
			}
			if (height < 0.0f)
				height = 0.0f;

			if (height > composition.ResidualHeight)
			{
				// Without CollapseOnBreak nothing is added and the gap moves on; with it, the gap
				// shrinks to the remaining space.
				if (!_collapseOnBreak)
					return MeasureResult.None;
				height = composition.ResidualHeight;
			}

			var area = new Area();
			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top + composition.ActiveHeight;
			area.Width = composition.Scene.Width;
			area.Height = height;
			area.ResetScene();

			composition.Content.Add(area);
			// Only the first measured area is kept in _area.
			if (_area == null)
				_area = area;
			composition.ActiveHeight += height;

			return MeasureResult.All;
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}
	}
}
