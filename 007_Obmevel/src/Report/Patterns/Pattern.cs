/*
 * Holds optional spacings, borders, paddings and a background, which Apply assigns onto a block.
 * Each part left null is skipped.
 */
namespace Obmevel.Report.Patterns
{
  public class Pattern : IPattern
  {
    public Pattern()
    {
      _type = PatternType.Default;
      _name = null;
      _spacings = null;
      _borders = null;
      _paddings = null;
      _background = null;
    }

    /// <summary>
    /// Has no setter. The constructor sets Default, and only subclasses can change the value,
    /// through the protected field.
    /// </summary>
    public PatternType Type
    {
      get
      {
        return _type;
      }
    }

    public string Name
    {
      get
      {
        return _name;
      }
      set
      {
        _name = value;
        
      }
    }

    public ISpacings Spacings
    {
      get
      {
        return _spacings;
      }
      set
      {
        _spacings = value;
      }
    }

    public IBorders Borders
    {
      get
      {
        return _borders;
      }
      set
      {
        _borders = value;
      }
    }

    public IPaddings Paddings
    {
      get
      {
        return _paddings;
      }
      set
      {
        _paddings = value;
      }
    }

    public IBackground Background
    {
      get
      {
        return _background;
      }
      set
      {
        _background = value;
      }
    }

    /// <summary>
    /// A null block is ignored, and each null part leaves the block's current value unchanged.
    /// Because it is virtual, subclasses can extend what is applied.
    /// </summary>
    public virtual void Apply(IBlock block)
    {
      if (block != null)
      {
        if (_spacings != null)
        {
          block.Spacings = _spacings;
        }
        if (_borders != null)
        {
          block.Borders = _borders;
        }
        if (_paddings != null)
        {
          block.Paddings = _paddings;
        }
        if (_background != null)
        {
          block.Background = _background;
        }
      }
    }

    protected PatternType  _type;
    protected string       _name;
    protected ISpacings    _spacings;
    protected IBorders     _borders;
    protected IPaddings    _paddings;
    protected IBackground  _background;
  }
}
