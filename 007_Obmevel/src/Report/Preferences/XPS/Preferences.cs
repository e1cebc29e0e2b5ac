/*
 * XPS settings: an Info object created by the constructor, whose creator type defaults to Creator.
 */
namespace Obmevel.Report.Preferences.XPS
{
  internal class Info : IInfo
  {
    private CreatorType _creatorType;

    public Info()
    {
      _creatorType = CreatorType.Creator;
    }

    public CreatorType CreatorType
    {
      get { return _creatorType; }
      set { _creatorType = value; }
    }
  }

  internal class Preferences : IPreferences
  {
    private IInfo _info;

    public Preferences()
    {
      _info = new Info();
    }

    public IInfo Info
    {
      get { return _info; }
    }
  }
}
