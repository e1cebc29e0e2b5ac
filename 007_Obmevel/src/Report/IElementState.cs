namespace Obmevel.Report
{
	/// <summary>
	/// Layout progress of an element saved by GetState, so that a trial layout can be undone by
	/// handing it back to SetState. Each element keeps its own state class behind it.
	/// </summary>
	public interface IElementState
	{
	}
}
