/*
 * Bundles one full formatting state: document, section, paragraph and character settings plus a
 * Unicode counter, a destination number and a Changed flag. The copy constructor builds new part
 * objects from the source's parts, so changing the copy's formatting leaves the source untouched.
 * The part objects have only getters and are replaced only by Reset.
 */
namespace Obmevel.RTF
{
  public class State
  {
    private int _unicodeCounter;
    private int _destination;
    private Document _d;
    private Section _s;
    private Paragraph _p;
    private Character _c;
    private bool _changed;

    public State()
    {
      Reset();
    }

    public State(State value)
    {
      if (value != null)
      {
        _unicodeCounter = value.UnicodeCounter;
        _destination = value.Destination;
        _d = new Document(value.Document);
        _s = new Section(value.Section);
        _p = new Paragraph(value.Paragraph);
        _c = new Character(value.Character);
        _changed = value.Changed;
      }
      else
      {
        Reset();
      }
    }

    public void Reset()
    {
      _unicodeCounter = 0;
      _destination = 0;
      // Reset swaps in new part objects rather than resetting the old ones, so a part reference
      // taken earlier no longer belongs to this state.
      _d = new Document();
      _s = new Section();
      _p = new Paragraph();
      _c = new Character();
      _changed = false;
    }

    public int UnicodeCounter
    {
      get { return _unicodeCounter; }
      set { _unicodeCounter = value; }
    }

    public int Destination
    {
      get { return _destination; }
      set { _destination = value; }
    }

    public Document Document
    {
      get { return _d; }
    }

    public Section Section
    {
      get { return _s; }
    }

    public Paragraph Paragraph
    {
      get { return _p; }
    }

    public Character Character
    {
      get { return _c; }
    }

    public bool Changed
    {
      get { return _changed; }
      set { _changed = value; }
    }
  }
}
