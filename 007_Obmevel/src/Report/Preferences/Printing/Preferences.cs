/*
 * Printing settings whose defaults are set in the constructor: paper size and orientation use
 * their Default members, and fitting to margins is off. Each property only stores the value it is
 * given.
 */
using System;

namespace Obmevel.Report.Preferences.Printing
{
  internal class Preferences : IPreferences
  {
    private PaperSize _paperSize;
    private PaperOrientation _paperOrientation;
    private Boolean _fitToMargins;

    public Preferences()
    {
      _paperSize = PaperSize.Default;
      _paperOrientation = PaperOrientation.Default;
      _fitToMargins = false;
    }

    public PaperSize PaperSize
    {
      get { return _paperSize; }
      set { _paperSize = value; }
    }

    public PaperOrientation PaperOrientation
    {
      get { return _paperOrientation; }
      set { _paperOrientation = value; }
    }

    public Boolean FitToMargins
    {
      get { return _fitToMargins; }
      set { _fitToMargins = value; }
    }
  }
}
