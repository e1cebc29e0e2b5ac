/*
 * Node types for a parsed HTML tree: comments, text content and declarations. Each one holds a
 * single string that must not be null, checked in both its constructor and its setter, and reports
 * its kind through Type.
 */
using System;

namespace Obmevel.HTML
{
  // COMMENT element
  public class Comment : Element
  {
    private string _text;

    public Comment(string text)
    {
      if (text == null) throw new System.ArgumentNullException("text");
      _text = text;
    }

    public override ElementType Type
    {
      get { return ElementType.Comment; }
    }

    /// <summary>
    /// Set to null, this property throws ArgumentNullException, the same as the constructor.
    /// </summary>
    public string Text
    {
      get { return _text; }
      set
      {
        if (value == null) throw new System.ArgumentNullException();
        _text = value;
      }
    }
  }

  // CONTENT element
  public class Content : Element
  {
    private string _text;

    public Content(string text)
    {
      if (text == null) throw new System.ArgumentNullException("text");
      _text = text;
    }

    public override ElementType Type
    {
      get { return ElementType.Content; }
    }

    /// <summary>
    /// Text of the node. Null is rejected here as well, so Text is never null.
    /// </summary>
    public string Text
    {
      get { return _text; }
      set
      {
        if (value == null) throw new System.ArgumentNullException();
        _text = value;
      }
    }
  }

  // DECLARATION element
  public class Declaration : Element
  {
    private string _content;

    public Declaration(string content)
    {
      if (content == null) throw new System.ArgumentNullException("content");
      _content = content;
    }

    public override ElementType Type
    {
      get { return ElementType.Declaration; }
    }

    /// <summary>
    /// Declaration body. Like the other nodes, it never accepts null.
    /// </summary>
    public string Content
    {
      get { return _content; }
      set
      {
        if (value == null) throw new System.ArgumentNullException();
        _content = value;
      }
    }
  }
}
