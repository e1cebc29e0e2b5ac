/*
 * Holds a slot cell's content elements and lays them out top to bottom, possibly across several
 * passes. Measure builds a content composition inset by the cell's spacings, using the width set
 * in ActiveWidth beforehand. It measures elements from _marker onward until one does not fully
 * fit, then stores the resume index in _marker. _measured is set once the last element is placed.
 * Runs of keep-with-next elements are rolled back as a group when what follows them cannot be
 * placed. State capture stores the children together with the width, marker and completion flag,
 * and Reset clears them all.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Obmevel.Report.Text;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Tree;
using Obmevel.Report.Flow;
using Obmevel.Report.Repeater;

namespace Obmevel.Report.Slot
{
    /// <summary>
    /// Slot cell
    /// </summary>
	internal class Cell: Element, ICell 
	{
        /// <summary>
        /// Snapshot of layout progress: child states in content order, plus the width, the resume
        /// index and the completion flag.
        /// </summary>
        private class CellState: ElementState
        {
            private ElementStateCollection _elementStates;
            private float _activeWidth;
            private int _marker;
            private bool _measured;

            public CellState(ElementStateCollection elementStates, float activeWidth, int marker, bool measured, Area area)
                : base(area)
            {
                _elementStates = elementStates;
                _activeWidth = activeWidth;
                _marker = marker;
                _measured = measured;
            }

            public ElementStateCollection ElementStates
            {
                get { return _elementStates; }
            }

            public float ActiveWidth
            {
                get { return _activeWidth; }
            }

            public int Marker
            {
                get { return _marker; }
            }

            public bool Measured
            {
                get { return _measured; }
            }
        }

		private Width                 _width;
		private Alignment             _alignment;
		private Borders               _borders;
		private Spacings              _spacings;
		private Paddings              _paddings;
		private Background            _background;
		private Foreground            _foreground;
		private ElementCollection     _content;
		/// <summary>
		/// Width of the content area; it is assigned before Measure and cleared by Reset.
		/// </summary>
		private float                 _activeWidth;
		/// <summary>
		/// Index of the first element not yet fully placed; Measure resumes from here.
		/// </summary>
		private int                   _marker;
		/// <summary>
		/// Set once a pass places the last element; cleared by Reset and restored from state.
		/// </summary>
		private bool                  _measured;

		public Cell(Report report, IElement parent)
			: base(report, parent)
		{
			_width = DefaultWidth;
			_alignment = DefaultAlignment;
			_borders = DefaultBorders;
			_spacings = DefaultSpacings;
			_paddings = DefaultPaddings;
			_background = DefaultBackground;
			_foreground = DefaultForeground;
			_content = new ElementCollection();
		}

		public override ElementType Type
		{
			get { return ElementType.SlotCell;  }
		}

		public ISlot Slot
		{
			// The cast throws InvalidCastException when the parent is not an ISlot.
			get { return (ISlot)_parent;  }
		}

		public Width Width
		{
			// Reading any of these style properties replaces the default object with one owned by
			// this cell, so edits leave the default untouched; assigning null restores the
			// default.
			get
			{
				if (_width == DefaultWidth)
					_width = new Width();
				return _width; 
			}
			set
			{
				if (value != null)
					_width = value; 
				else
					_width = DefaultWidth;
			}
		}

		public Alignment Alignment
		{
			get
			{
				if (_alignment == DefaultAlignment)
					_alignment = new Alignment();
				return _alignment; 
			}
			set
			{
				if (value != null)
					_alignment = value; 
				else
					_alignment = DefaultAlignment;
			}
		}

		public Borders Borders
		{
			get
			{
				if (_borders == DefaultBorders)
					_borders = new Borders();
				return _borders; 
			}
			set
			{
				if (value != null)
					_borders = value; 
				else
					_borders = DefaultBorders;
			}
		}

		public Spacings Spacings
		{
			get
			{
				if (_spacings == DefaultSpacings)
					_spacings = new Spacings();
				return _spacings; 
			}
			set
			{
				if (value != null)
					_spacings = value; 
				else
					_spacings = DefaultSpacings;
			}
		}

		public Paddings Paddings
		{
			get
			{
				if (_paddings == DefaultPaddings)
					_paddings = new Paddings();
				return _paddings; 
			}
			set
			{
				if (value != null)
					_paddings = value; 
				else
					_paddings = DefaultPaddings;
			}
		}

		public Background Background
		{
			get
			{
				if (_background == DefaultBackground)
					_background = new Background();
				return _background; 
			}
			set
			{
				if (value != null)
					_background = value; 
				else
					_background = DefaultBackground;
			}
		}

		public Foreground Foreground
		{
			get
			{
				if (_foreground == DefaultForeground)
					_foreground = new Foreground();
				return _foreground; 
			}
			set
			{
				if (value != null)
					_foreground = value; 
				else
					_foreground = DefaultForeground;
			}
		}

		public ElementCollection Content
		{
			get { return _content;  }
		}

        public float ActiveWidth
        {
            get { return _activeWidth; }
            set { _activeWidth = value;  }
        }

        public bool Measured
        {
            get { return _measured;  }
        }

        #region Structure management

		/// <summary>
		/// The Get methods return the fields as they are, which may be the default objects, without
		/// the swap the properties perform.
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

		public Spacings GetSpacings()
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
        /// Each Add method creates the element with this cell as its parent and appends it, so
        /// content is laid out in the order of these calls.
        /// </summary>
        public IText AddText()
		{
			Text.Text text = new Text.Text(_report, this);
			_content.Add(text);
			return text;
		}

        public IImage AddImage()
        {
            Image image = new Image(_report, this);
            _content.Add(image);
            return image;
        }

        public IImage AddImage(Graphics.Image image)
        {
            Image img = new Image(_report, this, image);
            _content.Add(img);
            return img;
        }

        public IMetafile AddMetafile()
        {
            Metafile metafile = new Metafile(_report, this);
            _content.Add(metafile);
            return metafile;
        }

        public IMetafile AddMetafile(Graphics.Metafile metafile)
        {
            Metafile metaf = new Metafile(_report, this, metafile);
            _content.Add(metaf);
            return metaf;
        }

        /// <summary>
        /// Both ids are required; the extension comes from the report's factory for factoryId and
        /// is wrapped in a new frame.
        /// </summary>
        public IFrame AddFrame(string factoryId, string extensionId)
        {
            if (factoryId == null)
                throw new ArgumentNullException(@"factoryId");
            
            if (extensionId == null)
                throw new ArgumentNullException(@"extensionId");

            IExtension extension = _report.GetExtensionFactory(factoryId).CreateExtension(extensionId);

            Frame frame = new Frame(_report, this, extension);
            _content.Add(frame);
            return frame;
        }

		public IGroup AddGroup()
		{
			Group group = new Group(_report, this);
			_content.Add(group);
			return group;
		}

        public Grid.IGrid AddGrid()
        {
            Grid.Grid grid = new Grid.Grid(_report, this);
            _content.Add(grid);
            return grid;
        }
        
        public ISlot AddSlot()
        {
            Slot slot = new Slot(_report, this);
            _content.Add(slot);
            return slot;
        }

        public List.IList AddList()
        {
            List.List list = new List.List(_report, this);
            _content.Add(list);
            return list;
        }

        public Tree.ITree AddTree()
        {
            Tree.Tree tree = new Tree.Tree(_report, this);
            _content.Add(tree);
            return tree;
        }

        public Flow.IFlow AddFlow()
        {
            Flow.Flow flow = new Flow.Flow(_report, this);
            _content.Add(flow);
            return flow;
        }

        public ISite AddSite()
        {
            Site site = new Site(_report, this);
            _content.Add(site);
            return site;
        }

        public ICanvas AddCanvas()
        {
            Canvas canvas = new Canvas(_report, this);
            _content.Add(canvas);
            return canvas;
        }

        public Repeater.IRepeater AddRepeater()
        {
            Repeater.Repeater repeater = new Repeater.Repeater(_report, this);
            _content.Add(repeater);
            return repeater;
        }

    	public IPageNumber AddPageNumber()
    	{
    		PageNumber pageNumber = new PageNumber(_report, this);
    		_content.Add(pageNumber);
    		return pageNumber;
    	}

        public IPageReference AddPageReference(string reference)
        {
            if (null == reference)
                throw new ArgumentNullException("reference");

            PageReference pageReference = new PageReference(_report, this, reference);
            _content.Add(pageReference);
            return pageReference;
        }

        public IPageBreak AddPageBreak()
        {
            PageBreak pageBreak = new PageBreak(_report, this);
            _content.Add(pageBreak);
            return pageBreak;
        }

        public IGap AddGap()
        {
            Gap gap = new Gap(_report, this);
            _content.Add(gap);
            return gap;
        }

        public void Clear()
        {
            _content.Clear();
        }

        public void Remove(IElement element)
        {
            // The cast makes anything that is not an Element throw.
            _content.Remove((Element)element);
        }

        #endregion

        #region LINQ-like methods

        public IElement Find(Predicate<IElement> match)
        {
            foreach (Element element in _content)
            {
                if (match(element))
                    return element;
            }
            return null;
        }

        /// <summary>
        /// The index given to match counts every element, matched or not.
        /// </summary>
        public IElement Find(Func<IElement, int, bool> match)
        {
            int index = 0;
            foreach (Element element in _content)
            {
                if (match(element, index))
                    return element;
                index++;
            }
            return null;
        }

        public List<IElement> Select(Predicate<IElement> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, element => elements.Add(element));
            return elements;
        }

        public List<IElement> Select(Func<IElement, int, bool> match)
        {
            List<IElement> elements = new List<IElement>();
            Perform(match, element => elements.Add(element));
            return elements;
        }

        public void Perform(Predicate<IElement> match, Action<IElement> action)
        {
            foreach (Element element in _content)
            {
                if (match(element))
                    action(element);
            }
        }

        public void Perform(Func<IElement, int, bool> match, Action<IElement> action)
        {
            int index = 0;
            foreach (Element element in _content)
            {
                if (match(element, index))
                    action(element);
                index++;
            }
        }

        #endregion

        #region Report items measuring

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            // Space inside the vertical spacings, clamped at zero so a residual smaller than the
            // spacings gives an empty content height rather than a negative one.
            float height = composition.ResidualHeight - _spacings.Top - _spacings.Bottom;
            if (height < 0.0f)
                height = 0.0f;

            // The content is offset by the left and top spacings and carries the cell's styling;
            // for example, a scene left of 20 with a left spacing of 4 puts it at 24.
            Projection.Composition content = new Projection.Composition();
            content.Parent = composition;
            content.Left = composition.Scene.Left + _spacings.Left;
            content.Top = composition.Scene.Top + _spacings.Top;
            content.Width = _activeWidth;
            content.Height = height;
            content.Borders = _borders;
            content.Spacings = _spacings;
            content.Paddings = _paddings;
            content.Background = _background;
            content.Foreground = _foreground;
            content.ResetScene();

            // The breakApart flag is passed on to leading page breaks and to the first other
            // element only; once that element has fitted, later elements are measured with it off.
            bool bApart = breakApart;
            int elementIndex = _marker;
            int elementCount = _content.Count;
            // Start of the current keep-with-next run, -1 when no run is open; keepMarker records
            // the content's state so the run can be rolled back.
            int keepIndex = -1;
            Obmevel.Report.Projection.Composition.Marker keepMarker = null;
            while (elementIndex < elementCount)
            {
                Element element = _content[elementIndex];

                // Only the first member opens a run; later members leave keepIndex as it is.
                if (element is IChain && ((IChain)element).KeepWithNext && keepIndex == -1)
                {
                    keepIndex = elementIndex;
                    keepMarker = Obmevel.Report.Projection.Composition.Mark(content);
                }

                MeasureResult result = element.Measure(content, graphics, bApart);
                // An element that fits only partly or not at all ends this pass; elementIndex
                // stays on it so the next pass resumes there.
                if (result != MeasureResult.All)
                {
                    // Nothing was written
                    if (elementIndex == _marker && result == MeasureResult.None)
                        return MeasureResult.None;

                    // The run is undone when the failing element itself keeps with next, or when
                    // it placed nothing. For example, if element 2 keeps with next and element 3
                    // returns None, both are reset, the content is rolled back, and the pass ends
                    // after element 1.
                    if (keepIndex >= 0 && ((element is IChain && ((IChain)element).KeepWithNext) || result == MeasureResult.None))
                    {
                        for (int i = keepIndex; i <= elementIndex; i++)
                        {
                            _content[i].Reset();
                        }
                        // A run that began at the resume point would leave nothing placed, so the
                        // cell reports None rather than an empty area.
                        if (keepIndex == _marker)
                            return MeasureResult.None;
                        else
                        {
                            elementIndex = keepIndex;
                            keepIndex = -1;
                            Projection.Composition.Rollback(content, keepMarker);
                            break;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
                elementIndex++;

                if (element.Type != ElementType.PageBreak)
                    bApart = false;

                // An element that does not keep with next closes any open run, because it is the
                // follower the run was waiting for.
                if (!(element is IChain) || !((IChain)element).KeepWithNext)
                    keepIndex = -1;
            }

            // Add cell-composition onto the page-composition
            composition.Content.Add(content);

            // Store area in the member variable for further use (especially for Mark and Rollback methods)
            if (_area == null)
                _area = content;

            // Discard unvisible part
            if (content.ResidualHeight > 0.0f)
                content.Height -= content.ResidualHeight;

            // Update marker
            _marker = elementIndex;
 
            // Return the result
            if (elementIndex < elementCount)
                return MeasureResult.Some;
            
            // Only a pass that places the last element marks the cell measured; a cell with no
            // content gets here at once.
            _measured = true;
            return MeasureResult.All;
        }

        #endregion

        #region State management

        protected override IElementState GetStateImpl()
        {
            ElementStateCollection childStates = new ElementStateCollection();
            foreach (Element child in _content)
            {
                childStates.Add(child.GetState());
            }

            // Including the marker and the measured flag means restoring a state also restores
            // where Measure resumes.
            return new CellState(childStates, _activeWidth, _marker, _measured, _area);
        }

        protected override void SetStateImpl(IElementState state)
        {
            // Child states are restored only when the content count matches; the width, marker and
            // flag are restored regardless.
            CellState cellState = (CellState)state;
            ElementStateCollection childStates = cellState.ElementStates;
            if (childStates.Count == _content.Count)
            {
                int i = 0;
                foreach (Element child in _content)
                {
                    child.SetState(childStates[i++]);
                }
            }

            _activeWidth = cellState.ActiveWidth;
            _marker = cellState.Marker;
            _measured = cellState.Measured;

            base.SetStateImpl(state);
        }

        #endregion

        #region Actions

        /// <summary>
        /// Returns the cell and its children to the unmeasured state, so the next Measure starts
        /// from the first element.
        /// </summary>
        public override void Reset()
        {
            foreach (Element element in _content)
            {
                element.Reset();
            }
            _activeWidth = 0.0f;
            _marker = 0;
            _measured = false;
            base.Reset();
        }

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            foreach (Element element in _content)
            {
                element.Process(visitor);
            }
            visitor.Exit(this);
        }

        #endregion
	}
    
}
