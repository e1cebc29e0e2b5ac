using System;

namespace CfrPart11
{
	/// <summary>
	/// Raised when an experiment's audit file or stored files are not as the audit trail says.
	/// </summary>
	[Serializable]
	public class ExperimentException : Exception
	{
		public ExperimentException()
		{
		}

		public ExperimentException(string message) : base(message)
		{
		}
	}
}
