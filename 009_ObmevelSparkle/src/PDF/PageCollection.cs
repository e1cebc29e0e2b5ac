using System;
using System.Collections;
using System.Collections.Generic;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
  /// <summary>
  /// Defines <b>PageCollection</b> class.
  /// </summary>
  internal class PageCollection : List<Page>, IObject, IAtom, IPageCollection
  {
    // IObject

    #region Document

    /// <summary>
    /// Gets or sets document.
    /// </summary>
    public Document Document
    {
      get
      {
        return _document;
      }
      set
      {
        _document = value;
      }
    }

    #endregion

    #region Id

    /// <summary>
    /// Gets or sets object identifier.
    /// </summary>
    public int Id
    {
      get
      {
        return _id;
      }
      set
      {
        _id = value;
      }
    }

    #endregion

    #region AddNotify

    /// <summary>
    /// Occurs when adding to document.
    /// </summary>
    public void AddNotify()
    {
    }

    #endregion

    // IPageCollection

    #region Count

    int IPageCollection.Count
    {
      get
      {
        // These explicit members forward to List<Page>, so a caller holding only IPageCollection
        // sees the same pages.
        return this.Count;
      }
    }

    #endregion

    #region this[int]

    IPage IPageCollection.this[int index]
    {
      get
      {
        return this[index];
      }
    }

    #endregion

    // IEnumerable<IPage>

    #region GetEnumerator

    IEnumerator<IPage> IEnumerable<IPage>.GetEnumerator()
    {
      // Walks the live list as IPage. Pages added or removed during enumeration are not detected,
      // unlike List's own enumerator.
      return new PageEnumerator(this);
    }

    #endregion

    // IEnumerable

    #region GetEnumerator

    IEnumerator IEnumerable.GetEnumerator()
    {
      return new PageEnumerator(this);
    }

    #endregion

    // IObject

    #region Write

    /// <summary>
    /// Writes PDF content to writer stream.
    /// </summary>
    /// <param name="writer">writer stream</param>
    public void Write(Writer writer)
    {
      writer.Write(_id);
      writer.Write(" 0 obj");
      writer.Write((byte)10);

      Dictionary dict = new Dictionary();
      dict.WrapBound = 1;

      dict.Add(new Name("Type"), new Name("Pages"));

      Atoms.Array kids = new Atoms.Array();
      // Sixteen page references are written per output line.
      kids.WrapBound = 16;
      // Kids follow collection order, which sets the page order in the PDF page tree.
      foreach (Page item in this)
      {
        kids.Add(new Reference(item));
      }
      dict.Add(new Name("Kids"), kids);
      // Count equals the number of kids because every page is a direct child of this node.
      dict.Add(new Name("Count"), new Integer(this.Count));

      dict.Write(writer);

      writer.Write((byte)10);
      writer.Write("endobj");
      writer.Write((byte)10);
    }

    #endregion

    // fields

    private Document _document;
    private int _id;

    // inner classes

    #region PageEnumerator

    /// <summary>
    /// Defines <b>PageEnumerator</b> class.
    /// </summary>
    private class PageEnumerator : IEnumerator<IPage>
    {
      /// <summary>
      /// Defines <b>PageEnumerator</b> constructor.
      /// </summary>
      /// <param name="pages">page collection</param>
      public PageEnumerator(PageCollection pages)
      {
        _pages = pages;
        // Starts before the first page. Reading Current before MoveNext returns true throws from
        // the list indexer.
        _index = -1;
      }

      // properties

      #region Current

      IPage IEnumerator<IPage>.Current
      {
        get
        {
          return _pages[_index];
        }
      }

      #endregion

      #region Current

      object IEnumerator.Current
      {
        get
        {
          return _pages[_index];
        }
      }

      #endregion

      // methods

      #region Dispose

      /// <summary>
      /// Disposes enumerator.
      /// </summary>
      public void Dispose()
      {
        // After Dispose, MoveNext and Current throw NullReferenceException.
        _pages = null;
      }

      #endregion

      #region Reset

      /// <summary>
      /// Resets colection enumerator.
      /// </summary>
      public void Reset()
      {
        _index = -1;
      }

      #endregion

      #region MoveNext

      /// <summary>
      /// Moves enumerator next.
      /// </summary>
      /// <returns>enumerator successfully moved</returns>
      public bool MoveNext()
      {
        // Each call past the end keeps advancing _index; Reset puts it back to -1.
        _index++;
        if (_index < _pages.Count)
        {
          return true;
        }
        return false;
      }

      #endregion

      // fields

      private PageCollection _pages;
      private int _index;
    }

    #endregion
  }
}
