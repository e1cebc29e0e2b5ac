/*
 * Vector picture block whose picture is either taken from data or set directly; its width is
 * either given or taken from the picture, and its height follows from that width.
 */
using System;
using Obmevel.Report.Data;
using Obmevel.Utils;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Vector picture inside a line. Its height follows the width by the picture's aspect ratio.
	/// </summary>
	internal class Metafile : BoxBlock, IMetafile
	{
		private Obmevel.Graphics.Metafile _value;
		private DataBinding _binding;
		private float? _width;

		public Metafile(Text text, Obmevel.Graphics.Metafile value, float? width, Hyperlink hyperlink)
			: base(text, hyperlink)
		{
			_value = value;
			_width = width;
		}

		public override BlockType Type
		{
			get { return BlockType.Metafile; }
		}

		public Obmevel.Graphics.Metafile Value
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

		public Obmevel.Graphics.Metafile GetValue()
		{
			// A binding takes precedence over Value, even when Value is set.
			if (_binding != null)
				return _binding.EvaluateToMetafile(_text);
			return _value;
		}

		public float GetWidth()
		{
			if (_width != null)
				return _width.Value;
			var value = GetValue();
			if (value == null)
				return 0.0f;
			// Without an explicit width, the picture's pixel width is converted to points.
			return Converter.PixelsToPoints(value.Width);
		}

		public float GetHeight()
		{
			var value = GetValue();
			// A zero picture width would divide by zero, so it yields a height of zero instead.
			if (value == null || value.Width == 0)
				return 0.0f;
			// Example: a picture 100 wide and 200 tall, given width 50, gets height 100.
			return value.Height / value.Width * GetWidth();
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IMetafile)this);
			visitor.Exit((IMetafile)this);
		}
	}
}
