/*
 * Lays out a container element: it measures its child elements inside a composition of its own,
 * then places that composition into the parent's composition. The box settings (width, height,
 * borders, spacings, paddings, background and foreground) start as shared default objects. The
 * public properties swap in a fresh object on first read, while the Get methods hand back whatever
 * the field holds. Measure sizes the box, measures the children into it, fits the box to them, and
 * may decline to place it when it overflows. Process walks this node and then its children for a
 * visitor.
 */
using System;
using System.Drawing;

using Obmevel.Report.Projection;

namespace Obmevel.Report
{
    /// <summary>
    /// 容器节点
    /// </summary>
    internal class Site : Panel, ISite, IChain
    {
        #region *** Field Defines ***
        /// <summary>
        /// Explicit position. When null, the site flows vertically after earlier content, and its
        /// height counts toward the parent's used height.
        /// </summary>
        private Location _location = null;

        /// <summary>
        /// These fields hold either the shared default instance or an owned instance. The property
        /// getters tell the two apart by reference equality with the defaults.
        /// </summary>
        private Width _width = null;
        private Height _height = null;

        private Borders _borders = null;
        private Spacings _spacings = null;
        private Paddings _paddings = null;

        private Background _background = null;
        private Foreground _foreground = null;

        private bool _keepWithNext = false;
        #endregion

        /// <summary>
        /// Every style field starts as the shared default, so a site that is never customized
        /// allocates none of its own style objects.
        /// </summary>
        public Site(Report report, IElement parent)
            : base(report, parent)
        {
            _width       = DefaultWidth;
            _height      = DefaultHeight;
            _borders     = DefaultBorders;
            _spacings    = DefaultSpacings;
            _paddings    = DefaultPaddings;
            _background  = DefaultBackground;
            _foreground  = DefaultForeground;
        }

        /// <summary>
        /// Creates an absolutely placed site: the location shifts the box from the parent's scene
        /// origin and supplies its angle.
        /// </summary>
        public Site(Report report, IElement parent, Location location)
            : this(report, parent)
        {
            _location = location;
        }

        #region *** Properties Implemention ***
        public override ElementType Type
        {
            get
            {
                return ElementType.Site;
            }
        }
        public Location Location
        {
            get
            {
                return _location;
            }
        }
        public Width Width
        {
            get
            {
                // Reading the property replaces the shared default with a new Width, so changes
                // made through the returned object affect only this site and not every other site
                // pointing at the default. The other style properties follow the same pattern.
                if (_width == DefaultWidth) _width = new Width();
                return _width;
            }
            set
            {
                if (value != null)
                {
                    _width = value;
                }
                else
                {
                    // Assigning null restores the shared default instead of storing null, so
                    // Measure can dereference the field without a null check.
                    _width = DefaultWidth;
                }
            }
        }
        public Height Height
        {
            get
            {
                if (_height == DefaultHeight) _height = new Height();
                return _height;
            }
            set
            {
                if (value != null)
                {
                    _height = value;
                }
                else
                {
                    _height = DefaultHeight;
                }
            }
        }
        public Borders Borders
        {
            get
            {
                if (_borders == DefaultBorders) _borders = new Borders();
                return _borders;
            }
            set
            {
                if (value != null)
                {
                    _borders = value;
                }
                else
                {
                    _borders = DefaultBorders;
                }
            }
        }
        public Spacings Spacings
        {
            get
            {
                if (_spacings == DefaultSpacings) _spacings = new Spacings();
                return _spacings;
            }
            set
            {
                if (value != null)
                {
                    _spacings = value;
                }
                else
                {
                    _spacings = DefaultSpacings;
                }
            }
        }
        public Paddings Paddings
        {
            get
            {
                if (_paddings == DefaultPaddings) _paddings = new Paddings();
                return _paddings;
            }
            set
            {
                if (value != null)
                {
                    _paddings = value;
                }
                else
                {
                    _paddings = DefaultPaddings;
                }
            }
        }
        public Background Background
        {
            get
            {
                if (_background == DefaultBackground) _background = new Background();
                return _background;
            }
            set
            {
                if (value != null)
                {
                    _background = value;
                }
                else
                {
                    _background = DefaultBackground;
                }
            }
        }
        public Foreground Foreground
        {
            get
            {
                if (_foreground == DefaultForeground) _foreground = new Foreground();
                return _foreground;
            }
            set
            {
                if (value != null)
                {
                    _foreground = value;
                }
                else
                {
                    _foreground = DefaultForeground;
                }
            }
        }
        public bool KeepWithNext
        {
            get
            {
                return _keepWithNext;
            }
            set
            {
                _keepWithNext = value;
            }
        }
        #endregion

        #region *** Methods Implemention ***
        /// <summary>
        /// Unlike the Width property, this returns the field as is, possibly the shared default,
        /// without allocating. The other Get methods behave the same way.
        /// </summary>
        public Width GetWidth()
        {
            return _width;
        }
        public Height GetHeight()
        {
            return _height;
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

        public override MeasureResult Measure(Projection.Composition composition, Obmevel.Graphics.IGraphics graphics, bool breakApart)
        {
            #region *** Instance Size ***
            float width = 0F;
            // A large provisional height lets the children be measured without a practical height
            // limit. It is trimmed once their usage is known.
            float height = 65535F;

            switch (_width.Type)
            {
                case WidthType.Default:
                    // Default width fills the parent's scene minus the horizontal spacings.
                    width = composition.Scene.Width - _spacings.Left - _spacings.Right;
                    break;
                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;
                case WidthType.Relative:
                    // Relative width is a percentage of that same space. For example, a 500-wide
                    // scene with spacings of 10 on each side and a value of 50 gives (500 - 20) *
                    // 50 / 100 = 240.
                    width = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value / 100F;
                    break;
            }
            if (width < 0F) width = 0F; // 防止Site超出容器右边界情况出现
            #endregion

            #region *** Create Deputy Composition ***
            // The deputy is the box the children are measured into. It is linked to the parent
            // composition and shares this site's style objects by reference.
            Obmevel.Report.Projection.Composition deputy = new Obmevel.Report.Projection.Composition();
            deputy.Parent = composition;
            deputy.Left = composition.Scene.Left;
            deputy.Top = composition.Scene.Top;
            deputy.Width = width;
            deputy.Height = height;
            deputy.Borders = _borders;
            deputy.Spacings = _spacings;
            deputy.Paddings = _paddings;
            deputy.Background = _background;
            deputy.Foreground = _foreground;

            // An explicit location offsets from the parent's scene origin and ignores both the
            // spacings and the parent's used height. Otherwise the box starts below the content
            // already placed, after the top spacing.
            if (_location != null)
            {
                deputy.Left += _location.Left;
                deputy.Top += _location.Top;
                deputy.Angle = _location.Angle;
            }
            else
            {
                deputy.Left += _spacings.Left;
                deputy.Top += composition.ActiveHeight + _spacings.Top;
            }
            // Called after position and size are set, so the scene reflects them before any child
            // is measured.
            deputy.ResetScene();
            #endregion

            #region *** Transfer to Deputy ***
            // Children add their areas to the deputy, and the same breakApart flag is passed on to
            // each of them.
            foreach (Element element in _content)
            {
                element.Measure(deputy, graphics, breakApart);
            }

            // Bounds are accumulated by union over every area the children placed, starting from
            // an empty rectangle at the origin.
            Obmevel.Graphics.Rectangle bounds = new Obmevel.Graphics.Rectangle(0F, 0F, 0F, 0F);
            for (int i = 0, l = deputy.Content.Count; i < l; i++)
            {
                bounds = deputy.Content[i].GetBounds(graphics).Union(bounds.X, bounds.Y, bounds.Width, bounds.Height);
            }

            deputy.ActiveHeight = bounds.Height;

            // When the deputy reports unused height, it is subtracted, shrinking the provisional
            // height toward what the content needs.
            if (deputy.ResidualHeight > 0F) deputy.Height -= deputy.ResidualHeight;
            #endregion

            #region *** Defines Final Size ***
            switch (_width.Type)
            {
                case WidthType.Default:
                    // Default width now shrinks to the children's bounds, rather than the full
                    // available width used while measuring.
                    width = bounds.Width;
                    break;
                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;
                case WidthType.Relative:
                    width = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth)_width).Value / 100F;
                    break;
            }
            deputy.Width = width;

            switch (_height.Type)
            {
                case HeightType.Default:
                    height = deputy.Height;
                    break;
                case HeightType.Direct:
                    height = ((DirectHeight)_height).Value;
                    break;
                case HeightType.Relative:
                    // Relative height is a percentage of the parent's remaining height less the
                    // vertical spacings, whereas relative width uses the scene width.
                    height = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight)_height).Value / 100F;
                    break;
            }
            // The configured height can only enlarge the box. Content taller than a Direct or
            // Relative height keeps its measured height.
            if (deputy.Height < height) deputy.Height = height;
            #endregion

            #region *** Final Adjust ***

            // 评估是否要分割
            if (_location == null)
            {
                // Only flowing sites are checked against the parent's remaining height, so a site
                // with a location is placed regardless of size.
                if (deputy.Height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
                {
                    // When splitting is allowed, the site is placed even though it overflows.
                    // Otherwise the measure is abandoned, and nothing is added to the parent or to
                    // its used height.
                    if (!breakApart)
                    {
                        Reset(); // 退出前设置元素计算标记为未计算
                        return MeasureResult.None;
                    }
                }
            }

            // 布局容器的相对坐标
            deputy.ResetScene();
            // 调整内部元素的相对坐标基于新坐标
            for (int i = 0, l = deputy.Content.Count; i < l; i++)
            {
                Area area = deputy.Content[i];

                // Shifts each child so the top-left corner of the union bounds becomes the
                // deputy's origin.
                area.Left = area.Left - bounds.X;
                area.Top = area.Top - bounds.Y;
            }
            #endregion

            // The deputy becomes one of the parent's areas, and later bounds unions in the parent
            // include it.
            composition.Content.Add(deputy);

            _area = deputy; // 创建成功，设置region属性

            // Location是绝对位置，所以这里需要额外考虑
            if (_location == null)
            {
                // Advances the parent's used height by the box plus its vertical spacings, so the
                // next flowing element starts below it.
                composition.ActiveHeight += deputy.Height + _spacings.Top + _spacings.Bottom;
            }

            // Reached both when the site fits and when it overflows with splitting allowed.
            return MeasureResult.All;
        }

        public override void Process(IVisitor visitor)
        {
            // The visitor sees this site before its children and receives Exit after all of them,
            // letting it wrap the children's processing.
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
