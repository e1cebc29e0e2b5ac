/*
 * A word unit that keeps its characters in a CharBuffer created by the constructor; the Text
 * property has no setter, so callers work on that same buffer.
 */
using Obmevel.Utils;
using System;


namespace Obmevel.Report.QuickText
{
	/// <summary>
	/// Word class
	/// </summary>
	internal class Word :Unit
	{

		#region Private arguments

		protected CharBuffer _text;

		#endregion Private arguments

		#region Constructor

		/// <summary>
		/// Constructor
		/// </summary>
		public Word()
			: base()
		{
			_text = new CharBuffer();
		}
		#endregion Constructor

		#region Public propertyes

		/// <summary>
		/// Type of unit
		/// </summary>
		public override UnitType Type
		{
			// Every Word reports the fixed Word tag through the overridden Type property.
			get { return Report.QuickText.UnitType.Word; }
		}

		public CharBuffer Text
		{
			get { return _text; }
		}

		#endregion Public propertyes

	}
}
