/*
 * Holds the settings for PDF output as a tree of plain mutable objects. The Preferences class at
 * the root builds its Info, Encryptor, Viewer and Signature children once in its constructor. It
 * exposes them through getter-only properties, so callers change settings by setting members on
 * those children rather than by replacing them; ColorSpace is the only root value assigned
 * directly. Encryptor in turn creates and owns a Password and a Permissions object in the same
 * way. No class checks or links its values, and each property stores exactly what it is given.
 */
using System;
using System.Security.Cryptography.X509Certificates;

namespace Obmevel.Report.Preferences.PDF
{
  internal class Signature : ISignature
  {
    /// <summary>
    /// The certificate, reason, location and contact details are stored as given and all start
    /// null.
    /// </summary>
    private X509Certificate2 _certificate;
    private String _reason;
    private String _location;
    private String _contactInfo;

    public X509Certificate2 Certificate
    {
      get { return _certificate; }
      set { _certificate = value; }
    }

    public String Reason
    {
      get { return _reason; }
      set { _reason = value; }
    }

    public String Location
    {
      get { return _location; }
      set { _location = value; }
    }

    public String ContactInfo
    {
      get { return _contactInfo; }
      set { _contactInfo = value; }
    }
  }

  /// <summary>
  /// Groups the passwords and access rights; both children are created here, so neither property
  /// returns null for an instance built by this constructor.
  /// </summary>
  internal class Encryptor : IEncryptor
  {
    private IPassword _password;
    private IPermissions _permissions;

    public Encryptor()
    {
      _password = new Password();
      _permissions = new Permissions();
    }

    public IPassword Password
    {
      get { return _password; }
    }

    public IPermissions Permissions
    {
      get { return _permissions; }
    }
  }

  internal class Password : IPassword
  {
    private String _owner;
    private String _user;

    public String Owner
    {
      get { return _owner; }
      set { _owner = value; }
    }

    public String User
    {
      get { return _user; }
      set { _user = value; }
    }
  }

  /// <summary>
  /// Every right starts allowed, so a fresh instance restricts nothing until a caller clears a
  /// flag.
  /// </summary>
  internal class Permissions : IPermissions
  {
    private Boolean _add;
    private Boolean _copy;
    private Boolean _modify;
    private Boolean _print;

    public Permissions()
    {
      _add = true;
      _copy = true;
      _modify = true;
      _print = true;
    }

    public Boolean Add
    {
      get { return _add; }
      set { _add = value; }
    }

    public Boolean Copy
    {
      get { return _copy; }
      set { _copy = value; }
    }

    public Boolean Modify
    {
      get { return _modify; }
      set { _modify = value; }
    }

    public Boolean Print
    {
      get { return _print; }
      set { _print = value; }
    }

    /// <summary>
    /// True when at least one of the four rights is cleared; for example, setting only Print to
    /// false makes it true, and setting Print back to true makes it false again.
    /// </summary>
    public Boolean Restricted()
    {
      return (!_add || !_copy || !_modify || !_print);
    }
  }

  /// <summary>
  /// The author type defaults to Author, and ShowCreator keeps the Boolean default of false.
  /// </summary>
  internal class Info : IInfo
  {
    private AuthorType _authorType;
    private Boolean _showCreator;

    public Info()
    {
      _authorType = AuthorType.Author;
    }

    public AuthorType AuthorType
    {
      get { return _authorType; }
      set { _authorType = value; }
    }

    public Boolean ShowCreator
    {
      get { return _showCreator; }
      set { _showCreator = value; }
    }
  }

  /// <summary>
  /// The color space starts as RGB; the child objects are created once and edited in place.
  /// </summary>
  internal class Preferences : IPreferences
  {
    private IInfo _info;

    private IEncryptor _encryptor;
    private IViewer _viewer;
    private ISignature _signature;

    private ColorSpace _colorSpace;

    public Preferences()
    {
      _info = new Info();
      _encryptor = new Encryptor();
      _viewer = new Viewer();
      _signature = new Signature();
      _colorSpace = ColorSpace.RGB;
    }

    public IInfo Info
    {
      get { return _info; }
    }

    public IEncryptor Encryptor
    {
      get { return _encryptor; }
    }

    public IViewer Viewer
    {
      get { return _viewer; }
    }

    public ISignature Signature
    {
      get { return _signature; }
    }

    public ColorSpace ColorSpace
    {
      get { return _colorSpace; }
      set { _colorSpace = value; }
    }
  }

  internal class Viewer : IViewer
  {
    private Boolean _hideToolbar;
    private Boolean _hideMenubar;
    private Boolean _hideWindowUI;

    private Boolean _fitWindow;
    private Boolean _centerWindow;
    private Boolean _displayDocTitle;

    public Boolean HideToolbar
    {
      get { return _hideToolbar; }
      set { _hideToolbar = value; }
    }

    public Boolean HideMenubar
    {
      get { return _hideMenubar; }
      set { _hideMenubar = value; }
    }

    public Boolean HideWindowUI
    {
      get { return _hideWindowUI; }
      set { _hideWindowUI = value; }
    }

    public Boolean FitWindow
    {
      get { return _fitWindow; }
      set { _fitWindow = value; }
    }

    public Boolean CenterWindow
    {
      get { return _centerWindow; }
      set { _centerWindow = value; }
    }

    public Boolean DisplayDocTitle
    {
      get { return _displayDocTitle; }
      set { _displayDocTitle = value; }
    }
  }
}
