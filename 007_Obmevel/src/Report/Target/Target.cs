using System;
using Obmevel.Report.Text;
using Obmevel.Report.Projection;

namespace Obmevel.Report.Target
{
	/// <summary>
	/// Implements <c>ITarget</c> interface.
	/// </summary>
	public class Target : ITarget
	{
		/// <summary>
		/// Names are looked up by TargetManager only after UpdateTargets has run.
		/// </summary>
		private string _name;
		private string _caption;
		private bool   _addToIndex;
		private IText  _text;
		/// <summary>
		/// Starts at 0. It is stored only here and not read by any code in this library.
		/// </summary>
		private int    _position;

		/// <summary>
		/// Creates instance of <c>Target</c> with empty unique name,
		/// empty caption, no Text and 0-position.
		/// </summary>
		public Target()
		{
			_name        = null;
			_caption     = null;
			_addToIndex  = false;
			_text        = null;
			_position    = 0;
		}

		/// <summary>
		/// This property provides unique name that relevant to the target.
		/// The name could be used for retreiving target from TargetManager
		/// that owns the target.
		/// </summary>
		public string Name
		{ get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// Caption of the Target.
		/// </summary>
		public string Caption
		{ get { return _caption; }
			set { _caption = value; }
		}

		/// <summary>
		/// Indicates whether the Target is included into Index (if it exists).
		/// </summary>
		public bool AddToIndex
		{ get { return _addToIndex; }
			set { _addToIndex = value; }
		}

		/// <summary>
		/// Text object to mark as target.
		/// </summary>
		public IText Text
		{ get { return _text; }
			set { _text = value; }
		}

		public int Position
		{ get { return _position; }
			set { _position = value; }
		}
	}
}
