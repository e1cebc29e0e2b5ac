/*
 * Holds a linear gradient background, given either as start and end colors or as a ColorBlend,
 * plus an angle. Reset and the copy constructor set the kind to LinearGradient.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace Obmevel.Report
{
	// public
	public class LinearGradientBackground : Background, ILinearGradientBackground
	{
		private float _angle;
		private Color _startColor;
		private Color _endColor;
		private ColorBlend _blend;

		// public
		public LinearGradientBackground() {}

		/// <summary>
		/// Each of these two constructors fills only one form of the gradient; the other form's
		/// fields keep their zero values.
		/// </summary>
		public LinearGradientBackground(Color startColor, Color endColor, float angle)
		{
			_startColor = startColor;
			_endColor = endColor;
			_angle = angle;
		}

		public LinearGradientBackground(ColorBlend blend, float angle)
		{
			_blend = blend;
			_angle = angle;
		}

		/// <summary>
		/// The ColorBlend object is shared with the source, not copied; a null source leaves this
		/// class's fields at their zero values.
		/// </summary>
		public LinearGradientBackground(ILinearGradientBackground value) : base((IBackground)value)
		{
			if (value != null)
			{
				_type = BackgroundType.LinearGradient;
				_startColor = value.StartColor;
				_endColor = value.EndColor;
				_blend = value.Blend;
				_angle = value.Angle;
			}
		}

		// Методы
		// public
		public override void Reset()
		{
			// After the base reset, both colors become transparent, and the blend and angle are
			// cleared.
			base.Reset();

			_type = BackgroundType.LinearGradient;
			_startColor = Color.Transparent;
			_endColor = Color.Transparent;
			_blend = null;
			_angle = 0.0f;
		}

		// Свойства
		// public
		public Color StartColor
		{
			set { _startColor = value; }
			get { return _startColor; }
		}

		public Color EndColor
		{
			set { _endColor = value; }
			get { return _endColor; }
		}

		public ColorBlend Blend
		{
			set { _blend = value; }
			get { return _blend; }
		}

		public float Angle
		{
			set { _angle = value; }
			get { return _angle; }
		}
	}
}
