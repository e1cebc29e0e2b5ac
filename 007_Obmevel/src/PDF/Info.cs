/*
 * Holds document metadata and writes it as a PDF dictionary object with no stream. Write leaves
 * out null or empty strings and always writes CreationDate. ModDate appears only when Modified is
 * later than Created. Entries added through AddProperty are appended after the standard ones.
 */
using System;
using Atoms = Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
  internal class Info : Object
  {
    private string _author;
    private string _creator;
    private string _producer;
    private string _title;
    private string _subject;
    private string _keywords;
    private DateTime _created;
    private DateTime _modified;
    private Atoms.Dictionary _dictionary;

    /// <summary>
    /// The two timestamps come from separate DateTime.Now reads, so _modified can be a few ticks
    /// after _created, which makes Write emit ModDate.
    /// </summary>
    public Info()
    {
      _created = DateTime.Now;
      _modified = DateTime.Now;
      _dictionary = new Atoms.Dictionary();
    }

    public string Author
    {
      get { return _author; }
      set { _author = value; }
    }

    public string Creator
    {
      get { return _creator; }
      set { _creator = value; }
    }

    public string Producer
    {
      get { return _producer; }
      set { _producer = value; }
    }

    public string Title
    {
      get { return _title; }
      set { _title = value; }
    }

    public string Subject
    {
      get { return _subject; }
      set { _subject = value; }
    }

    public string Keywords
    {
      get { return _keywords; }
      set { _keywords = value; }
    }

    public DateTime Created
    {
      get { return _created; }
      set { _created = value; }
    }

    public DateTime Modified
    {
      get { return _modified; }
      set { _modified = value; }
    }

    /// <summary>
    /// Stored in a separate dictionary, and only copied into the written one when Write runs.
    /// </summary>
    public void AddProperty( string name, string value )
    {
      _dictionary.Add( new Atoms.Name( name ), new Atoms.String( value ) );
    }

    public override void Write( Writer writer )
    {
      writer.Write( _id );
      writer.Write( " 0 obj" );
      writer.Write( (byte)'\n' );

      Atoms.Dictionary dictionary = new Atoms.Dictionary();
      dictionary.WrapBound = 1;

      if( !string.IsNullOrEmpty( _author ) )
        dictionary.Add( new Atoms.Name( "Author" ), new Atoms.String( _author ) );
      if( !string.IsNullOrEmpty( _creator ) )
        dictionary.Add( new Atoms.Name( "Creator" ), new Atoms.String( _creator ) );
      if( !string.IsNullOrEmpty( _producer ) )
        dictionary.Add( new Atoms.Name( "Producer" ), new Atoms.String( _producer ) );

      if( !string.IsNullOrEmpty( _title ) )
        dictionary.Add( new Atoms.Name( "Title" ), new Atoms.String( _title ) );
      if( !string.IsNullOrEmpty( _subject ) )
        dictionary.Add( new Atoms.Name( "Subject" ), new Atoms.String( _subject ) );
      if( !string.IsNullOrEmpty( _keywords ) )
        dictionary.Add( new Atoms.Name( "Keywords" ), new Atoms.String( _keywords ) );

      dictionary.Add( new Atoms.Name( "CreationDate" ), new Atoms.Date( _created ) );
      // A strict comparison, so equal timestamps, or a Modified earlier than Created, produce no
      // ModDate.
      if( _modified.CompareTo( _created ) > 0 )
        dictionary.Add( new Atoms.Name( "ModDate" ), new Atoms.Date( _modified ) );

      // Custom properties are added after the standard entries, in the order AddProperty received
      // them.
      foreach( Atoms.Dictionary.Entry e in _dictionary )
        dictionary.Add( e );

      dictionary.Write( writer );
      writer.Write( (byte)'\n' );

      writer.Write( "endobj" );
      writer.Write( (byte)'\n' );
    }
  }
}
