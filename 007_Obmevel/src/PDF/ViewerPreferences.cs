/*
 * Holds the viewer preference flags for the document. These are six booleans that callers set
 * through properties and that Write emits as a dictionary. All six keys are written every time, so
 * a flag that was never set appears explicitly as false rather than being left out.
 */
using System;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class ViewerPreferences : Object
    {
        private bool _hideToolbar;
        private bool _hideMenubar;
        private bool _hideWindowUI;
        private bool _fitWindow;
        private bool _centerWindow;
        private bool _displayDocTitle;

        public bool HideToolbar
        {
            get { return _hideToolbar; }
            set { _hideToolbar = value; }
        }

        public bool HideMenubar
        {
            get { return _hideMenubar; }
            set { _hideMenubar = value; }
        }

        public bool HideWindowUI
        {
            get { return _hideWindowUI; }
            set { _hideWindowUI = value; }
        }

        public bool FitWindow
        {
            get { return _fitWindow; }
            set { _fitWindow = value; }
        }

        public bool CenterWindow
        {
            get { return _centerWindow; }
            set { _centerWindow = value; }
        }

        public bool DisplayDocTitle
        {
            get { return _displayDocTitle; }
            set { _displayDocTitle = value; }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            // Each flag is written whatever its value, so a reader sees false instead of a missing
            // key.
            dictionary.Add(new Name("HideToolbar"), new PDF.Atoms.Boolean(_hideToolbar));
            dictionary.Add(new Name("HideMenubar"), new PDF.Atoms.Boolean(_hideMenubar));
            dictionary.Add(new Name("HideWindowUI"), new PDF.Atoms.Boolean(_hideWindowUI));
            dictionary.Add(new Name("FitWindow"), new PDF.Atoms.Boolean(_fitWindow));
            dictionary.Add(new Name("CenterWindow"), new PDF.Atoms.Boolean(_centerWindow));
            dictionary.Add(new Name("DisplayDocTitle"), new PDF.Atoms.Boolean(_displayDocTitle));
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
