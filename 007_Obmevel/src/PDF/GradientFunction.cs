/*
 * Builds a PDF sampled function (FunctionType 0) that stands in for a ColorBlend, so a shading can
 * look up a color for any position from 0 to 1. CreateGradient turns the blend's stops into 35
 * evenly spaced colors by linear interpolation. Write converts each color into bytes for the
 * document's color space, deflates them, encrypts them when the writer has an encryptor, and
 * writes the object header, dictionary and stream. Write reads the inherited _id and _document, so
 * both must be set before it runs.
 */
using Obmevel.Graphics;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
  internal class GradientFunction : Object
  {
    private ColorBlend _blend;

    public GradientFunction( ColorBlend blend )
    {
      _blend = blend;
    }

    /// <summary>
    /// Walks the stops in pairs and fills sample indexes from the current x up to, but not
    /// including, floor(nextOffset * length), stepping each channel by a fixed amount. Example:
    /// black at 0 and white at 1 with length 35 give e=35 and a step of 255/35≈7.29, so
    /// colors[1]=(7,7,7) and colors[34]=(247,247,247). White itself is never sampled, because the
    /// else branch then finds x already at 35.
    /// </summary>
    private Color[] CreateGradient( int length )
    {
      Color[] colors = new Color[ length ];

      int x = 0;
      int i = 0;
      int c = _blend.Count;

      while( x < length )
      {
        if( i < c - 1 )
        {
          Color cs = _blend[ i ].Color;
          Color ce = _blend[ i + 1 ].Color;

          // The end index is truncated, so a stop at offset 0.5 with 35 samples ends its segment
          // at index 17.
          int e = (int)( _blend[ i + 1 ].Offset * length );
          float w = e - x;
          // Two stops that truncate to the same index would give a zero width and a division by
          // zero. With w forced to 1 the steps stay finite, and the for loop runs no times because
          // x already equals e.
          if( w == 0.0f ) w = 1;

          float ir = ( ce.R - cs.R ) / w;
          float ig = ( ce.G - cs.G ) / w;
          float ib = ( ce.B - cs.B ) / w;

          float r = cs.R;
          float g = cs.G;
          float b = cs.B;

          for( ; x < e; x++ )
          {
            colors[ x ] = new Color( (byte)r, (byte)g, (byte)b );
            r += ir;
            g += ig;
            b += ib;
          }
          i++;
        }
        else
        {
          // Once the last stop is reached, every remaining sample takes that stop's color. This
          // branch also ends the while loop, since it drives x to length.
          Color cs = _blend[ i ].Color;

          for( ; x < length; x++ )
            colors[ x ] = cs;
        }
      }

      return colors;
    }

    public override void Write( Writer writer )
    {
      writer.Write( _id );
      writer.Write( " 0 obj" );
      writer.Write( (byte)'\n' );

      // Encode maps the Domain 0..1 onto sample indexes 0..34, so input 0.5 reads between samples
      // 17 and 18.
      int sampleCount = 35;
      Color[] colors = CreateGradient( sampleCount );

      Dictionary dictionary = new Dictionary();
      dictionary.WrapBound = 1;

      dictionary.Add( new Name( "FunctionType" ), new Integer( 0 ) );
      dictionary.Add( new Name( "BitsPerSample" ), new Integer( 8 ) );

      Array domain = new Array();
      domain.Add( new Integer( 0 ) );
      domain.Add( new Integer( 1 ) );
      dictionary.Add( new Name( "Domain" ), domain );

      Array size = new Array();
      size.Add( new Integer( sampleCount ) );
      dictionary.Add( new Name( "Size" ), size );

      Array encode = new Array();
      encode.Add( new Integer( 0 ) );
      encode.Add( new Integer( sampleCount - 1 ) );
      dictionary.Add( new Name( "Encode" ), encode );

      Array range = new Array();
      // Range needs one 0..1 pair per output component: 1 for Gray, 3 for RGB and 4 for CMYK. This
      // must match the bytes written per sample in the loop below.
      switch( _document.ColorSpace )
      {
        case Obmevel.PDF.ColorSpace.Gray:
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          break;
        case Obmevel.PDF.ColorSpace.RGB:
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          break;
        case Obmevel.PDF.ColorSpace.CMYK:
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          range.Add( new Integer( 0 ) );
          range.Add( new Integer( 1 ) );
          break;
      }
      dictionary.Add( new Name( "Range" ), range );

      System.IO.MemoryStream stream = new System.IO.MemoryStream();
      for( int i = 0; i < sampleCount; i++ )
      {
        Color c = colors[ i ];

        switch( _document.ColorSpace )
        {
          case Obmevel.PDF.ColorSpace.Gray:
            {
              // Luminance weights add up to 1.0, so white (255,255,255) stays 255 and pure red
              // becomes (byte)76.5 = 76.
              float g = 0.30f * c.R + 0.59f * c.G + 0.11f * c.B;
              stream.WriteByte( (byte)g );
            }
            break;
          case Obmevel.PDF.ColorSpace.RGB:
            {
              stream.WriteByte( c.R );
              stream.WriteByte( c.G );
              stream.WriteByte( c.B );
            }
            break;
          case Obmevel.PDF.ColorSpace.CMYK:
            {
              // Inverts RGB, takes K as the smallest of the three, and removes K from each. Red
              // (255,0,0) gives c=0, m=255, y=255, k=0. Mid gray (128,128,128) gives c=m=y=0 and
              // k=127.
              float cc = 255 - c.R;
              float cm = 255 - c.G;
              float cy = 255 - c.B;
              float ck = cc;
              if( ck > cm ) ck = cm;
              if( ck > cy ) ck = cy;
              cc -= ck;
              cm -= ck;
              cy -= ck;
              stream.WriteByte( (byte)cc );
              stream.WriteByte( (byte)cm );
              stream.WriteByte( (byte)cy );
              stream.WriteByte( (byte)ck );
            }
            break;
        }
      }
      // Rewinds so the compressor reads the samples from the start rather than from the end where
      // writing left off.
      stream.Position = 0;
      // Compression comes before encryption. Length is added only after both, so it gives the byte
      // count actually written into the stream.
      stream = _document.Compressor.Deflate( stream );

      Encryptor encryptor = writer.Encryptor;
      if( encryptor != null )
      {
        stream.Position = 0;
        stream = encryptor.Cipher.Encrypt( stream, encryptor.Key );
      }

      dictionary.Add( new Name( "Length" ), new Long( stream.Length ) );
      dictionary.Add( new Name( "Filter" ), new Name( "FlateDecode" ) );

      dictionary.Write( writer );
      writer.Write( (byte)'\n' );

      writer.Write( "stream" );
      writer.Write( (byte)'\r' );
      writer.Write( (byte)'\n' );
      writer.WriteUnchecked( stream.ToArray() );
      writer.Write( (byte)'\r' );
      writer.Write( (byte)'\n' );
      writer.Write( "endstream" );
      writer.Write( (byte)'\n' );

      writer.Write( "endobj" );
      writer.Write( (byte)'\n' );
    }
  }
}
