using System;
using Obmevel.Graphics;
using Obmevel.Utils;
using Obmevel.Report;
using Obmevel.Report.Projection;
using Obmevel.Report.Projection.Image;

namespace Obmevel.Report.QuickTable
{
	/// <summary>
	/// Image cell.
	/// </summary>
	internal class ImageCell : Cell, IImageCell
	{
		private Image _image;
		private Color _transparentColor;
		/// <summary>
		/// Opacity kept in [0, 1]. The constructor starts it at 1, and the Alpha setter rejects
		/// anything outside that range.
		/// </summary>
		private float _alpha;
		
		/// <summary>
		/// Creates a new instance of ImageCell.
		/// </summary>
		public ImageCell(Report report, Row row, Image image):base(report, row)
		{
			_image = image;
			_alpha = 1.0f;
		}

		/// <summary>
		/// Gets an element type.
		/// </summary>
		public override ElementType Type
		{
			get
			{
				return ElementType.QuickTableImageCell;
			}
		}
		
        /// <summary>
        /// Gets an image.
        /// </summary>
        public Image Image
        {
        	get
        	{
        		return _image;
        	}
        }

		/// <summary>
		/// Gets or sets a transparent color of the <see cref="Image"/>.
		/// </summary>
		public Color TransparentColor
		{
			get
			{
				return _transparentColor;
			}
			set
			{
				_transparentColor = value;
			}
		}

        /// <summary>
        /// Gets or sets an alpha channel value of the <see cref="Image"/>.
        /// </summary>
        public float Alpha
        {
            get
            {
                return _alpha;
            }
            set
            {
                // Both ends are allowed, so 0 and 1 are valid values.
                if (value < 0.0f || value > 1.0f)
                    throw new ArgumentOutOfRangeException(null, "[0.0, 1.0]");

                _alpha = value;
            }
        }

		/// <summary>
		/// Sets a string value for <see cref="TransparentColor"/>.
		/// </summary>
		/// <param name="value">
		/// A string representation like in XML document. Specify a "Auto" if an <see cref="Image"/> should use
		/// a color of the first pixel as transparent color.
		/// </param>
		/// <exception cref="ArgumentNullException">Raised if set null.</exception>
		/// <exception cref="ArgumentException">Raised if an invalid color.</exception>
		/// <exception cref="FormatException"></exception>
		/// <exception cref="OverflowException"></exception>
		public void SetTransparentColor(string value)
		{
			if (value == null)
				throw new ArgumentNullException("value");

			// Only the exact, case-sensitive text "Auto" takes the top-left pixel. Any other text,
			// including "auto", goes to Color.Parse.
			if (value == "Auto")
				_transparentColor = _image.GetPixel(0, 0);
			else
				_transparentColor = Color.Parse(value);
		}

		/// <summary>
		/// Measures a visual size of the content.
		/// </summary>
		/// <param name="composition">A <see cref="Composition"/> instance.</param>
		/// <param name="graphics">An <see cref="IGraphics"/> instance.</param>
		/// <param name="mode"><see cref="MeasureMode"/> enumeration constant.</param>
		/// <returns><see cref="MeasureResult"/> enumeration constant.</returns>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, MeasureMode mode)
		{
			// Measure runs as a state machine over _state. A call that returns BreakBefore resumes
			// at FreshBreak on the next call. In Normal mode the image either fits whole or is
			// deferred; it is never split across pages.
			ImageArea area = null;
			
			//компоновка
			float width = _activeWidth - _spacings.Left - _spacings.Right;
			// Spacings wider than the active width would give a negative area width, so it is
			// clamped to zero.
			if (width < 0.0f) width = 0.0f;
			
			float height = 0.0f;
			
			// Height follows the aspect ratio of the width left inside the paddings and half of
			// each side border, then adds the vertical paddings and half borders. Example: a
			// 200x100 image with 110 inner width gives 55, plus 5+5 paddings gives 65.
			if (_image.Width != 0)
			{	//высота пропорционально ширине
				float actualWidth = width - _paddings.Left - _paddings.Right;
				if (_borders.Left.Pen != null)
					actualWidth -= _borders.Left.Pen.Width / 2.0f;
				
				if (_borders.Right.Pen != null)
					actualWidth -= _borders.Right.Pen.Width / 2.0f;

				height = ((float)_image.Height / (float)_image.Width) * actualWidth;
				
				height += _paddings.Top + _paddings.Bottom;
				if (_borders.Top.Pen != null)
					height += _borders.Top.Pen.Width / 2.0f;
				
				if (_borders.Bottom.Pen != null)
					height += _borders.Bottom.Pen.Width / 2.0f;
			}
			else
			{	//размерность высоты равна размерности ширине
				// A zero-width image gives no ratio, so its pixel height is converted to points
				// instead.
				height = Converter.PixelsToPoints(_image.Height);
			}

			// Paddings or borders wider than the area make the ratio height negative.
			if (height < 0.0f) height = 0.0f;
			
			//измерение
			while(true)
			{
				switch(_state)
				{
					case MeasureState.Start:
						_freshBreak = false;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							// Flush modes skip the fit check, so the image is placed even when it
							// is taller than the scene.
							case MeasureMode.Flush:
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						break;
						
					case MeasureState.FreshBreak:
						_freshBreak = true;
						
						switch(mode)
						{
							case MeasureMode.Normal:
								_state = MeasureState.CheckOffset;
								break;
								
							case MeasureMode.Flush:
							case MeasureMode.MasterFlush:
								_state = MeasureState.Create;
								break;
						}
						
						break;
						
					case MeasureState.CheckOffset:
						// Only the scene height is compared. The image plus its vertical spacings
						// must fit, otherwise the whole cell moves to the next page.
						float actualHeight = height + _spacings.Top + _spacings.Bottom;
						if (composition.Scene.Height < actualHeight)
						{
							_state = MeasureState.FreshBreak;
							return MeasureResult.BreakBefore;
						}
						
						_state = MeasureState.Create;
						
						break;
						
					case MeasureState.Create:
						area = new ImageArea(_image, _transparentColor, _alpha, true);
						area.Parent = composition;
						area.Left = composition.Scene.Left + _spacings.Left;
						area.Top = composition.Scene.Top + _spacings.Top;
						area.Width = width;
						area.Height = height;
						area.Borders = _borders;
						area.Spacings = _spacings;
						area.Paddings = _paddings;
						area.Background = _background;
						area.ResetScene();
						
						_state = MeasureState.Layout;
						break;
						
					case MeasureState.Layout:
						composition.Content.Add(area);
						_state = MeasureState.End;
						break;
						
					case MeasureState.End:
						return MeasureResult.Ok;
				}
			}
		}

		/// <summary>
		/// Notifies a cell to align its content after all measure iterations.
		/// </summary>
		/// <param name="area">A flushed content area instance.</param>
		public override void Align(Area area)
		{
			if (area is ImageArea)
			{
				// The offset recomputes the drawn height from the aspect ratio and the scene
				// width. An image with a zero side stays at the top. Example: scene 80 high and
				// 100 wide, 2:1 image, drawn height 50, Middle offset 15, Bottom offset 30.
				if (_image.Width > 0 && _image.Height > 0)
				{
					switch(_alignment.Vertical)
					{
						case Obmevel.Report.Alignment.Top:
							break;
							
						case Obmevel.Report.Alignment.Middle:
							((ImageArea)area).OffsetY = (area.Scene.Height - ((float)_image.Height / (float)_image.Width) * area.Scene.Width) / 2.0f;
							break;
							
						case Obmevel.Report.Alignment.Bottom:
							((ImageArea)area).OffsetY = area.Scene.Height - ((float)_image.Height / (float)_image.Width) * area.Scene.Width;
							break;
					}
				}
			}
		}

		/// <summary>
		/// Processes an element by visitor.
		/// </summary>
		/// <param name="visitor"><see cref="Visitor"/> instance.</param>
		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}
	}
}
