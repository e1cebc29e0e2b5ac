/*
 * Inline block whose text comes from evaluating its data binding against the owning text; the
 * binding can never be null, because both the constructor and the setter reject null.
 */
using System;
using Obmevel.Report.Data;

namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Text taken from the data context when the text is laid out.
	/// </summary>
	internal class Binder : Block, IBinder
	{
		private DataBinding _binding;

		public Binder(Text text, DataBinding binding, Style style, Hyperlink hyperlink)
			: base(text, style, hyperlink)
		{
			if (binding == null)
				throw new ArgumentNullException("binding");
			_binding = binding;
		}

		public override BlockType Type
		{
			get { return BlockType.Binder; }
		}

		public DataBinding Binding
		{
			get { return _binding; }
			set
			{
				if (value == null)
					throw new ArgumentNullException();
				_binding = value;
			}
		}

		public string GetValue()
		{
			// The binding is evaluated on each call, so the result follows the current data.
			return _binding.EvaluateToString(_text);
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IBinder)this);
			visitor.Exit((IBinder)this);
		}
	}
}
