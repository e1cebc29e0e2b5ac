/*
 * Base type for every node of the report tree, holding the owning report, the parent node, an
 * optional id and data context, and the area produced by the most recent layout pass. Subclasses
 * override Measure to place projection areas into a Composition and record the first or latest one
 * in _area. The parameterless Measure lays the element out on a scratch page, reads back the first
 * area's size and then calls Reset, so no scratch area stays attached. GetState and SetState
 * capture and put back that area between layout passes. The static default instances act as shared
 * markers for a property that has not been set.
 */
using System.Collections.Generic;

using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Projection;
using Obmevel.Report.Section;

namespace Obmevel.Report
{
	abstract class Element : IElement
	{
		/// <summary>
		/// Snapshot holding only the area. Subclasses with more layout state override GetStateImpl
		/// and SetStateImpl.
		/// </summary>
		internal class ElementState : IElementState
		{
			protected Area _area;

			public ElementState(Area area)
			{
				_area = area;
			}

			public Area Area
			{
				get
				{
					return _area;
				}
			}
		}

		public class ElementStateCollection : List<IElementState>
		{
		}

		protected Report _report;
		protected IElement _parent;

		protected string _id;
		protected IDataContext _dataContext;

		protected Area _area;

		/// <summary>
		/// Shared by every element. Subclasses compare their fields to these by reference to detect
		/// an unset property, so replacing a field with an equal but distinct object counts as set.
		/// </summary>
		private static Width _defaultWidth;
		private static Height _defaultHeight;
		private static Borders _defaultBorders;
		private static Spacings _defaultSpacings;
		private static HorizontalSpacings _defaultHorizontalSpacings;
		private static VerticalSpacings _defaultVerticalSpacings;
		private static Paddings _defaultPaddings;
		private static Background _defaultBackground;
		private static Foreground _defaultForeground;
		private static Alignment _defaultAlignment;

		static Element()
		{
			_defaultWidth = new Width();
			_defaultHeight = new Height();
			_defaultBorders = new Borders();
			_defaultSpacings = new Spacings();
			_defaultHorizontalSpacings = new HorizontalSpacings();
			_defaultVerticalSpacings = new VerticalSpacings();
			_defaultPaddings = new Paddings();
			_defaultBackground = new Background();
			_defaultForeground = new Foreground();
			_defaultAlignment = new Alignment();
		}
		
		public static Width DefaultWidth
		{
			get
			{
				return _defaultWidth;
			}
		}

		public static Height DefaultHeight
		{
			get
			{
				return _defaultHeight;
			}
		}

		public static Borders DefaultBorders
		{
			get
			{
				return _defaultBorders;
			}
		}

		public static Spacings DefaultSpacings
		{
			get
			{
				return _defaultSpacings;
			}
		}

		public static HorizontalSpacings DefaultHorizontalSpacings
		{
			get
			{
				return _defaultHorizontalSpacings;
			}
		}

		public static VerticalSpacings DefaultVerticalSpacings
		{
			get
			{
				return _defaultVerticalSpacings;
			}
		}

		public static Paddings DefaultPaddings
		{
			get
			{
				return _defaultPaddings;
			}
		}

		public static Background DefaultBackground
		{
			get
			{
				return _defaultBackground;
			}
		}

		public static Foreground DefaultForeground
		{
			get
			{
				return _defaultForeground;
			}
		}

		public static Alignment DefaultAlignment
		{
			get
			{
				return _defaultAlignment;
			}
		}

		public Element(Report report, IElement parent)
		{
			_parent = parent;
			_report = report;
		}

		virtual public ElementType Type
		{
			get
			{
				return ElementType.Default;
			}
		}

		public Report Report
		{
			get
			{
				return _report;
			}
		}

		/// <summary>
		/// Delegates to the parent, so a node whose parent is null must override this or it throws
		/// a NullReferenceException.
		/// </summary>
		virtual public ISection Section
		{
			get
			{
				return _parent.Section;
			}
		}

		public IElement Parent
		{
			get
			{
				return _parent;
			}
		}

		public string Id
		{
			get
			{
				return _id;
			}

			// Keeps the report's Ids registry in step: the old id is removed before the new one is
			// added, and assigning null only unregisters.
			set
			{
				if (_id != null)
				{
					_report.Ids.Remove(_id);
				}

				_id = value;

				if (_id != null)
				{
					_report.Ids.Add(_id, this);
				}
			}
		}

		public IDataContext DataContext
		{
			get
			{
				// Inherited from the nearest ancestor that has one. GetDataContext below returns
				// only this element's own value, which is null when unset.
				return _dataContext == null ? _parent.DataContext : _dataContext;
			}

			set
			{
				_dataContext = value;
			}
		}

		public IDataContext GetDataContext()
		{
			return _dataContext;
		}

		public Destination GetDestination()
		{
			// Null until a Measure call has recorded an area. The Y value is the area's client
			// origin in view coordinates offset by the scene top.
			return _area != null ? new Destination(_area.Page, 0, _area.ClientToView(0, 0).Y + _area.Scene.Top) : null;
		}

		public Size Measure()
		{
			// A 65535 by 65535 page stands in for unlimited space, so measurement is not cut short
			// by page size.
			Projection.Projection projection = new Projection.Projection();
			Composition composition = projection.AddSection().AddPage(65535f, 65535f).AddComposition();

			composition.Width = 65535f;
			composition.Height = 65535f;

			composition.ResetScene();

			Obmevel.Graphics.Graphics cairoGraphics = new Obmevel.Graphics.Graphics(_report.TrueTypeFontManager);
			
			Measure(composition, cairoGraphics, true);

			float maxWidth = 0;
			float maxHeight = 0;

			// Only the first area added is used. An element that adds nothing, such as the base
			// implementation, reports a size of 0 by 0.
			if (composition.Content.Count > 0)
			{
				Area area = composition.Content[0];

				maxWidth = area.Width;
				maxHeight = area.Height;
			}

			// Clears the area pointing into the scratch composition so later layout starts fresh.
			Reset();

			return new Size(maxWidth, maxHeight);
		}

		/// <summary>
		/// Adds no content and always reports that everything fit.
		/// </summary>
		virtual public MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			return MeasureResult.All;
		}

		public IElementState GetState()
		{
			return GetStateImpl();
		}

		virtual protected IElementState GetStateImpl()
		{
			return new ElementState(_area);
		}

		public void SetState(IElementState state)
		{
			SetStateImpl(state);
		}

		/// <summary>
		/// Throws InvalidCastException when given a state object that is not an ElementState.
		/// </summary>
		virtual protected void SetStateImpl(IElementState state)
		{
			_area = ((ElementState)state).Area;
		}

		virtual public void Reset()
		{
			_area = null;
		}

		virtual public void Process(IVisitor visitor)
		{
		}
	}
}
