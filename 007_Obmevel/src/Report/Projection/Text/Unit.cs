/*
 * Defines the inline units a text projection can hold beside plain words: compound words with
 * marks, leaders, tabs, spacers, and embedded plots, metafiles and images. Each subclass reports
 * its kind through the Type override, so callers can switch on it. The two spacing kinds share an
 * adjustable Extra amount. Embedded objects keep their source block and pass a null style to the
 * base. The drop cap stands apart as a plain holder of its source and measured size.
 */
using System;
using Obmevel.Graphics;


namespace Obmevel.Report.Projection.Text
{
	internal class Compound : Word
	{
		/// <summary>
		/// Held as given and replaceable through the Marks setter.
		/// </summary>
		private int[] _marks;

		public Compound(Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink, int[] marks) : base(style, hyperlink)
		{
			_marks = marks;
		}
		
		/// <summary>
		/// Copies the measured width, height and ascent from the word, so the compound keeps the
		/// size the word already had.
		/// </summary>
		public Compound(Word word, int[] marks) : this(word.Style, word.Hyperlink, marks)
		{
			_marks = marks;
			_width = word.Width;
			_height = word.Height;
			_ascent = word.Ascent;
		}

		public override UnitType Type
		{
			get { return UnitType.Compound; }
		}

		public int[] Marks
		{
			get { return _marks; }
			set { _marks = value; }
		}
	}

	// DropCap不从Unit继承
	internal class DropCap
	{
		private Obmevel.Report.Text.DropCap _value;
		/// <summary>
		/// Width and height start at zero until set through their properties.
		/// </summary>
		private float _width;
		private float _height;
	
		
		public DropCap(Obmevel.Report.Text.DropCap value)
		{
			_value = value;
		}

		public Obmevel.Report.Text.DropCap Value
		{
			get { return _value; }
		}

		public float Width
		{
			get { return _width; }
			set { _width = value; }
		}

		public float Height
		{
			get { return _height; }
			set { _height = value; }
		}
	}

	internal class Leader : Unit
	{
		public Leader(Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink) : base(style, hyperlink) { }

		public override UnitType Type
		{
			get { return UnitType.Leader; }
		}
	}

	internal abstract class Spacing : Unit
	{
		protected float _extra = 0;


		public Spacing(Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink) : base(style, hyperlink) { }

		public float Extra
		{
			get { return _extra; }
			set { _extra = value; }
		}
	}

	internal class Plot : Unit
	{
		private Obmevel.Report.Text.Blocks.Plot _value;


		/// <summary>
		/// Passes null as the style, so the base unit holds only the hyperlink.
		/// </summary>
		public Plot(Obmevel.Report.Text.Blocks.Plot value, Obmevel.Report.Text.Hyperlink hyperlink)	: base(null, hyperlink)
		{
			_value = value;
		}

		public override UnitType Type
		{
			get { return UnitType.Plot; }
		}

		public Obmevel.Report.Text.Blocks.Plot Value
		{
			get { return _value; }
		}
	}

	internal class Tab : Spacing
	{
		public Tab(Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink) : base(style, hyperlink) { }

		public override UnitType Type
		{
			get { return UnitType.Tab; }
		}
	}

	internal class Metafile : Unit
	{
		private Obmevel.Report.Text.Blocks.Metafile _value;


		public Metafile(Obmevel.Report.Text.Blocks.Metafile value, Obmevel.Report.Text.Hyperlink hyperlink) : base(null, hyperlink)
		{
			_value = value;
		}

		public override UnitType Type
		{
			get { return UnitType.Metafile; }
		}

		public Obmevel.Report.Text.Blocks.Metafile Value
		{
			get { return _value; }
		}
	}

	internal class Image : Unit
	{
		private Obmevel.Report.Text.Blocks.Image _value;


		public Image(Obmevel.Report.Text.Blocks.Image value, Obmevel.Report.Text.Hyperlink hyperlink) : base(null, hyperlink)
		{
			_value = value;
		}

		public override UnitType Type
		{
			get { return UnitType.Image; }
		}

		public Obmevel.Report.Text.Blocks.Image Value
		{
			get { return _value; }
		}
	}

	internal class Spacer : Spacing
	{
		public Spacer(Obmevel.Report.Text.Style style, Obmevel.Report.Text.Hyperlink hyperlink) : base(style, hyperlink) { }

		public override UnitType Type
		{
			get { return UnitType.Spacer; }
		}
	}
}
