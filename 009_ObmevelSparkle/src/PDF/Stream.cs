using System;
using System.IO;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
  /// <summary>
  /// Defines <b>Stream</b> class.
  /// </summary>
  internal class Stream : Object
  {
    /// <summary>
    /// Defines <b>Stream</b> construcor.
    /// </summary>
    public Stream()
    {
      _content = new MemoryStream();
      _dictionary = new Dictionary();
    }

    // properties

    #region Content

    /// <summary>
    /// Gets content stream.
    /// </summary>
    public MemoryStream Content
    {
      get
      {
        return _content;
      }
    }

    #endregion

    #region Dictionary

    /// <summary>
    /// Gets stream dictionary.
    /// </summary>
    public Dictionary Dictionary
    {
      get
      {
        return _dictionary;
      }
    }

    #endregion

    // overrides

    #region Write

    /// <summary>
    /// Writes PDF content to writer stream.
    /// </summary>
    /// <param name="writer">writer stream</param>
    public override void Write(Writer writer)
    {
      writer.Write(_id);
      writer.Write(" 0 obj");
      writer.Write((byte)10);

      Dictionary dict = new Dictionary();
      dict.WrapBound = 1;

      Write(writer, dict);

      writer.Write((byte)10);
      writer.Write("endobj");
      writer.Write((byte)10);
    }

    #endregion

    // methods

    #region Write

    /// <summary>
    /// Writes PDF content to specified stream.
    /// </summary>
    /// <param name="writer">writer stream</param>
    /// <param name="dictionary">dictionary to use</param>
    public void Write(Writer writer, Dictionary dictionary)
    {
      // This stream's own entries are copied into the caller's dictionary before Length and Filter
      // are added.
      foreach (Dictionary.Entry entry in _dictionary)
      {
        dictionary.Add(entry);
      }

      // Content is deflated first and then encrypted, so a reader decrypts before inflating.
      // Length is measured after both steps.
      _content.Position = 0;
      _content = _document.Compressor.Deflate(_content);

      Encryptor encryptor = writer.Encryptor;
      if (encryptor != null)
      {
        _content.Position = 0;
        // Encrypts with whatever key the encryptor holds at this moment.
        _content = encryptor.Cipher.Encrypt(_content, encryptor.Key);
      }

      dictionary.Add(new Name("Length"), new Long(_content.Length));
      dictionary.Add(new Name("Filter"), new Name("FlateDecode"));
      dictionary.Write(writer);

      writer.Write((byte)10);
      writer.Write("stream");
      writer.Write((byte)13);
      writer.Write((byte)10);
      // Written unchecked so the compressed bytes bypass the writer's hex and escape formatting.
      writer.WriteUnchecked(_content.ToArray());
      writer.Write((byte)13);
      writer.Write((byte)10);
      writer.Write("endstream");

      // Content is released once written. A second Write fails on the null stream, and Content
      // then returns null.
      _content = null;
    }

    #endregion

    // fields

    private MemoryStream _content;
    private Dictionary _dictionary;
  }
}
