/*
 * Abstract base for elements that carry Spacings, starting each with a new Spacings object. The
 * property setter rejects null, while SetSpacings replaces the value with whatever Spacings.Parse
 * returns for the given string.
 */
using System;

namespace Obmevel.Report
{
  internal abstract class Block : Element, IBlock
  {
#   region Private Fields

    protected Spacings _spacings;

#   endregion

#   region Constructors

    public Block(Report report) : base(report)
    {
      _spacings = new Spacings();
    }

#   endregion

#   region Public Properties

    public Spacings Spacings
    {
      get { return _spacings; }
      set
      {
        if (value == null)throw new ArgumentNullException();
        _spacings = value;
      }
    }

#   endregion

#   region Public Methods

    public void SetSpacings(string value)
    {
      _spacings = Spacings.Parse(value);
    }

#   endregion
  }
}
