/*
 * Models one section of a report: page size, orientation and margins, the per-page headers,
 * footers, watermarks and decorations, and the body content. Each Add* method creates an element
 * with this section as parent and adds it to the matching list. Find, Select and Perform walk the
 * five lists in one fixed order: headers, footers, watermarks, decorations, then content. Measure
 * paginates the content into a projection section. AddPage builds each page with its header,
 * footer, watermark and decoration and returns the body composition, which the loop fills, opening
 * a new page whenever an element does not fully fit and moving runs of keep-with-next elements on
 * as a unit.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Projection;
using Obmevel.Report.Flow;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Slot;
using Obmevel.Report.Text;
using Obmevel.Report.Tree;
using static Obmevel.Report.Element;

namespace Obmevel.Report.Section
{
	internal class Section:ISection,IElement
	{
		private Report					_report;
		private string					_id;
		private IDataContext		    _dataContext;
		private bool					_flip;
		private PageSize				_size;
		private Orientation				_orientation;
		private Alignment				_alignment;
		private Borders					_borders;
		private Spacings				_spacings;
		private Paddings				_paddings;
		private Background				_background;
		private Foreground				_foreground;
		private HeaderCollection		_headers;
		private FooterCollection		_footers;
		private WatermarkCollection		_watermarks;
		private DecorationCollection	_decorations;
		private ElementCollection		_content;

		public Section(Report report)
		{
			_report=report;
			_size=PageSize.Letter;
			_orientation=Orientation.Portrait;
			_alignment=DefaultAlignment;
			_borders=DefaultBorders;
			_spacings=DefaultSpacings;
			_paddings=DefaultPaddings;
			_background=DefaultBackground;
			_foreground=DefaultForeground;
			_headers=new HeaderCollection();
			_footers=new FooterCollection();
			_watermarks=new WatermarkCollection();
			_decorations=new DecorationCollection();
			_content=new ElementCollection();
		}

		public ElementType Type
		{
			get{return ElementType.Section;}
		}

		public Report Report
		{
			get{return _report;}
		}

		ISection IElement.Section
		{
			get{return this;}
		}

		/// <summary>
		/// A section is the root of its element tree, so it has no parent and is its own section.
		/// </summary>
		IElement IElement.Parent
		{
			get{return null;}
		}

		public string Id
		{
			get{return _id;}
			set{_id=value;}
		}
		
		public IDataContext DataContext
		{
			get
			{
				// Falls back to the report's data context when none is set on the section;
				// GetDataContext returns only the section's own, which may be null.
				if(_dataContext==null)
					return _report.DataContext;
				return _dataContext;
			}
			set{_dataContext=value;}
		}

		public IDataContext GetDataContext()
		{
			return _dataContext;
		}
		
		public bool Flip
		{
			get{return _flip;}
			set{_flip=value;}
		}

		public PageSize Size
		{
			get{return _size;}
			set
			{
				// Null resets the size to Letter instead of storing null, so AddPage can always
				// read page dimensions.
				if(value!=null)
					_size=value;
				else
					_size=PageSize.Letter;
			}
		}

		public Orientation Orientation
		{
			get{return _orientation;}
			set{_orientation=value;}
		}

		/// <summary>
		/// Like the other style properties, reading replaces the default with a new instance so
		/// edits stay on this section, and null restores the default; the Get* methods below return
		/// the stored value, default included.
		/// </summary>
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

		public Spacings Spacings
		{
			get
			{
				if(_spacings==DefaultSpacings)
					_spacings=new Spacings();
				return _spacings;
			}
			set
			{
				if(value!=null)
					_spacings=value;
				else
					_spacings=DefaultSpacings;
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

		public HeaderCollection Headers
		{
			get{return _headers;}
		}

		public FooterCollection Footers
		{
			get{return _footers;}
		}

		public WatermarkCollection Watermarks
		{
			get{return _watermarks;}
		}

		public DecorationCollection Decorations
		{
			get{return _decorations;}
		}

		public ElementCollection Content
		{
			get{return _content;}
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

		public IHeader AddHeader()
		{
			var header=new Header(_report,this);
			_headers.Add(header);
			return header;
		}

		public IFooter AddFooter()
		{
			var footer=new Footer(_report,this);
			_footers.Add(footer);
			return footer;
		}

		public IWatermark AddWatermark()
		{
			var watermark=new Watermark(_report,this);
			_watermarks.Add(watermark);
			return watermark;
		}

		public IDecoration AddDecoration()
		{
			var decoration=new Decoration(_report,this);
			_decorations.Add(decoration);
			return decoration;
		}

		public IText AddText()
		{
			var text=new Text.Text(_report,this);
			_content.Add(text);
			return text;
		}

		public IImage AddImage()
		{
			var image=new Image(_report,this);
			_content.Add(image);
			return image;
		}

		public IImage AddImage(Obmevel.Graphics.Image image)
		{
			var el=new Image(_report,this,image);
			_content.Add(el);
			return el;
		}

		public IMetafile AddMetafile()
		{
			var metafile=new Metafile(_report,this);
			_content.Add(metafile);
			return metafile;
		}

		public IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile)
		{
			var meta=new Metafile(_report,this,metafile);
			_content.Add(meta);
			return meta;
		}

		/// <summary>
		/// Both ids must be non-empty; the extension is created through the report's factory before
		/// the frame is added to content.
		/// </summary>
		public IFrame AddFrame(String factoryId,String extensionId)
		{
			if(String.IsNullOrEmpty(factoryId))
				throw new ArgumentException("factoryId");
			if(String.IsNullOrEmpty(extensionId))
				throw new ArgumentException("extensionId");
			var extension=_report.GetExtensionFactory(factoryId).CreateExtension(extensionId);
			var frame=new Frame(_report,this,extension);
			_content.Add(frame);
			return frame;
		}

		public IGroup AddGroup()
		{
			var group=new Group(_report,this);
			_content.Add(group);
			return group;
		}

		public IGrid AddGrid()
		{
			var grid=new Grid.Grid(_report,this);
			_content.Add(grid);
			return grid;
		}

		public ISlot AddSlot()
		{
			var slot=new Slot.Slot(_report,this);
			_content.Add(slot);
			return slot;
		}

		public IList AddList()
		{
			var list=new List.List(_report,this);
			_content.Add(list);
			return list;
		}

		public ITree AddTree()
		{
			var tree=new Tree.Tree(_report,this);
			_content.Add(tree);
			return tree;
		}

		public IFlow AddFlow()
		{
			var flow=new Flow.Flow(_report,this);
			_content.Add(flow);
			return flow;
		}

		public ISite AddSite()
		{
			var site=new Site(_report,this);
			_content.Add(site);
			return site;
		}

		public ICanvas AddCanvas()
		{
			var canvas=new Canvas(_report,this);
			_content.Add(canvas);
			return canvas;
		}

		public Repeater.IRepeater AddRepeater()
		{
			var repeater=new Repeater.Repeater(_report,this);
			_content.Add(repeater);
			return repeater;
		}

		public IPageNumber AddPageNumber()
		{
			var number=new PageNumber(_report,this);
			_content.Add(number);
			return number;
		}

		/// <summary>
		/// A null or empty reference is rejected with ArgumentException before anything is added.
		/// </summary>
		public IPageReference AddPageReference(String reference)
		{
			if(String.IsNullOrEmpty(reference))
				throw new ArgumentException("reference");
			var refer=new PageReference(_report,this,reference);
			_content.Add(refer);
			return refer;
		}

		public IPageBreak AddPageBreak()
		{
			var pageBreak=new PageBreak(_report,this);
			_content.Add(pageBreak);
			return pageBreak;
		}

		public IGap AddGap()
		{
			var gap=new Gap(_report,this);
			_content.Add(gap);
			return gap;
		}

		/// <summary>
		/// Empties all five lists; settings such as size, orientation and margins are kept.
		/// </summary>
		public void Clear()
		{
			_headers.Clear();
			_footers.Clear();
			_watermarks.Clear();
			_decorations.Clear();
			_content.Clear();
		}

		/// <summary>
		/// The element's Type picks the list, and every other type is removed from content; an
		/// element whose Type does not match its class makes the cast throw.
		/// </summary>
		public void Remove(IElement element)
		{
			switch(element.Type)
			{
				case ElementType.SectionHeader:
					_headers.Remove((Header)element);
					break;
				case ElementType.SectionFooter:
					_footers.Remove((Footer)element);
					break;
				case ElementType.SectionWatermark:
					_watermarks.Remove((Watermark)element);
					break;
				case ElementType.SectionDecoration:
					_decorations.Remove((Decoration)element);
					break;
				default:
					_content.Remove((Element)element);
					break;
			}
		}

		/// <summary>
		/// Returns the first match, searching headers, footers, watermarks, decorations, then
		/// content, or null when nothing matches.
		/// </summary>
		public IElement Find(Predicate<IElement> match)
		{
			foreach(var header in _headers)
			{
				if(match(header))
					return header;
			}
			foreach(var footer in _footers)
			{
				if(match(footer))
					return footer;
			}
			foreach(var watermark in _watermarks)
			{
				if(match(watermark))
					return watermark;
			}
			foreach(var decoration in _decorations)
			{
				if(match(decoration))
					return decoration;
			}
			foreach(var element in _content)
			{
				if(match(element))
					return element;
			}
			return null;
		}

		public IElement Find(Func<IElement,int,bool> match)
		{
			// The index given to match is the position within the element's own list and restarts
			// at zero for each list; e.g. the first footer gets 0 even after three headers.
			int index=0;
			foreach(var header in _headers)
			{
				if(match(header,index))
					return header;
				index++;
			}
			index=0;
			foreach(var footer in _footers)
			{
				if(match(footer,index))
					return footer;
				index++;
			}
			index=0;
			foreach(var watermark in _watermarks)
			{
				if(match(watermark,index))
					return watermark;
				index++;
			}
			index=0;
			foreach(var decoration in _decorations)
			{
				if(match(decoration,index))
					return decoration;
				index++;
			}
			index=0;
			foreach(var element in _content)
			{
				if(match(element,index))
					return element;
				index++;
			}
			return null;
		}

		/// <summary>
		/// Collects every match in the same list order Perform uses.
		/// </summary>
		public List<IElement> Select(Predicate<IElement> match)
		{
			var elements=new List<IElement>();
			Perform(match,(element) => {elements.Add(element);});
			return elements;
		}

        public List<IElement> Select(Func<IElement, int, bool> match)
		{
			var elements=new List<IElement>();
			Perform(match,(element) => {elements.Add(element);});
			return elements;
		}

		/// <summary>
		/// Runs action on each matching element and visits every list in full; unlike Find it does
		/// not stop at the first match.
		/// </summary>
		public void Perform(Predicate<IElement> match,Action<IElement> action)
		{
			foreach(var header in _headers)
			{
				if(match(header))
					action(header);
			}
			foreach(var footer in _footers)
			{
				if(match(footer))
					action(footer);
			}
			foreach(var watermark in _watermarks)
			{
				if(match(watermark))
					action(watermark);
			}
			foreach(var decoration in _decorations)
			{
				if(match(decoration))
					action(decoration);
			}
			foreach(var element in _content)
			{
				if(match(element))
					action(element);
			}
			
		}

		public void Perform(Func<IElement,int,bool> match,Action<IElement> action)
		{
			int index=0;
			foreach(var header in _headers)
			{
				if(match(header,index))
					action(header);
				index++;
			}
			index=0;
			foreach(var footer in _footers)
			{
				if(match(footer,index))
					action(footer);
				index++;
			}
			index=0;
			foreach(var watermark in _watermarks)
			{
				if(match(watermark,index))
					action(watermark);
				index++;
			}
			index=0;
			foreach(var decoration in _decorations)
			{
				if(match(decoration,index))
					action(decoration);
				index++;
			}
			index=0;
			foreach(var element in _content)
			{
				if(match(element,index))
					action(element);
				index++;
			}
		}

        public void Measure(Projection.Section section, IGraphics graphics)
		{
			//Gather headers.
			var headers=new HeaderCollection();
			// AddPage consumes these copies page by page, clearing slots and re-appending
			// repeating items, so the section's own lists stay unchanged and a later Measure
			// starts from them again.
			foreach(var element in _headers)
				headers.Add(element);

			//Gather footers.
			var footers=new FooterCollection();
			foreach(var element in _footers)
				footers.Add(element);

			//Gather watermarks.
			var watermarks=new WatermarkCollection();
			foreach(var element in _watermarks)
				watermarks.Add(element);

			//Gather decorations.
			var decorations=new DecorationCollection();
			foreach(var element in _decorations)
				decorations.Add(element);

			//Create page.
			int index=0;
            // Index counts this section's pages and picks which header, footer, watermark and
            // decoration each page gets.
            var composition = AddPage(section, graphics, headers, footers, watermarks, decorations, index);
			index++;

			//Measure content, from the start: an earlier projection left the elements placed.
			foreach(var element in _content)
				element.Reset();
            // True at the start of every page; it turns false once an element other than a page
            // break fits fully, and an element that places nothing while it is true is dropped
            // instead of retried.
            bool breakApart = true;
			// Start is the content index that opened the current page.
			int count=_content.Count,start=0;

			// Keep is the first element of a run of KeepWithNext chains, and keepMark is the
			// composition state before it; any element that is not KeepWithNext ends the run by
			// setting keep back to -1 at the bottom of the loop.
			int keep=-1;
            Projection.Composition.Marker keepMark = null;

			// The index only advances when an element is fully placed or dropped; a partial or
			// empty result leaves it in place, so the same element carries on onto the next page.
			for(int i=0;i<count;)
			{
				var element=_content[i];

				//Register keep section.
				if(element is IChain&&((IChain)element).KeepWithNext&&keep==-1)
				{
					// Only the first KeepWithNext element of a run is recorded, since keep is
					// still -1 only there.
					keep=i;
					keepMark=Projection.Composition.Mark(composition);
				}

				//Measure element.
				var status=element.Measure(composition,graphics,breakApart);

				//Is element fully or partially consumed?
                if (status != MeasureResult.All)
                {
					//Is element completely consumed?
                    if (status == MeasureResult.None && breakApart)
                    {
						//Skip element.
						keep=-1;
						// Nothing fit even on a fresh page, so the element is dropped, since
						// retrying would open pages without end; clearing keep also skips the
						// rollback.
						i++;
                    }

					//Rollback changes in keep section if any.
					if(keep>=0)
					{
						// The run moves to the next page only when it did not open this page, so a
						// run that already starts a page is not moved forever, and only when the
						// overflowing element is chained or placed nothing. E.g. keep=3, start=0,
						// and element 5, itself KeepWithNext, overflows: elements 3 to 5 are
						// reset, the composition is rolled back and i becomes 3.
						if(keep!=start&&((element is IChain&&((IChain)element).KeepWithNext)||status==MeasureResult.None))
						{
							//Reset measured elements in keep section.
							for(int e=keep;e<=i;_content[e++].Reset());
							i=keep;

							//Rollback.
							Projection.Composition.Rollback(composition,keepMark);
						}
						keep=-1;
					}

					//Align composition.
				    Projection.Composition.Align(composition,_alignment.Horizontal);
                    Projection.Composition.Align(composition,_alignment.Vertical);

					//Add page.
                    composition = AddPage(section, graphics, headers, footers, watermarks, decorations, index);
					// The new page restarts with breakApart on and start at the current element;
					// each page is aligned before it is left.
					index++;

					//Save composition start.
					start=i;

					//Break apart.
                    breakApart = true;
                }
                else
				{
					//Break apart is on until element isn't page break.
                    if (element.Type!=ElementType.PageBreak)
                        breakApart = false;

					//Element processed, proceed with next one.
					i++;
				}

				//Reset keep section.
				if((element is IChain&&((IChain)element).KeepWithNext)==false)
					keep=-1;
			}

			//Align root composition last time.
		    Projection.Composition.Align(composition,_alignment.Horizontal);
            // The last page is aligned here because the loop aligns a page only when leaving it.
            Projection.Composition.Align(composition,_alignment.Vertical);
		}

        /// <summary>
        /// Builds one page from the size and orientation and adds compositions for watermark,
        /// header, footer, body and decoration in that order. It returns the body composition,
        /// sized to what is left after the spacings and the header and footer heights.
        /// </summary>
        private Projection.Composition AddPage(Projection.Section section, IGraphics graphics, HeaderCollection headers, FooterCollection footers, WatermarkCollection watermarks, DecorationCollection decorations, int index)
		{
			//Calculate page size.
			float width=_size.Width;
			float height=_size.Height;
			// Landscape swaps the page size's width and height.
			if(_orientation==Orientation.Landscape)
			{
				width=_size.Height;
				height=_size.Width;
			}

			//Add page.
			var page=section.AddPage(width,height);
			// Index picks this page's header, footer, watermark and decoration below; a list with
			// no entry at index gives none.
			page.RelativeIndex=index;

			//Add and measure watermark.
			if(index<watermarks.Count)
			{
				var watermarkComposition=page.AddComposition();
				watermarkComposition.Width=width;
				watermarkComposition.Height=height;
				watermarkComposition.ResetScene();
				var watermark=watermarks[index];
				// The used slot is cleared and a repeating item is appended to the end, so the
				// list cycles; e.g. repeating headers [A,B] give A, B, A, B across pages, while a
				// single non-repeating header appears only on the first page.
				watermarks[index]=null;
				if(watermark.Repeat)
					watermarks.Add(watermark);
				watermark.Reset();
				watermark.Measure(watermarkComposition,graphics,false);
				Projection.Composition.Align(watermarkComposition,HorizontalAlignment.Center);
				Projection.Composition.Align(watermarkComposition,VerticalAlignment.Middle);
			}

			//Add and measure header.
			float hHeight=0.0f;
			if(index<headers.Count)
			{
				var headerComposition=page.AddComposition();
				headerComposition.Width=width;
				headerComposition.Height=height;
				headerComposition.ResetScene();
				var header=headers[index];
				headers[index]=null;
				if(header.Repeat)
					headers.Add(header);
				header.Reset();
				header.Measure(headerComposition,graphics,false);
				// Measured against the whole page, the header composition is shrunk by any
				// residual height, and the result is the space reserved above the body.
				if(headerComposition.ResidualHeight>0)
					headerComposition.Height-=headerComposition.ResidualHeight;
				headerComposition.ResetScene();
				hHeight=headerComposition.Height;
			}

			//Add and measure footer.
			float fHeight=0.0f;
			if(index<footers.Count)
			{
				var footerComposition=page.AddComposition();
				footerComposition.Width=width;
				footerComposition.Height=height;
				footerComposition.ResetScene();
				var footer=footers[index];
				footers[index]=null;
				if(footer.Repeat)
					footers.Add(footer);
				footer.Reset();
				footer.Measure(footerComposition,graphics,false);
				if(footerComposition.ResidualHeight>0)
					footerComposition.Height-=footerComposition.ResidualHeight;
				footerComposition.ResetScene();
				fHeight=footerComposition.Height;
				// The footer sits flush with the page's bottom edge.
				footerComposition.Top=height-fHeight;
			}

			//Add fg composition.
			var composition=page.AddComposition();

			//Add and measure decoration.
			if(index<decorations.Count)
			{
				var decorationComposition=page.AddComposition();
				decorationComposition.Width=width;
				decorationComposition.Height=height;
				decorationComposition.ResetScene();
				var decoration=decorations[index];
				decorations[index]=null;
				if(decoration.Repeat)
					decorations.Add(decoration);
				decoration.Reset();
				decoration.Measure(decorationComposition,graphics,false);
				Projection.Composition.Align(decorationComposition,HorizontalAlignment.Center);
				Projection.Composition.Align(decorationComposition,VerticalAlignment.Middle);
			}

			//Adjust root composition to borders.
			width-=_spacings.Left+_spacings.Right;
			// The body is the page minus the spacings and the header and footer heights, clamped
			// at zero when these exceed the page.
			if(width<0)
				width=0;
			height-=_spacings.Top+_spacings.Bottom+hHeight+fHeight;
			if(height<0)
				height=0;

			//Adjust position for flip flag.
			if(_flip&&(index+1)%2==0)
				composition.Left=_spacings.Right;
			else
				composition.Left=_spacings.Left;
			
			//Setup fg composition.
			composition.Top=hHeight+_spacings.Top;
			// With Flip on, pages at index 1, 3 and so on use the right spacing as their left
			// offset, so margins mirror; e.g. Left 30, Right 10 puts the body at x=10 on the
			// second page.
			composition.Width=width;
			composition.Height=height;
			composition.Borders=_borders;
			composition.Spacings=_spacings;
			composition.Paddings=_paddings;
			composition.Background=_background;
			composition.Foreground=_foreground;
			composition.ResetScene();

            return composition;
		}

		/// <summary>
		/// Visits the section, then headers, footers, watermarks, decorations and content in that
		/// order, then exits the section.
		/// </summary>
		public void Process(IVisitor visitor)
		{
			visitor.Process(this);
			foreach(var element in _headers)
				element.Process(visitor);
			foreach(var element in _footers)
				element.Process(visitor);
			foreach(var element in _watermarks)
				element.Process(visitor);
			foreach(var element in _decorations)
				element.Process(visitor);
			foreach(var element in _content)
				element.Process(visitor);
			visitor.Exit(this);
		}
	}
}
