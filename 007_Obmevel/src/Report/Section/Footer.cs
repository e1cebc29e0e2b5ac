/*
 * A section footer measures its children into a private composition of height 65535 and shrinks it
 * by its residual height. Its Height style can then raise that height to a direct value or to a
 * percentage of the parent's residual height. Child areas are shifted by the union bounds origin.
 * The composition is appended to the parent, and the parent's active height grows by the final
 * height. The footer always reports MeasureResult.All, so it is never split across pages.
 */
using System;

namespace Obmevel.Report.Section
{
    class Footer : Panel, IFooter
    {
        #region bool Members
        bool _repeat;

        public bool Repeat { get { return _repeat; } set { _repeat = value; } }
        #endregion
        #region .ctor
        public Footer(Report report, IElement parent)
            : base(report, parent)
        {
            // Repeat defaults to true, and Height starts as the shared DefaultHeight instance.
            _repeat = true;
            _height = DefaultHeight;
        }
        #endregion
        #region IElement Members
        public override ElementType Type { get { return ElementType.SectionFooter; } }
        #endregion

        #region Height Style Attribute
        Height _height;

        /// <summary>
        /// While the field still holds DefaultHeight, the getter stores a new Height first. Edits
        /// made through this property then change only this footer's instance, never the shared
        /// default. Assigning null restores DefaultHeight.
        /// </summary>
        public Height Height
        {
            get
            {
                if (_height == DefaultHeight) _height = new Height();
                return _height;
            }

            set
            {
                if (value != null) _height = value; else _height = DefaultHeight;
            }
        } // Height

        /// <summary>
        /// Returns the raw field without the swap, so it can return DefaultHeight itself.
        /// </summary>
        public Height GetHeight()
        {
            return _height;
        } // GetHeight
        #endregion

        #region Measure and Locate
        /// <summary>
        /// Unlike Decoration, Width stays the full scene width and only the height is fitted to the
        /// content.
        /// </summary>
        public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart)
        {
            Obmevel.Report.Projection.Composition composition2 = new Obmevel.Report.Projection.Composition();
            composition2.Parent = composition;
            composition2.Left = composition.Scene.Left;
            composition2.Top = composition.Scene.Top + composition.ActiveHeight;
            composition2.Width = composition.Scene.Width;
            composition2.Height = 65535;
            composition2.ResetScene();

            foreach (Element element in _content) element.Measure(composition2, graphics, breakApart);


            Obmevel.Graphics.Rectangle bounds = new Obmevel.Graphics.Rectangle(0, 0, 0, 0);
            for (int i = 0, n = composition2.Content.Count; i < n; i++)
            {
                bounds = composition2.Content[i].GetBounds(graphics).Union(bounds.X, bounds.Y, bounds.Width, bounds.Height);
            }


            // Only the height follows the measured bounds here.
            composition2.ActiveHeight = bounds.Height;

            if (composition2.ResidualHeight > 0) composition2.Height -= composition2.ResidualHeight;
            composition2.ResetScene();

            // The Height style acts only as a minimum. Other height types leave the measured
            // height unchanged. Example: with a measured height of 60, a direct height of 80 gives
            // 80, but a direct height of 50 keeps 60.
            float height = composition2.Height;
            switch (_height.Type)
            {
                case HeightType.Direct:
                    height = ((DirectHeight)_height).Value;
                    break;

                case HeightType.Relative:
                    // The percentage is taken of the parent's residual height. Example: residual
                    // 400 and a value of 25 give 100.
                    height = composition.ResidualHeight * ((RelativeHeight)_height).Value / 100;
                    break;
            }
            if (composition2.Height < height) composition2.Height = height;

            composition2.ResetScene();

            // Shifts every child area back by the bounds origin.
            for (int i = 0, n = composition2.Content.Count; i < n; i++)
            {
                Obmevel.Report.Projection.Area area = composition2.Content[i];
                area.Left -= bounds.X;
                area.Top -= bounds.Y;
            }

            composition.Content.Add(composition2);
            _area = composition2;
            composition.ActiveHeight += composition2.Height;

            return MeasureResult.All;
        }
        #endregion

        #region Process
        /// <summary>
        /// Visits the footer, then its children, then calls Exit.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process((IFooter)this);

            foreach (Element element in _content) element.Process(visitor);

            visitor.Exit((IFooter)this);
        } // Process
        #endregion
        // class Footer
    }
}
