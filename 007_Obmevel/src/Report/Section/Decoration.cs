/*
 * A section decoration measures its children into a private, nearly unbounded composition and then
 * shrinks that composition to the bounding box of what was placed. It then appends the composition
 * to the parent composition and advances the parent's active height. It always reports
 * MeasureResult.All, so it is never split. Process walks it as a visitor pair around its children.
 */
using System;

namespace Obmevel.Report.Section
{
    class Decoration : Panel, IDecoration
    {
        #region bool Members
        bool _repeat;

        public bool Repeat { get { return _repeat; } set { _repeat = value; } }
        #endregion
        #region .ctor
        public Decoration(Report report, IElement parent)
            : base(report, parent)
        {
            // Repeat starts as true; nothing in this class reads it.
            _repeat = true;
        }
        #endregion
        #region IElement Members
        public override ElementType Type { get { return ElementType.SectionDecoration; } }
        #endregion

        #region Measure and Locate
        /// <summary>
        /// Measure never checks the parent's remaining height; the child composition starts 65535
        /// high. After measuring, it takes the content size. Example: child areas spanning
        /// X=10..110 and Y=5..45 give Width 100 and ActiveHeight 40.
        /// </summary>
        public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart)
        {
            Obmevel.Report.Projection.Composition composition2 = new Obmevel.Report.Projection.Composition();
            composition2.Parent = composition;
            composition2.Left = composition.Scene.Left;
            // Starts directly below whatever the parent has already placed.
            composition2.Top = composition.Scene.Top + composition.ActiveHeight;
            composition2.Width = composition.Scene.Width;
            composition2.Height = 65535;
            composition2.ResetScene();

            foreach (Element element in _content) element.Measure(composition2, graphics, breakApart);


            // Accumulates the bounds of every child area into one rectangle, starting from a zero
            // rectangle.
            Obmevel.Graphics.Rectangle bounds = new Obmevel.Graphics.Rectangle(0, 0, 0, 0);
            for (int i = 0, n = composition2.Content.Count; i < n; i++)
            {
                bounds = composition2.Content[i].GetBounds(graphics).Union(bounds.X, bounds.Y, bounds.Width, bounds.Height);
            }


            composition2.Width = bounds.Width;
            composition2.ActiveHeight = bounds.Height;

            // Reduces Height by a positive ResidualHeight. ResetScene is called again because the
            // size has changed.
            if (composition2.ResidualHeight > 0) composition2.Height -= composition2.ResidualHeight;
            composition2.ResetScene();

            // Moves every child area by the bounds origin. Example: with bounds.X = 10, an area at
            // Left 30 moves to 20.
            for (int i = 0, n = composition2.Content.Count; i < n; i++)
            {
                Obmevel.Report.Projection.Area area = composition2.Content[i];
                area.Left -= bounds.X;
                area.Top -= bounds.Y;
            }

            composition.Content.Add(composition2);
            // Remembers the produced composition as this element's area.
            _area = composition2;
            composition.ActiveHeight += composition2.Height;

            return MeasureResult.All;
        }
        #endregion

        #region Process
        /// <summary>
        /// The visitor gets Process for the decoration, then each child in order, then Exit. This
        /// lets it keep enter and leave state.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process((IDecoration)this);

            foreach (Element element in _content) element.Process(visitor);

            visitor.Exit((IDecoration)this);
        } // Process
        #endregion
        // class Decoration
    }
}
