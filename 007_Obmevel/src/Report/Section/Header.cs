/*
 * Measures a section header into a private composition at the parent's current fill level and
 * sizes it from the union of its children's bounds. It then enlarges the composition to any Direct
 * or Relative height setting, appends it to the parent and advances the parent's active height. It
 * is never split: Measure always reports everything placed.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Projection;
using Size = Obmevel.Graphics.Size;
using Rectangle = Obmevel.Graphics.Rectangle;

namespace Obmevel.Report.Section
{
	internal class Header:Panel,IHeader
	{
		private bool		_repeat;
		private Height		_height;

		public Header(Report report,IElement parent)
			:base(report,parent)
		{
			_repeat=true;
			_height=DefaultHeight;
		}

		public override ElementType Type
		{
			get{return ElementType.SectionHeader;}
		}

		public bool Repeat
		{
			get{return _repeat;}
			set{_repeat=value;}
		}

		public Height Height
		{
			get
			{
				if(_height==DefaultHeight)
					_height=new Height();
				return _height;
			}
			set
			{
				if(value!=null)
					_height=value;
				else
					_height=DefaultHeight;
			}
		}

		public Height GetHeight()
		{
			return _height;
		}

        public override MeasureResult Measure(Projection.Composition composition, Graphics.IGraphics graphics, bool breakApart)
		{
			//Create temp composition to map over.
			var temp=new Projection.Composition();
			temp.Parent=composition;
			temp.Left=composition.Scene.Left;
			temp.Top=composition.Scene.Top+composition.ActiveHeight;
			temp.Width=composition.Scene.Width;
			// 65535 gives effectively unbounded room, so children are measured without running out
			// of height.
			temp.Height=UInt16.MaxValue;
			temp.ResetScene();

			//Measure header.
			foreach(Element element in _content)
				element.Measure(temp,graphics,breakApart);

			//Units header bounds.
			Rectangle bounds=new Rectangle(0,0,0,0);
			for(int i=0,l=temp.Content.Count;i<l;i++)
				bounds=temp.Content[i].GetBounds(graphics).Union(bounds.X,bounds.Y,bounds.Width,bounds.Height);
			// The joint bounds of all children give the used height, and the composition is shrunk
			// by its residual height.
			temp.ActiveHeight=bounds.Height;

			//Calculate height.
			if(temp.ResidualHeight>0)
				temp.Height-=temp.ResidualHeight;
			temp.ResetScene();
			float height=temp.Height;
			// Direct is absolute; Relative is a percent of the parent's residual height, e.g. 25
			// with 400 left gives 100.
			switch(_height.Type)
			{
				case HeightType.Direct:
					height=((DirectHeight)_height).Value;
					break;
				case HeightType.Relative:
					height=composition.ResidualHeight*((RelativeHeight)_height).Value/100.0f;
					break;
			}
			// The setting only enlarges: content taller than the setting keeps its own height.
			if(temp.Height<height)
				temp.Height=height;
			temp.ResetScene();

			//Compensate child areas positions for header.
			for(int i=0,l=temp.Content.Count;i<l;i++)
			{
				var cell=temp.Content[i];
				cell.Left-=bounds.X;
				cell.Top-=bounds.Y;
			}

			//Add header to parent composition.
			composition.Content.Add(temp);
			_area=temp;

			//Adjust parent composition active height.
			composition.ActiveHeight+=temp.Height;

			return MeasureResult.All;
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			foreach(Element element in _content)
				element.Process(visitor);
			visitor.Exit(this);
		}
	}
}
