/*
 * Holds the layout settings of one column in a flow (width, alignment, borders, horizontal
 * spacings, paddings, background, foreground) plus the width it was last given during layout. Each
 * style property hands out an instance of its own on first read and returns to the default when
 * set to null, while the Get* methods return the stored value untouched. ActiveWidth is the only
 * layout state: Reset zeroes it, and GetStateImpl and SetStateImpl carry it, along with the base
 * element's area, through a private ColumnState snapshot.
 */
using System;
using Obmevel.Report.Projection;
using Size=Obmevel.Graphics.Size;
using Point=Obmevel.Graphics.Point;

namespace Obmevel.Report.Flow
{
	internal class Column:Element,IColumn
	{
		private Width				_width;
		private Alignment			_alignment;
		private Borders				_borders;
		private HorizontalSpacings	_spacings;
		private Paddings			_paddings;
		private Background			_background;
		private Foreground			_foreground;
		/// <summary>
		/// Width assigned during layout through ActiveWidth; it is not part of the column's style
		/// settings.
		/// </summary>
		private float				_activeWidth;

		public Column(Report report,IElement parent)
			:base(report,parent)
		{
			_width=DefaultWidth;
			_alignment=DefaultAlignment;
			_borders=DefaultBorders;
			_spacings=DefaultHorizontalSpacings;
			_paddings=DefaultPaddings;
			_background=DefaultBackground;
			_foreground=DefaultForeground;
		} 

		public override ElementType Type
		{
			get{return ElementType.FlowColumn;}
		}

		public IFlow Flow
		{
			get{return (IFlow)_parent;}
		}

		/// <summary>
		/// Reading Width replaces the default with a new Width, so changes made through the
		/// returned object stay on this column and leave the default alone; assigning null restores
		/// the default.
		/// </summary>
		public Width Width
		{
			get
			{
				if(_width==DefaultWidth)
					_width=new Width();
				return _width;
			}
			set
			{
				if(value!=null)
					_width=value;
				else
					_width=DefaultWidth;
			}
		}

		public Alignment Alignment
		{
			get
			{
				if(_alignment==DefaultAlignment)
					_alignment=new Alignment();
				return _alignment;
			}
			set
			{
				if(value!=null)
					_alignment=value;
				else
					_alignment=DefaultAlignment;
			}
		}

		public Borders Borders
		{
			get
			{
				if(_borders==DefaultBorders)
					_borders=new Borders();
				return _borders;
			}
			set
			{
				if(value!=null)
					_borders=value;
				else
					_borders=DefaultBorders;
			}
		}

		public HorizontalSpacings Spacings
		{
			get
			{
				if(_spacings==DefaultHorizontalSpacings)
					_spacings=new HorizontalSpacings();
				return _spacings;
			}
			set
			{
				if(value!=null)
					_spacings=value;
				else
					_spacings=DefaultHorizontalSpacings;
			}
		}

		public Paddings Paddings
		{
			get
			{
				if(_paddings==DefaultPaddings)
					_paddings=new Paddings();
				return _paddings;
			}
			set
			{
				if(value!=null)
					_paddings=value;
				else
					_paddings=DefaultPaddings;
			}
		}

		public Background Background
		{
			get
			{
				if(_background==DefaultBackground)
					_background=new Background();
				return _background;
			}
			set
			{
				if(value!=null)
					_background=value;
				else
					_background=DefaultBackground;
			}
		}

		public Foreground Foreground
		{
			get
			{
				if(_foreground==DefaultForeground)
					_foreground=new Foreground();
				return _foreground;
			}
			set
			{
				if(value!=null)
					_foreground=value;
				else
					_foreground=DefaultForeground;
			}
		}

		public float ActiveWidth
		{
			get{return _activeWidth;}
			set{_activeWidth=value;}
		}

		/// <summary>
		/// Returns the stored width without that replacement, so it may be the default itself, and
		/// reading through it never creates an instance.
		/// </summary>
		public Width GetWidth()
		{
			return _width;
		}

		public Alignment GetAlignment()
		{
			return _alignment;
		}

		public Borders GetBorders()
		{
			return _borders;
		}

		public HorizontalSpacings GetSpacings()
		{
			return _spacings;
		}

		public Paddings GetPaddings()
		{
			return _paddings;
		}

		public Background GetBackground()
		{
			return _background;
		}

		public Foreground GetForeground()
		{
			return _foreground;
		}

		/// <summary>
		/// The snapshot holds the active width together with the base element's current area.
		/// </summary>
		protected override IElementState GetStateImpl()
		{
			return new ColumnState(_activeWidth,_area);
		}

		protected override void SetStateImpl(IElementState state)
		{
			// The cast throws if the state did not come from a Column's GetStateImpl; the base
			// call then restores the area.
			ColumnState s=(ColumnState)state;
			_activeWidth=s.ActiveWidth;
			base.SetStateImpl(state);
		}

		public override void Reset()
		{
			// A fresh layout starts with no active width.
			_activeWidth=0;
			base.Reset();
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

        #region Nested Types, Events, Delegates

		private class ColumnState:ElementState
		{
			private float	_activeWidth;

			public ColumnState(float activeWidth,Obmevel.Report.Projection.Area area):base(area)
			{
				_activeWidth=activeWidth;
			}

			public float ActiveWidth
			{
				get{return _activeWidth;}
			}
		}

        #endregion
	}
}
