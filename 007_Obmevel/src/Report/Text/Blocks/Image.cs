using System;
using Obmevel.Report.Data;
using Obmevel.Utils;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Picture inside a line. With no width or height it takes the picture's own size; with one
	/// of them the other keeps the aspect ratio.
	/// </summary>
	internal class Image : BoxBlock, IImage
	{
		private Obmevel.Graphics.Image _value;
		private DataBinding _binding;
		private float? _width;
		private float? _height;

		public Image(Text text, Obmevel.Graphics.Image value, float? width, float? height, Hyperlink hyperlink)
			: base(text, hyperlink)
		{
			_value = value;
			_width = width;
			_height = height;
		}

		public override BlockType Type
		{
			get { return BlockType.Image; }
		}

		public Obmevel.Graphics.Image Value
		{
			get { return _value; }
			set { _value = value; }
		}

		public DataBinding Binding
		{
			get { return _binding; }
			set { _binding = value; }
		}

		public float? Width
		{
			get { return _width; }
			set { _width = value; }
		}

		public float? Height
		{
			get { return _height; }
			set { _height = value; }
		}

		/// <summary>
		/// The picture shown: the bound one when there is a binding, else Value.
		/// </summary>
		public Obmevel.Graphics.Image GetValue()
		{
			if (_binding != null)
				return _binding.EvaluateToImage(_text);
			return _value;
		}

		public float GetWidth()
		{
			if (_width != null)
				return _width.Value;
			var value = GetValue();
			if (value == null)
				return 0.0f;
			if (_height != null)
				return (float)value.Width / value.Height * _height.Value;
			return Converter.PixelsToPoints(value.Width);
		}

		public float GetHeight()
		{
			if (_height != null)
				return _height.Value;
			var value = GetValue();
			if (value == null)
				return 0.0f;
			if (_width != null)
				return (float)value.Height / value.Width * _width.Value;
			return Converter.PixelsToPoints(value.Height);
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IImage)this);
			visitor.Exit((IImage)this);
		}
	}
}
