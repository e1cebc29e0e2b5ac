/*
 * Holds six viewer display flags and writes them as a dictionary inside an indirect object. Write
 * repeats Object's framing but replaces the value with that dictionary.
 */
using System.Collections.Generic;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
	internal class ViewerPreferences: Object, IViewerPreferences
	{
		private bool _hideToolbar;
		private bool _hideMenubar;
		private bool _hideWindowUI;
		private bool _fitWindow;
		private bool _centerWindow;
		private bool _displayDocTitle;

		public bool HideToolbar
		{
			set { _hideToolbar = value; }
			get { return _hideToolbar; }
		}
		
		public bool HideMenubar
		{
			set { _hideMenubar = value; }
			get { return _hideMenubar; }
		}
		
		public bool HideWindowUI
		{
			set { _hideWindowUI = value; }
			get { return _hideWindowUI; }
		}
		
		public bool FitWindow
		{
			set { _fitWindow = value; }
			get { return _fitWindow; }
		}
		
		public bool CenterWindow
		{
			set { _centerWindow = value; }
			get { return _centerWindow; }
		}
		
		public bool DisplayDocTitle
		{
			set { _displayDocTitle = value; }
			get { return _displayDocTitle; }
		}

		public override void Write(Writer writer)
		{
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)'\n');
			
			Dictionary dict = new Dictionary();
			dict.WrapBound = 1;
			// Each of the six flags is written, false ones included, so the dictionary always has
			// six entries.
			dict.Add(new Name("HideToolbar"), new Boolean(_hideToolbar));
			dict.Add(new Name("HideMenubar"), new Boolean(_hideMenubar));
			dict.Add(new Name("HideWindowUI"), new Boolean(_hideWindowUI));
			dict.Add(new Name("FitWindow"), new Boolean(_fitWindow));
			dict.Add(new Name("CenterWindow"), new Boolean(_centerWindow));
			dict.Add(new Name("DisplayDocTitle"), new Boolean(_displayDocTitle));
			dict.Write(writer);
			
			writer.Write((byte)'\n');
			writer.Write("endobj");
			writer.Write((byte)'\n');
		}
	}
}
