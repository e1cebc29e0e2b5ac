namespace Obmevel.Report.Text.Blocks
{
	/// <summary>
	/// Directional mark (LRM, RLE, PDF ...) kept in the text for the reader and writer. It takes
	/// no room in a line.
	/// </summary>
	internal class FlowControl : Block, IFlowControl
	{
		private TextFlowControl _control;

		public FlowControl(Text text, TextFlowControl control)
			: base(text, null, null)
		{
			_control = control;
		}

		public override BlockType Type
		{
			get { return BlockType.FlowControl; }
		}

		public TextFlowControl Control
		{
			get { return _control; }
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process((IFlowControl)this);
			visitor.Exit((IFlowControl)this);
		}
	}
}
