/*
 * Measures a section watermark much as a header is measured, but with no height setting. Children
 * are measured into a tall private composition, the union of their bounds fixes both its width and
 * its active height, and the children are shifted to that union's origin. The result is appended
 * to the parent composition and always reported as fully placed.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Projection;
using Size = Obmevel.Graphics.Size;
using Rectangle = Obmevel.Graphics.Rectangle;

namespace Obmevel.Report.Section
{
	internal class Watermark:Panel,IWatermark
	{
		private bool	_repeat;

		public Watermark(Report report,IElement parent)
            : base(report, parent)
		{
			_repeat=true;
		}

		public override ElementType Type
		{
			get{return ElementType.SectionWatermark;}
		}

		public bool Repeat
		{
			get{return _repeat;}
			set{_repeat=value;}
		}

		public override MeasureResult Measure(Projection.Composition composition,IGraphics graphics,bool breakApart)
		{
			//Create temp composition to map over.
			var temp=new Projection.Composition();
			temp.Parent=composition;
			temp.Left=composition.Scene.Left;
			temp.Top=composition.Scene.Top+composition.ActiveHeight;
			temp.Width=composition.Scene.Width;
			// 65535 gives effectively unbounded room while measuring.
			temp.Height=UInt16.MaxValue;
			temp.ResetScene();

            //Measure watermark.
			foreach(Element element in _content)
                element.Measure(temp,graphics,breakApart);

			//Units watermark bounds.
			Rectangle bounds=new Rectangle(0,0,0,0);
			for(int i=0,l=temp.Content.Count;i<l;i++)
				bounds=temp.Content[i].GetBounds(graphics).Union(bounds.X,bounds.Y,bounds.Width,bounds.Height);
			// Unlike a header, the width shrinks to the content; Section.AddPage then centers the
			// composition on the page.
			temp.Width=bounds.Width;
			temp.ActiveHeight=bounds.Height;

			//Calculate height.
			if(temp.ResidualHeight>0)
				temp.Height-=temp.ResidualHeight;
			temp.ResetScene();

			//Compensate child areas positions for watermark.
			for(int i=0,l=temp.Content.Count;i<l;i++)
			{
				var cell=temp.Content[i];
				cell.Left-=bounds.X;
				cell.Top-=bounds.Y;
			}

			//Add watermark to parent composition.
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
