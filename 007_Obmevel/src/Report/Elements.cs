/*
 * Concrete leaf elements: a frame drawn by an extension, a metafile image, a page reference and a
 * page number, plus the Location and Border value types they use. Each Measure works out a width
 * and height, builds a projection area inside the composition's scene, and places it either at a
 * fixed Location offset or in flow below composition.ActiveHeight with spacings added. If the area
 * does not fit in ResidualHeight, Measure returns None and leaves the composition unchanged.
 * Otherwise it adds the area to Content, records it in _area, and advances ActiveHeight only for
 * flowing elements. The public style properties replace the shared default object with a new one
 * on first read, while the Get methods return the field as stored without allocating.
 */
namespace Obmevel.Report
{
    using System;

    using Graphics;
    using Data;
    using Text;
    using Utils;
    using Projection;

    /// <summary>
    /// Reserves space whose size can come from the extension's OnMeasure when width or height is
    /// left as default.
    /// </summary>
    internal class Frame : Element, IFrame
    {
        private Location _location;
        private Width _width;
        private Height _height;
        private Spacings _spacings;
        private IExtension _extension;

        public Frame(Report report, IElement parent, IExtension extension)
            : base(report, parent)
        {
            _width = DefaultWidth;
            _height = DefaultHeight;
            _spacings = DefaultSpacings;
            _extension = extension;
        }

        public Frame(Report report, IElement parent, IExtension extension, Location location)
            : this(report, parent, extension)
        {
            _location = location;
        }

        public override ElementType Type
        {
            get
            {
                return ElementType.Frame;
            }
        }

        public Location Location
        {
            get
            {
                return _location;
            }
        }

        /// <summary>
        /// On first read, swaps the shared DefaultWidth for a private instance so a caller editing
        /// the result does not change every element. Setting null restores the shared default.
        /// </summary>
        public Width Width
        {
            get
            {
                if (_width == DefaultWidth)
                {
                    _width = new Width();
                }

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
                    _width = DefaultWidth;
                }
            }
        }

        public Height Height
        {
            get
            {
                if (_height == DefaultHeight)
                {
                    _height = new Height();
                }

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

        public Spacings Spacings
        {
            get
            {
                if (_spacings == Element.DefaultSpacings)
                {
                    _spacings = new Spacings();
                }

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

        public IExtension Extension
        {
            get
            {
                return _extension;
            }
        }

        /// <summary>
        /// Returns the field without swapping in a private copy, so it may be the shared default.
        /// </summary>
        public Width GetWidth()
        {
            return _width;
        }

        public Height GetHeight()
        {
            return _height;
        }

        public Spacings GetSpacings()
        {
            return _spacings;
        }

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            // With no extension, nothing is added and _area stays null.
            if (_extension == null)
            {
                return MeasureResult.All;
            }

            float width = 0.0f;
            float height = 0.0f;

            // OnMeasure is called only when at least one dimension is default. Its result is then
            // overwritten for any dimension that is direct or relative.
            if (_width.Type == WidthType.Default || _height.Type == HeightType.Default)
            {
                Size extentSize = _extension.OnMeasure(graphics);
                width = extentSize.Width;
                height = extentSize.Height;
            }

            switch (_width.Type)
            {
                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;

                // Percentage of the scene width less horizontal spacings. For example, a scene
                // width of 500, spacings of 10 on each side and a value of 50 give (500 - 20) * 50
                // / 100 = 240.
                case WidthType.Relative:
                    width = (composition.Scene.Width - _spacings.Left - _spacings.Right) *
                        ((RelativeWidth)_width).Value / 100.0f;
                    break;
            }

            switch (_height.Type)
            {
                case HeightType.Direct:
                    height = ((DirectHeight)_height).Value;
                    break;

                case HeightType.Relative:
                    // Uses ResidualHeight, the space still free in the composition, rather than
                    // the full scene height.
                    height = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) *
                        ((RelativeHeight)_height).Value / 100.0f;
                    break;
            }

            // Spacings larger than the available space can make the relative result negative, so
            // it is clamped to zero.
            if (width < 0.0f)
            {
                width = 0.0f;
            }

            if (height < 0.0f)
            {
                height = 0.0f;
            }

            Projection.Frame.Frame frame = new Projection.Frame.Frame(_extension);
            frame.Parent = composition;
            frame.Left = composition.Scene.Left;
            frame.Top = composition.Scene.Top;
            frame.Width = width;
            frame.Height = height;
            frame.Spacings = _spacings;

            // A Location places the frame at a fixed offset from the scene's top-left and applies
            // its angle. Otherwise the frame flows below the content already laid out.
            if (_location != null)
            {
                frame.Left += _location.Left;
                frame.Top += _location.Top;
                frame.Angle = _location.Angle;
            }
            else
            {
                frame.Left += _spacings.Left;
                frame.Top += composition.ActiveHeight + _spacings.Top;
            }

            // Called after all geometry and spacings are set so the scene reflects the final
            // values.
            frame.ResetScene();

            // Only flowing frames are checked. For example, a residual height of 100 with spacings
            // of 5 on top and bottom leaves 90, so a height of 95 returns None and the built frame
            // is discarded.
            if (_location == null && height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                return MeasureResult.None;
            }

            composition.Content.Add(frame);
            // Keeps the first area produced until Reset, even if Measure runs again and adds more
            // frames.
            if (_area == null)
            {
                _area = frame;
            }

            // Positioned frames consume no flow space. A flowing frame of height 40 with spacings
            // of 5 and 5 advances ActiveHeight by 50.
            if (_location == null)
            {
                composition.ActiveHeight += height + _spacings.Top + _spacings.Bottom;
            }

            return MeasureResult.All;
        }

        /// <summary>
        /// Visits this element and then exits at once, since it has no children.
        /// </summary>
        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }

    /// <summary>
    /// Image element whose height follows from its width and the metafile's aspect ratio. Only
    /// width is configurable.
    /// </summary>
    internal class Metafile : Element, IMetafile
    {
        private Obmevel.Graphics.Metafile _value;
        private Location _location;
        private Data.DataBinding _binding;
        private Width _width;
        private Spacings _spacings;

        public Metafile(Report report, IElement parent)
            : this(report, parent, null)
        {
        }

        public Metafile(Report report, IElement parent, Obmevel.Graphics.Metafile value)
            : base(report, parent)
        {
            _value = value;
            _width = DefaultWidth;
            _spacings = DefaultSpacings;
        }

        public Metafile(Report report, IElement parent, Obmevel.Graphics.Metafile value, Location location)
            : this(report, parent, value)
        {
            _location = location;
        }

        public override ElementType Type
        {
            get
            {
                return ElementType.Metafile;
            }
        }

        public Obmevel.Graphics.Metafile Value
        {
            get
            {
                return _value;
            }

            set
            {
                _value = value;
            }
        }

        public Location Location
        {
            get
            {
                return _location;
            }
        }

        public DataBinding Binding
        {
            get
            {
                return _binding;
            }

            set
            {
                _binding = value;
            }
        }

        public Width Width
        {
            get
            {
                if (_width == DefaultWidth)
                {
                    _width = new Width();
                }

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
                    _width = DefaultWidth;
                }
            }
        }

        public Spacings Spacings
        {
            get
            {
                if (_spacings == Element.DefaultSpacings)
                {
                    _spacings = new Spacings();
                }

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

        public Width GetWidth()
        {
            return _width;
        }

        public Spacings GetSpacings()
        {
            return _spacings;
        }

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            Obmevel.Graphics.Metafile metafile = _value;
            // A binding replaces the fixed value with the result evaluated against this element.
            if (_binding != null)
            {
                metafile = _binding.EvaluateToMetafile(this);
            }

            float width = 0.0f;
            switch (_width.Type)
            {
                // Uses the image's pixel width converted to points. With no metafile, the width
                // stays 0.
                case WidthType.Default:
                    if (metafile != null)
                    {
                        width = Converter.PixelsToPoints(metafile.Width);
                    }
                    break;

                case WidthType.Direct:
                    width = ((DirectWidth)_width).Value;
                    break;

                case WidthType.Relative:
                    width = (composition.Scene.Width - _spacings.Left - _spacings.Right) *
                        ((RelativeWidth)_width).Value / 100.0f;
                    break;
            }

            float height = 0.0f;
            if (metafile != null)
            {
                // Keeps the aspect ratio. For example, a 200 by 100 metafile drawn 150 wide gets a
                // height of 100 / 200 * 150 = 75.
                height = metafile.Height / metafile.Width * width;
                if (height < 0.0f)
                {
                    height = 0.0f;
                }
            }

            // The projection is built even when the metafile is null, giving a zero-height area.
            Projection.Metafile.Metafile projection = new Projection.Metafile.Metafile(metafile, _report.FontManager);
            projection.Parent = composition;
            projection.Left = composition.Scene.Left;
            projection.Top = composition.Scene.Top;
            projection.Width = width;
            projection.Height = height;
            projection.Spacings = _spacings;

            if (_location != null)
            {
                projection.Left += _location.Left;
                projection.Top += _location.Top;
                projection.Angle = _location.Angle;
            }
            else
            {
                projection.Left += _spacings.Left;
                projection.Top += composition.ActiveHeight + _spacings.Top;
            }

            projection.ResetScene();

            // Same fit rule as Frame: only flowing images can be rejected, and the projection is
            // then dropped.
            if (_location == null && height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                return MeasureResult.None;
            }

            composition.Content.Add(projection);
            if (_area == null)
            {
                _area = projection;
            }

            if (_location == null)
            {
                composition.ActiveHeight += height + _spacings.Top + _spacings.Bottom;
            }

            return MeasureResult.All;
        }

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }

    /// <summary>
    /// Prints a number through a template and format. The reference string is passed to the
    /// projection by way of this element.
    /// </summary>
    internal class PageReference : Element, IPageReference
    {
        private string _reference;
        private Location _location;
        private Text.Style _style;
        private string _template;
        private Spacings _spacings;
        private NumberFormat _format;
        private NumberAlignment _alignment;

        public PageReference(Report report, IElement parent, string reference)
            : base(report, parent)
        {
            _reference = reference;
            _style = Text.Text.DefaultStyle;
            // Defaults: the template "{0}" shows just the number, in decimal format and
            // right-aligned.
            _template = "{0}";
            _spacings = DefaultSpacings;
            _format = NumberFormat.Decimal;
            _alignment = NumberAlignment.Right;
        }

        public PageReference(Report report, IElement parent, string reference, Location location)
            : this(report, parent, reference)
        {
            _location = location;
        }

        public override ElementType Type
        {
            get
            {
                return ElementType.PageReference;
            }
        }

        public string Reference
        {
            get
            {
                return _reference;
            }
        }

        public Location Location
        {
            get
            {
                return _location;
            }
        }

        public Text.Style Style
        {
            get
            {
                if (_style == Text.Text.DefaultStyle)
                {
                    _style = new Text.Style();
                }

                return _style;
            }

            set
            {
                if (value != null)
                {
                    _style = value;
                }
                else
                {
                    _style = Text.Text.DefaultStyle;
                }
            }
        }

        public string Template
        {
            get
            {
                return _template;
            }

            // Null is rejected, unlike the style and spacings setters, which fall back to
            // defaults.
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }

                _template = value;
            }
        }

        public Spacings Spacings
        {
            get
            {
                if (_spacings == Element.DefaultSpacings)
                {
                    _spacings = new Spacings();
                }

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

        public NumberFormat Format
        {
            get
            {
                return _format;
            }

            set
            {
                _format = value;
            }
        }

        public NumberAlignment Alignment
        {
            get
            {
                return _alignment;
            }

            set
            {
                _alignment = value;
            }
        }

        public Text.Style GetStyle()
        {
            return _style;
        }

        public Spacings GetSpacings()
        {
            return _spacings;
        }

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            // The font must be set before FontMetrics is read below, since the height comes from
            // the current font.
            graphics.Font = _style.Font;

            Projection.PageReference.PageReference projection = new Projection.PageReference.PageReference(this);
            projection.Parent = composition;
            projection.Left = composition.Scene.Left;
            projection.Top = composition.Scene.Top;
            // Spans the full scene width less horizontal spacings. The line height is one font
            // line.
            projection.Width = composition.Scene.Width - _spacings.Left - _spacings.Right;
            projection.Height = graphics.FontMetrics.Height;
            projection.Spacings = _spacings;

            if (_location != null)
            {
                projection.Left += _location.Left;
                projection.Top += _location.Top;
                projection.Angle = _location.Angle;
            }
            else
            {
                projection.Left += _spacings.Left;
                projection.Top += composition.ActiveHeight + _spacings.Top;
            }

            projection.ResetScene();

            // Unlike Frame and Metafile, this check also applies when a Location is set, so a
            // positioned reference can still return None.
            if (projection.Height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                return MeasureResult.None;
            }

            composition.Content.Add(projection);
            // Overwritten on every successful Measure, so it holds the latest area rather than the
            // first.
            _area = projection;

            if (_location == null)
            {
                composition.ActiveHeight += projection.Height + _spacings.Top + _spacings.Bottom;
            }

            return MeasureResult.All;
        }

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }

    /// <summary>
    /// Fixed placement relative to the composition scene's top-left corner plus a rotation angle.
    /// Elements that have one skip flow layout.
    /// </summary>
    internal class Location
    {
        private float _left;
        private float _top;
        private float _angle;

        public Location(float left, float top, float angle)
        {
            _left = left;
            _top = top;
            _angle = angle;
        }

        public float Left
        {
            get
            {
                return _left;
            }
        }

        public float Top
        {
            get
            {
                return _top;
            }
        }

        public float Angle
        {
            get
            {
                return _angle;
            }
        }
    }

    /// <summary>
    /// Laid out the same way as PageReference, with the same defaults, but without a reference
    /// string. Its projection receives this element.
    /// </summary>
    internal class PageNumber : Element, IPageNumber
    {
        private Location _location;
        private Text.Style _style;
        private string _template;
        private Spacings _spacings;
        private NumberFormat _format;
        private NumberAlignment _alignment;

        public PageNumber(Report report, IElement parent)
            : base(report, parent)
        {
            _style = Text.Text.DefaultStyle;
            _template = "{0}";
            _spacings = DefaultSpacings;
            _format = NumberFormat.Decimal;
            _alignment = NumberAlignment.Right;
        }

        public PageNumber(Report report, IElement parent, Location location)
            : this(report, parent)
        {
            _location = location;
        }

        public override ElementType Type
        {
            get
            {
                return ElementType.PageNumber;
            }
        }

        public Location Location
        {
            get
            {
                return _location;
            }
        }

        public Text.Style Style
        {
            get
            {
                if (_style == Text.Text.DefaultStyle)
                {
                    _style = new Text.Style();
                }

                return _style;
            }

            set
            {
                if (value != null)
                {
                    _style = value;
                }
                else
                {
                    _style = Text.Text.DefaultStyle;
                }
            }
        }

        public string Template
        {
            get
            {
                return _template;
            }

            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }

                _template = value;
            }
        }

        public Spacings Spacings
        {
            get
            {
                if (_spacings == Element.DefaultSpacings)
                {
                    _spacings = new Spacings();
                }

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

        public NumberFormat Format
        {
            get
            {
                return _format;
            }

            set
            {
                _format = value;
            }
        }

        public NumberAlignment Alignment
        {
            get
            {
                return _alignment;
            }

            set
            {
                _alignment = value;
            }
        }

        public Text.Style GetStyle()
        {
            return _style;
        }

        public Spacings GetSpacings()
        {
            return _spacings;
        }

        public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
        {
            // Set first so the FontMetrics height read below matches this style's font.
            graphics.Font = _style.Font;

            Projection.PageNumber.PageNumber projection = new Projection.PageNumber.PageNumber(this);
            projection.Parent = composition;
            projection.Left = composition.Scene.Left;
            projection.Top = composition.Scene.Top;
            projection.Width = composition.Scene.Width - _spacings.Left - _spacings.Right;
            projection.Height = graphics.FontMetrics.Height;
            projection.Spacings = _spacings;

            if (_location != null)
            {
                projection.Left += _location.Left;
                projection.Top += _location.Top;
                projection.Angle = _location.Angle;
            }
            else
            {
                projection.Left += _spacings.Left;
                projection.Top += composition.ActiveHeight + _spacings.Top;
            }

            projection.ResetScene();

            // The fit check applies whether or not a Location is given.
            if (projection.Height > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
            {
                return MeasureResult.None;
            }

            composition.Content.Add(projection);
            // Replaced on every successful Measure.
            _area = projection;

            if (_location == null)
            {
                composition.ActiveHeight += projection.Height + _spacings.Top + _spacings.Bottom;
            }

            return MeasureResult.All;
        }

        public override void Process(IVisitor visitor)
        {
            visitor.Process(this);
            visitor.Exit(this);
        }
    }

    /// <summary>
    /// Wraps a single pen. The parameterless constructor leaves Pen null.
    /// </summary>
    public class Border
    {
        private Obmevel.Graphics.Pen _pen;

        public Border()
        {
        }

        public Border(Obmevel.Graphics.Pen pen)
        {
            _pen = pen;
        }

        public Obmevel.Graphics.Pen Pen
        {
            get
            {
                return _pen;
            }

            set
            {
                _pen = value;
            }
        }

        /// <summary>
        /// Parsing is delegated to Pen.Parse, and the resulting pen is wrapped in a new Border.
        /// </summary>
        public static Border Parse(string s)
        {
            return new Border(Obmevel.Graphics.Pen.Parse(s));
        }
    }
}
