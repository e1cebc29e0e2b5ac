using System;

using IGraphics = Obmevel.Graphics.IGraphics;
using DataBinding = Obmevel.Report.Data.DataBinding;

namespace Obmevel.Report
{
	/// <summary>
	/// Graphics Image element.
	/// </summary>
	internal class Image
		:
			Element, IImage
	{
		/**
		 * @private
		 */
		private Obmevel.Graphics.Image	_value;
		private Location		_location;
		private DataBinding		_binding;
		private Width			_width;
		private Height			_height;
		private Spacings		_spacings;

		/**
		 * @public
		 */

		/// <summary>
		/// Initialize a new instance of the Image class.
		/// </summary>
		/// <param name="report">Parent report</param>
		/// <param name="parent">Parent element</param>
		public Image(Report report, IElement parent)
			:
				this(report, parent, null)
		{
		}

		/// <summary>
		/// Initialize a new instance of the Image class.
		/// </summary>
		/// <param name="report">Parent report</param>
		/// <param name="parent">Parent element</param>
		/// <param name="value">Graphics to display</param>
		public Image(Report report, IElement parent, Obmevel.Graphics.Image value)
			:
				base(report, parent)
		{
			_value		= value;
			_width		= DefaultWidth;
			_height		= DefaultHeight;
			_spacings	= DefaultSpacings;
		}

		/// <summary>
		/// Initialize a new instance of the Image class.
		/// </summary>
		/// <param name="report">Parent report</param>
		/// <param name="parent">Parent element</param>
		/// <param name="value">Graphics to display</param>
		/// <param name="location">Location parameters</param>
		public Image(Report report, IElement parent, Obmevel.Graphics.Image value, Location location)
			:
				this(report, parent, value)
		{
			_location = location;
		}

		/// <summary>
		/// Get element type.
		/// </summary>
		public override ElementType Type { get { return ElementType.Image; } }

		/// <summary>
		/// Get/set graphics to display.
		/// </summary>
		public Obmevel.Graphics.Image Value { get { return _value; } set { _value = value; } }

		/// <summary>
		/// Get location parameters.
		/// </summary>
		public Location Location { get { return _location; } }

		/// <summary>
		/// Get/set data binding.
		/// </summary>
		public DataBinding Binding { get { return _binding; } set { _binding = value; } }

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
		/// Get/set external spacings. 
		/// </summary>
		public Spacings Spacings
		{
			get { return _spacings == DefaultSpacings ? _spacings = new Spacings() :	_spacings; }
			set { _spacings = value != null ? value : DefaultSpacings; }
		}

		/*!
		 * @see Obmevel.Report.IImage#GetWidth
		 */
		public Width GetWidth()
		{
			return _width;
		}

		/*!
		 * @see Obmevel.Report.IImage#GetHeight
		 */
		public Height GetHeight()
		{
			return _height;
		}

		/*!
		 * @see Obmevel.Report.IImage#GetSpacings
		 */
		public Spacings GetSpacings()
		{
			return _spacings;
		}

		/*!
		 * @see Obmevel.Report.Element#Measure
		 */
		public override MeasureResult Measure(Obmevel.Report.Projection.Composition composition, IGraphics graphics, bool breakApart)
		{
			// Image source
			Obmevel.Graphics.Image value = _value;
			if (_binding != null)
				value = _binding.EvaluateToImage((IElement)this);

			// Width

			float	w = 0.0f;

			switch (_width.Type) {
				case WidthType.Default:
				if (value != null)
					w = Obmevel.Utils.Converter.PixelsToPoints(value.Width);
				break;
				
				case WidthType.Direct:
				w = ((DirectWidth) _width).Value;
				break;
				
				case WidthType.Relative:
				w = (composition.Scene.Width - _spacings.Left - _spacings.Right) * ((RelativeWidth) _width).Value / 100.0f;
				break;
			}

			// Height

			float	h = 0.0f;

			switch (_height.Type) {
				case HeightType.Default:
				if (value != null)
					h = Obmevel.Utils.Converter.PixelsToPoints(value.Height);
				break;
				
				case HeightType.Direct:
				h = ((DirectHeight) _height).Value;
				break;

				case HeightType.Relative:
				h = (composition.ResidualHeight - _spacings.Top - _spacings.Bottom) * ((RelativeHeight) _height).Value / 100.0f;
				break;
			}

			// Coerce image dimensions

			if (value != null) {
				if (_width.Type == WidthType.Default && _height.Type != HeightType.Default)
					w = (float)value.Width / (float)value.Height * h;
				if (_height.Type == HeightType.Default && _width.Type != WidthType.Default)
					h = (float)value.Height / (float)value.Width * w;
			}

			if (w < 0.0f) w = 0.0f;
			if (h < 0.0f) h = 0.0f;

			// Create image

			Obmevel.Report.Projection.Image.Image element = new Obmevel.Report.Projection.Image.Image(value);
			element.Parent	= composition;
			element.Left	= composition.Scene.Left;
			element.Top		= composition.Scene.Top;
			element.Width	= w;
			element.Height	= h;
			element.Spacings= _spacings;

			// Align image

			if (_location != null) {
				element.Left += _location.Left;
				element.Top += _location.Top;

				element.Angle = _location.Angle;
			}
			else {
				element.Left += _spacings.Left;
				element.Top += composition.ActiveHeight + _spacings.Top;
			}
			element.ResetScene();

			// Check image boundaries

			if (_location == null && h > composition.ResidualHeight - _spacings.Top - _spacings.Bottom)
				return MeasureResult.None;

			// Add image
			composition.Content.Add(element);
			if (_area == null)
				_area = element;

			// Set next block
			if (_location == null)
				composition.ActiveHeight += h + _spacings.Top + _spacings.Bottom;

			return MeasureResult.All;
		}

		/*!
		 * @see Obmevel.Report.IElement#Process
		 */
		public override void Process(IVisitor visitor)
		{
			visitor.Process((IImage) this);
			visitor.Exit((IImage) this);
		}
	}
}
