/*
 * Root of the report's output settings. One constructor creates the PDF, XPS and printing
 * preference objects, each from its own namespace, and exposes them read-only so they are edited
 * in place. AllowToEmbedRestrictedFonts starts false and is the only setting stored here directly.
 */
using Obmevel.Report.Preferences.PDF;
using Obmevel.Report.Preferences.Printing;
using Obmevel.Report.Preferences.XPS;
using System;

namespace Obmevel.Report.Preferences
{
  internal class Preferences : IPreferences
  {
    private PDF.IPreferences _pdf;
    private XPS.IPreferences _xps;
    private Printing.IPreferences _printing;

    private Boolean _allowToEmbedRestrictedFonts;

    public Preferences()
    {
      _pdf = new PDF.Preferences();
      _xps = new XPS.Preferences();
      _printing = new Printing.Preferences();
    }

    public PDF.IPreferences PDF
    {
      get { return _pdf; }
    }

    public XPS.IPreferences XPS
    {
      get { return _xps; }
    }

    public Printing.IPreferences Printing
    {
      get { return _printing; }
    }

    public Boolean AllowToEmbedRestrictedFonts
    {
      get { return _allowToEmbedRestrictedFonts; }
      set { _allowToEmbedRestrictedFonts = value; }
    }
  }
}
