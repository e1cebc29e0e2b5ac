using System;
using System.Collections.Generic;
using System.Xml;

using IState = Obmevel.Report.IElementState;
using State = Obmevel.Report.Element.ElementState;
using StateCollection = Obmevel.Report.Element.ElementStateCollection;
using Composition = Obmevel.Report.Projection.Composition;
using Area = Obmevel.Report.Projection.Area;
using IGraphics = Obmevel.Graphics.IGraphics;
using IText = Obmevel.Report.Text.IText;
using IGrid = Obmevel.Report.Grid.IGrid;
using ISlot = Obmevel.Report.Slot.ISlot;
using IList = Obmevel.Report.List.IList;
using ITree = Obmevel.Report.Tree.ITree;
using IFlow = Obmevel.Report.Flow.IFlow;
using IRepeater = Obmevel.Report.Repeater.IRepeater;

namespace Obmevel.Report
{
	/// <summary>
	/// Group element.
	/// </summary>
	internal class Group
		:
			Element, IGroup, IChain
	{
		/**
		 * @private
		 */
		private Location		_location;
		private Width			_width;
		private Height			_height;
		private Alignment		_alignment;
		private Borders			_borders;
		private Spacings		_spacings;
		private Paddings		_paddings;
		private Background		_background;
		private Foreground		_foreground;
		private ElementCollection	_content;
		private bool			_keepSolid;
		private bool			_keepWithNext;
		private bool			_stretchOnBreak;
		private float			_minHeightOnBreak;
		private int			_marker;

		/**
		 * @public
		 */

		/// <summary>
		/// Initialize a new instance of the Group class.
		/// </summary>
		/// <param name="report">Parent report</param>
		/// <param name="parent">Parent element</param>
		public Group(Report report, IElement parent)
			:
				base(report, parent)
		{
			_width		= DefaultWidth;
			_height		= DefaultHeight;
			_alignment	= DefaultAlignment;
			_borders		= DefaultBorders;
			_spacings	= DefaultSpacings;
			_paddings	= DefaultPaddings;
			_background	= DefaultBackground;
			_foreground	= DefaultForeground;
			_content		= new ElementCollection();
		}

		/// <summary>
		/// Initialize a new instance of the Group class.
		/// </summary>
		/// <param name="report">Parent report</param>
		/// <param name="parent">Parent element</param>
		/// <param name="location">Location parameters</param>
		public Group(Report report, IElement parent, Location location)
			:
				this(report, parent)
		{
			_location = location;
		}

		/// <summary>
		/// Get element type.
		/// </summary>
		public override ElementType Type { get { return ElementType.Group; } }

		/// <summary>
		/// Get location parameters.
		/// </summary>
		public Location Location { get { return _location; } }

		/// <summary>
		/// Get/set element width.
		/// </summary>
		public Width Width
		{
			get { return _width == DefaultWidth ? _width = new Width() : _width; }
			set { _width = value != null ? value : DefaultWidth; }
		}

		/// <summary>
		/// Get/set element height.
		/// </summary>
		public Height Height
		{
			get { return _height == DefaultHeight ? _height = new Height() : _height; }
			set { _height = value != null ? value : DefaultHeight; }
		}

		/// <summary>
		/// Get/set alignment.
		/// </summary>
		public Alignment Alignment
		{
			get { return _alignment == DefaultAlignment ? _alignment = new Alignment() : _alignment; }
			set { _alignment = value != null ? value : DefaultAlignment; }
		}

		/// <summary>
		/// Element borders.
		/// </summary>
		public Borders Borders
		{
			get { return _borders == DefaultBorders ? _borders = new Borders() : _borders; }
			set { _borders = value != null ? value : DefaultBorders; }
		}

		/// <summary>
		/// External spacings. 
		/// </summary>
		public Spacings Spacings
		{
			get { return _spacings == DefaultSpacings ? _spacings = new Spacings() :	_spacings; }
			set { _spacings = value != null ? value : DefaultSpacings; }
		}

		/// <summary>
		/// Internal paddings. 
		/// </summary>
		public Paddings Paddings
		{
			get { return _paddings == DefaultPaddings ? _paddings = new Paddings() : _paddings; }
			set { _paddings = value != null ? value : DefaultPaddings; }
		}

		/// <summary>
		/// Get/set background.
		/// </summary>
		public Background Background
		{
			get { return _background == DefaultBackground ? _background = new Background() : _background; }
			set { _background = value != null ? value : DefaultBackground; }
		}

		/// <summary>
		/// Get/set foreground.
		/// </summary>
		public Foreground Foreground
		{
			get { return _foreground == DefaultForeground ? _foreground = new Foreground() : _foreground; }
			set { _foreground = value != null ? value : DefaultForeground; }
		}

		/// <summary>
		/// Get child elements.
		/// </summary>
		public ElementCollection Content { get { return _content; } }

		/// <summary>
		/// Force group to be solid
		/// </summary>
		public bool KeepSolid { get { return _keepSolid; } set { _keepSolid = value; } }

		/// <summary>
		/// Force group to move all chained elements as a single object to the newt page.
		/// </summary>
		public bool KeepWithNext { get { return _keepWithNext; } set { _keepWithNext = value; } }

		/// <summary>
		/// Stretch group to complete current page if group contents has been moved to the new page.
		/// </summary>
		public bool StretchOnBreak { get { return _stretchOnBreak; } set { _stretchOnBreak = value; } }

		/// <summary>
		/// Set minimal group height required for splitting.
		/// </summary>
		public float MinHeightOnBreak { get { return _minHeightOnBreak; } set { _minHeightOnBreak = value; } }

		/*!
		 * @see Obmevel.Report.IGroup#GetWidth
		 */
		public Width GetWidth()
		{
			return _width;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetHeight
		 */
		public Height GetHeight()
		{
			return _height;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetAlignment
		 */
		public Alignment GetAlignment()
		{
			return _alignment;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetBorders
		 */
		public Borders GetBorders()
		{
			return _borders;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetSpacings
		 */
		public Spacings GetSpacings()
		{
			return _spacings;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetPaddings
		 */
		public Paddings GetPaddings()
		{
			return _paddings;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetBackground
		 */
		public Background GetBackground()
		{
			return _background;
		}

		/*!
		 * @see Obmevel.Report.IGroup#GetForeground
		 */
		public Foreground GetForeground()
		{
			return _foreground;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddText
		 */
		public IText AddText()
		{
			Obmevel.Report.Text.Text element = new Obmevel.Report.Text.Text(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddImage
		 */
		public IImage AddImage()
		{
			Image element = new Image(_report, this);
			_content.Add(element);
			return element;
		}

		/// <summary>
		/// Add image.
		/// </summary>
		/// <param name="image">graphics</param>
		/// <returns>Image</returns>
		public IImage AddImage(Obmevel.Graphics.Image image)
		{
			Image element = new Image(_report, this, image);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddMetafile
		 */
		public IMetafile AddMetafile()
		{
			Metafile element = new Metafile(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddMetafile
		 */
		public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
		{
			Metafile element = new Metafile(_report, this, metafile);
			_content.Add(element);
			return element;
		}

		/// <summary>
		/// Add frame.
		/// </summary>
		/// <param name="factoryId">Factory id</param>
		/// <param name="extensionId">Extension id</param>
		/// <returns>Frame</returns>
		public IFrame AddFrame(string factoryId, string extensionId)
		{
			if (factoryId == null) throw new ArgumentNullException("factoryId");
			if (extensionId == null) throw new ArgumentNullException("extensionId");

			IExtension extension = _report.GetExtensionFactory(factoryId).CreateExtension(extensionId);
			Frame element = new Frame(_report, this, extension);

			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddGroup
		 */
		public IGroup AddGroup()
		{
			Group element = new Group(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddGrid
		 */
		public IGrid AddGrid()
		{
			Obmevel.Report.Grid.Grid element = new Obmevel.Report.Grid.Grid(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddSlot
		 */
		public ISlot AddSlot()
		{
			Obmevel.Report.Slot.Slot element = new Obmevel.Report.Slot.Slot(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddList
		 */
		public IList AddList()
		{
			Obmevel.Report.List.List element = new Obmevel.Report.List.List(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddTree
		 */
		public ITree AddTree()
		{
			Obmevel.Report.Tree.Tree element = new Obmevel.Report.Tree.Tree(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddFlow
		 */
		public IFlow AddFlow()
		{
			Obmevel.Report.Flow.Flow element = new Obmevel.Report.Flow.Flow(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddSite
		 */
		public ISite AddSite()
		{
			Site element = new Site(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddCanvas
		 */
		public ICanvas AddCanvas()
		{
			Canvas element = new Canvas(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddRepeater
		 */
		public IRepeater AddRepeater()
		{
			Obmevel.Report.Repeater.Repeater element = new Obmevel.Report.Repeater.Repeater(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddPageNumber
		 */
		public IPageNumber AddPageNumber()
		{
			PageNumber element = new PageNumber(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddPageReference
		 */
		public IPageReference AddPageReference(string reference)
		{
			if (reference == null) throw new ArgumentNullException("reference");

			PageReference element = new PageReference(_report, this, reference);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddPageBreak
		 */
		public IPageBreak AddPageBreak()
		{
			PageBreak element = new PageBreak(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#AddGap
		 */
		public IGap AddGap()
		{
			Gap element = new Gap(_report, this);
			_content.Add(element);
			return element;
		}

		/*!
		 * @see Obmevel.Report.IGroup#Clear
		 */
		public void Clear()
		{
			_content.Clear();
		}

		/*!
		 * @see Obmevel.Report.IGroup#Remove
		 */
		public void Remove(IElement element)
		{
			_content.Remove((Element) element);
		}

		/*!
		 * @see Obmevel.Report.IGroup#Find
		 */
		public IElement Find(Predicate<IElement> match)
		{
			foreach (Element element in _content) {
				if (match(element))
					return element;
			}
			return null;
		}

		/*!
		 * @see Obmevel.Report.IGroup#Find
		 */
		public IElement Find(Func<IElement, int, bool> match)
		{
			int i = 0;
			foreach (Element element in _content) {
				if (match(element, i))
					return element;
				i++;
			}
			return null;
		}

		/*!
		 * @see Obmevel.Report.IGroup#Select
		 */
		public List<IElement> Select(Predicate<IElement> match)
		{
			List<IElement> list = new List<IElement>();
			Perform(match, delegate(IElement element) { list.Add(element); });
			return list;
		}

		/*!
		 * @see Obmevel.Report.IGroup#Select
		 */
		public List<IElement> Select(Func<IElement, int, bool> match)
		{
			List<IElement> list = new List<IElement>();
			Perform(match, delegate(IElement element) { list.Add(element); });
			return list;
		}

		/*!
		 * @see Obmevel.Report.IGroup#Perform
		 */
		public void Perform(Predicate<IElement> match, Action<IElement> action)
		{
			foreach (Element element in _content) {
				if (match(element))
					action(element);
			}
		}

		/*!
		 * @see Obmevel.Report.IGroup#Perform
		 */
		public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
		{
			int i = 0;
			foreach (Element element in _content) {
				if (match(element, i))
					action(element);
				i++;
			}
		}

		public void Load(string fileName)
		{
			XmlTextReader reader = new XmlTextReader(fileName);
			reader.XmlResolver = null;
			Load(reader);
			reader.Close();
		}

		public void Load(System.IO.Stream stream)
		{
			XmlTextReader reader = new XmlTextReader(stream);
			reader.XmlResolver = null;
			Load(reader);
			reader.Close();
		}

		public void Load(XmlTextReader reader)
		{
			Obmevel.Report.IO.Reader r = new Obmevel.Report.IO.Reader(_report, this);
			r.Read(reader);
		}

		/*!
		 * @see Obmevel.Report.Element#Measure
		 */
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			// Width

			float	w = 0.0f;

			switch (_width.Type) {
				case WidthType.Default:
				w = composition.Scene.Width - _spacings.Left - _spacings.Right;
				break;
				
				case WidthType.Direct:
				w = ((DirectWidth) _width).Value;
				break;
				
				case WidthType.Relative:
				w = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth) _width).Value / 100.0f;
				break;
			}
			if (w < 0.0f) w = 0.0f;

			// Height

			float	h = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
			if (h < 0.0f) h = 0.0f;

			// Initial content area

			Composition c = new Composition();
			c.Parent	= composition;
			c.Left		= composition.Scene.Left;
			c.Top		= composition.Scene.Top;
			c.Width		= w;
			c.Height	= h;

			// Set content area properties

			c.Borders	= _borders;
			c.Spacings	= _spacings;
			c.Paddings	= _paddings;
			c.Background	= _background;
			c.Foreground	= _foreground;

			// Align initial content area

			if (_location != null) {
				c.Left += _location.Left;
				c.Top += _location.Top;

				c.Angle = _location.Angle;
			}
			else {
				c.Left += _spacings.Left;
				c.Top += composition.ActiveHeight + _spacings.Top;
			}
			c.ResetScene();

			// Fill content area

			bool	b			= breakApart;
			int	i			= _marker,
				l			= _content.Count,
				m			= -1;
			Composition.Marker	mark		= null;

			while (i < l) {
				Element	element = _content[i];

				// Mark position if element is chained
				
				if (element is IChain && ((IChain) element).KeepWithNext && m == -1) {
					m = i;
					mark = Composition.Mark(c);
				}

				// Measure element

				MeasureResult	r = element.Measure(c, graphics, b);
				if (r != MeasureResult.All) {
					if (_keepSolid && !breakApart) {
						for (int j = _marker; j <= i; )
							_content[j++].Reset();
						return MeasureResult.None;
					}
					else if (i == _marker && r == MeasureResult.None)
						return MeasureResult.None;
					else if (m >= 0 && ((element is IChain && ((IChain) element).KeepWithNext) || (r == MeasureResult.None))) {
						// Rollback to the chained element
						
						for (int j = m; j <= i; )
							_content[j++].Reset();
						i = m;

						if (i == _marker)
							return MeasureResult.None;

						m = -1;
						Composition.Rollback(c, mark);
					}
					break;
				}
				i++;

				// Reset break apart flag after first measurement

				if (element.Type != ElementType.PageBreak)
					b = false;

				// Unmark if element is not chained

				if (!(element is IChain && ((IChain) element).KeepWithNext))
					m = -1;
			}
			
			if (c.ResidualHeight > 0.0f)
				c.Height -= c.ResidualHeight;

			// Height
			switch (_height.Type) {
				case HeightType.Default:
				h = c.Height;
				break;
				
				case HeightType.Direct:
				h = ((DirectHeight) _height).Value;
				break;
				
				case HeightType.Relative:
				h = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight) _height).Value / 100.0f;
				break;
			}
			if (_location == null && h > composition.ResidualHeight - _spacings.Top - _spacings.Bottom) {
				for (int j = _marker; j <= i && j < l; )
					_content[j++].Reset();
				return MeasureResult.None; // page break before small group
			}
			
			// Check split group
			if (i < l) {
				if (_stretchOnBreak)
					h = composition.ResidualHeight - _spacings.Top - _spacings.Bottom; // full page height
				if (c.Height < h)
					c.Height = h;
				if (_minHeightOnBreak > 0.0f && c.Height < _minHeightOnBreak) {
					for (int j = _marker; j <= i && j < l; )
						_content[j++].Reset();
					return MeasureResult.None; // page break before split group
				}
			}
			else {
				if (c.Height < h)
					c.Height = h; // force height
			}

			// Reset scene
			c.ResetScene();

			// Add content area
			composition.Content.Add(c);
			if (_area == null)
				_area = c;

			// Set next block
			if (_location == null)
				composition.ActiveHeight += c.Height + _spacings.Top + _spacings.Bottom;

			// Align content in context
			Composition.Align(c, _alignment.Horizontal);
			Composition.Align(c, _alignment.Vertical);

			// Store element marker
			_marker = i;

			// Return residual state
			return i < l ? MeasureResult.Some : MeasureResult.All;
		}

		/// <summary>
		/// Get element state.
		/// </summary>
		/// <returns>Element state</returns>
		protected override IState GetStateImpl()
		{
			StateCollection states = new StateCollection();
			foreach (Element element in _content)
				states.Add(element.GetState());

			return new GroupState(states, _marker, _area);
		}

		/// <summary>
		/// Set element state.
		/// </summary>
		/// <param name="state">Element state</param>
		protected override void SetStateImpl(IState state)
		{
			GroupState gstate = (GroupState) state;
			
			StateCollection states = gstate.ElementStates;
			if (states.Count == _content.Count) {
				int i = 0;
				foreach (Element element in _content)
					element.SetState(states[i++]);
			}
			_marker = gstate.Marker;

			base.SetStateImpl(state);
		}
	
		/*!
		 * @see Obmevel.Report.Element#Reset
		 */
		public override void Reset()
		{
			foreach (Element element in _content)
				element.Reset();
			_marker = 0;

			base.Reset();
		}

		/*!
		 * @see Obmevel.Report.IElement#Process
		 */
		public override void Process(IVisitor visitor)
		{
			visitor.Process((IGroup) this);
			foreach (Element element in _content)
				element.Process(visitor);
			visitor.Exit((IGroup) this);
		}

		/// <summary>
		/// Internal element state.
		/// </summary>
		private class GroupState
			:
				State
		{
			private StateCollection	_elementStates;
			private int				_marker;

			public GroupState(StateCollection elementStates, int marker, Area area)
				:
					base(area)
			{
				_elementStates	= elementStates;
				_marker		= marker;
			}

			public StateCollection ElementStates { get { return _elementStates; } }
			public int Marker { get { return _marker; } }
		}
	}
}
