using System.IO;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
  /// <summary>
  /// Defines <b>Encryptor</b> class.
  /// </summary>
  internal class Encryptor
  {
    /// <summary>
    /// Defines <b>Encryptor</b> constructor.
    /// </summary>
    /// <param name="document">data containers</param>
    public Encryptor(Document document)
    {
      _document = document;
      _md5 = new MD5();
      _cipher = new Cipher();
    }

    // properties

    #region Document

    /// <summary>
    /// Gets document.
    /// </summary>
    public Document Document
    {
      get
      {
        return _document;
      }
    }

    #endregion

    #region MD5

    /// <summary>
    /// Gets MD5 provider.
    /// </summary>
    public MD5 MD5
    {
      get
      {
        return _md5;
      }
    }

    #endregion

    #region Cipher

    /// <summary>
    /// Gets cipher.
    /// </summary>
    public Cipher Cipher
    {
      get
      {
        return _cipher;
      }
    }

    #endregion

    #region OwnerKey

    /// <summary>
    /// Gets or sets document owner key.
    /// </summary>
    public byte[] OwnerKey
    {
      get
      {
        return _ownerKey;
      }
      set
      {
        _ownerKey = value;
      }
    }

    #endregion

    #region UserKey

    /// <summary>
    /// Gets or sets document user key.
    /// </summary>
    public byte[] UserKey
    {
      get
      {
        return _userKey;
      }
      set
      {
        _userKey = value;
      }
    }

    #endregion

    #region MasterKey

    /// <summary>
    /// Gets or sets document master key.
    /// </summary>
    public byte[] MasterKey
    {
      get
      {
        return _masterKey;
      }
      set
      {
        _masterKey = value;
      }
    }

    #endregion

    #region Key

    /// <summary>
    /// Gets document key.
    /// </summary>
    public byte[] Key
    {
      get
      {
        return _key;
      }
    }

    #endregion

    // methods

    #region UpdateKey

    /// <summary>
    /// Calculates enrypted key based on object identifier.
    /// </summary>
    /// <param name="id">object identifier</param>
    public void UpdateKey(int id)
    {
      // The object key is the MD5 of the master key, then the low three bytes of id (least
      // significant first), then two zero bytes for generation 0. Stream.Write emits generation 0
      // as well. Example: id 0x012345 appends 45 23 01 00 00.
      MemoryStream stream = new MemoryStream();
      // A new Writer uses the default format and no encryptor, so these bytes go in unchanged.
      Writer writer = new Writer(stream);
      writer.Write(_masterKey);
      writer.Write((byte)id);
      writer.Write((byte)(id >> 8));
      writer.Write((byte)(id >> 16));
      writer.Write((byte)0);
      writer.Write((byte)0);
      stream.Position = 0;
      // Key is replaced on every call and keeps this value until the next one. Bits of id above 24
      // do not affect it.
      _key = _md5.ComputeHash(stream);
    }

    #endregion

    // fields

    private Document _document;
    private MD5 _md5;
    private Cipher _cipher;
    private byte[] _ownerKey;
    private byte[] _userKey;
    private byte[] _masterKey;
    private byte[] _key;
  }
}
