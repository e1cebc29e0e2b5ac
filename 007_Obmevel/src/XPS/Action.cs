/*
 * Models what a hyperlink does. An abstract Action reports its ActionType; one subclass jumps to a
 * Target inside the document, and the other opens a URI string.
 */
using System;

namespace Obmevel.XPS
{
	internal abstract class Action
	{
		public abstract ActionType Type
		{
			get;
		}
	}

	internal class GotoAction : Action
	{
		private Target _target;

		public GotoAction(Target target)
		{
			_target = target;
		}

		public override ActionType Type
		{
			get { return ActionType.Goto; }
		}

		public Target Target
		{
			get { return _target; }
		}
	}

	internal class URIAction : Action
	{
		private string _uri;

		public URIAction(string uri)
		{
			_uri = uri;
		}

		public override ActionType Type
		{
			get { return ActionType.URI; }
		}

		public string URI
		{
			get { return _uri; }
		}
	}
}
