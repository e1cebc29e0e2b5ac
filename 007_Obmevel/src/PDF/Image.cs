/*
 * Writes a PDF image XObject for a Graphics.Image. Data that starts with the JPEG marker is copied
 * through unchanged with DCTDecode, but only in an RGB document with no soft mask and the decoder
 * allowed. All other data is decoded into per-pixel bytes in the document's color space, either
 * from a RawImage or through System.Drawing, and then deflated. Alpha decides the masking: a soft
 * mask when transparent pixels vary, a color-key Mask when all of them share one ARGB value, or no
 * mask at all. The constructor and AddNotify decide whether a SoftMask exists, AddNotify registers
 * it with the document, and Write fills it in.
 */
using Obmevel.Graphics;
using Obmevel.PDF.Atoms;
using Stream = System.IO.Stream;

namespace Obmevel.PDF
{
  internal class Image : Object
  {
    /// <summary>
    /// Number placed in the resource name; index 3 gives "I3".
    /// </summary>
    private int _index;
    private Obmevel.Graphics.Image _image;
    /// <summary>
    /// Non-null means the image cannot be passed through as JPEG. When alpha varies, Write fills
    /// this object's dictionary and content.
    /// </summary>
    private SoftMask _smask;

    public Image( int index, Obmevel.Graphics.Image image )
    {
      _index = index;
      _image = image;

      System.IO.Stream stream = _image.Stream;
      // The image stream is shared and its Position is moved on every read, so each access in this
      // class rewinds and reads under a lock on the stream itself.
      lock( stream )
      {
        stream.Position = 0;
        // FF D8 is the JPEG start-of-image marker. Any other header gets a SoftMask, which later
        // forces the decode path. If the first byte is not FF, the second is never read.
        if( stream.ReadByte() != 0xFF || stream.ReadByte() != 0xD8 )
          _smask = new SoftMask();
      }
    }

    public override void AddNotify()
    {
      // JPEG data is only passed through in RGB documents, so a Gray or CMYK document also gets a
      // mask here. That moves the JPEG onto the decode path.
      if( _smask == null && _document.ColorSpace != PDF.ColorSpace.RGB )
        _smask = new SoftMask();

      if( _smask != null )
        _document.Add( _smask );
    }

    public string ResourceName()
    {
      return "I" + _index.ToString();
    }

    public override void Write( Writer writer )
    {
      writer.Write( _id );
      writer.Write( " 0 obj" );
      writer.Write( (byte)'\n' );

      Dictionary dictionary = new Dictionary();
      dictionary.WrapBound = 1;
      dictionary.Add( new Name( "Name" ), new Name( ResourceName() ) );
      dictionary.Add( new Name( "Type" ), new Name( "XObject" ) );
      dictionary.Add( new Name( "Subtype" ), new Name( "Image" ) );
      dictionary.Add( new Name( "Width" ), new Integer( _image.Width ) );
      dictionary.Add( new Name( "Height" ), new Integer( _image.Height ) );

      System.IO.Stream stream = _image.Stream;

      byte[] content = null;

      // Pass-through case: the encoded file itself becomes the stream, and the viewer decodes it
      // through DCTDecode.
      if( _smask == null && _document.ColorSpace == PDF.ColorSpace.RGB && !_image.NoDCTDecoder )
      {
        lock( stream )
        {
          // The buffer is sized from the full stream length, and the read starts from position 0
          // whatever an earlier reader left.
          content = new byte[ stream.Length ];
          stream.Position = 0;
          stream.Read( content, 0, content.Length );
        }

        dictionary.Add( new Name( "ColorSpace" ), new Name( "DeviceRGB" ) );
        dictionary.Add( new Name( "BitsPerComponent" ), new Integer( 8 ) );

        Encryptor encryptor = writer.Encryptor;
        // Encryption comes before Length is taken, so Length counts the encrypted bytes.
        if( encryptor != null )
          content = encryptor.Cipher.Encrypt( content, encryptor.Key ).ToArray();

        dictionary.Add( new Name( "Length" ), new Long( content.Length ) );
        dictionary.Add( new Name( "Filter" ), new Name( "DCTDecode" ) );
      }
      else
      {
        byte[] raw = null;
        PixelFormat pixelFormat = PixelFormat.RGB;

        System.Drawing.Bitmap bitmap = null;
        int imageWidth;
        int imageHeight;

        lock( stream )
        {
          // A RawImage header supplies format, width and height, followed by the pixel bytes. Any
          // other data goes to System.Drawing.
          if( RawImage.CheckTag( stream ) )
          {
            RawImage.Header header = RawImage.LoadHeader( stream );

            pixelFormat = header.Format;
            imageWidth = header.Width;
            imageHeight = header.Height;

            raw = RawImage.LoadData( stream );
          }
          else
          {
            try
            {
              bitmap = new System.Drawing.Bitmap( stream );
            }
            catch
            {
              // If the Bitmap constructor throws, the stream is rewound and loaded as a generic
              // Image, then copied into a Bitmap. The temporary Image is disposed at once.
              stream.Position = 0;
              System.Drawing.Image image = System.Drawing.Image.FromStream( stream );
              bitmap = new System.Drawing.Bitmap( image );
              image.Dispose();
            }

            imageWidth = bitmap.Width;
            imageHeight = bitmap.Height;
          }
        }

        // Pixel count. It is the byte size of 8-bit gray data and of the mask, times 3 for RGB and
        // times 4 for CMYK.
        int length = imageWidth * imageHeight;

        ColorSpace colorSpace = _document.ColorSpace;
        int bitsPerComponent = 8;

        // has_mask is set by the first pixel with alpha below 255, whose ARGB is saved in df_*.
        // is_mask is set if any later non-opaque pixel differs in any of those four bytes. One
        // shared transparent color therefore gives a color-key Mask, mixed ones give an SMask, and
        // a fully opaque image gets neither.
        bool has_mask = false;
        bool is_mask = false;

        byte df_r = 0;
        byte df_g = 0;
        byte df_b = 0;
        byte df_a = 0;

        byte[] data = null;
        byte[] mask = null;

        if( bitmap == null )
        {
          int src = 0;
          int dst = 0;
          int msk = 0;

          // Raw ARGB data holds 4 bytes per pixel in a,r,g,b order, and raw RGB holds 3. Gray and
          // BW data are used unchanged, with BW written at 1 bit per component.
          switch( colorSpace )
          {
            case ColorSpace.Gray:
              switch( pixelFormat )
              {
                case Obmevel.Graphics.PixelFormat.ARGB:
                  mask = new byte[ length ];
                  data = new byte[ length ];

                  for( int y = 0; y < imageHeight; y++ )
                  {
                    for( int x = 0; x < imageWidth; x++ )
                    {
                      byte a = raw[ src++ ];
                      byte r = raw[ src++ ];
                      byte g = raw[ src++ ];
                      byte b = raw[ src++ ];

                      float d = 0.30f * r + 0.59f * g + 0.11f * b;

                      data[ dst++ ] = (byte)d;
                      mask[ msk++ ] = a;

                      if( a < 255 )
                      {
                        if( !has_mask )
                        {
                          has_mask = true;
                          df_a = a;
                          df_r = r;
                          df_g = g;
                          df_b = b;
                        }
                        else if( df_a != a || df_r != r || df_g != g || df_b != b )
                        {
                          is_mask = true;
                        }
                      }
                    }
                  }
                  break;
                // Raw RGB data has no alpha, so no mask array is allocated and both mask flags
                // stay false.
                case PixelFormat.RGB:
                  data = new byte[ length ];

                  for( int y = 0; y < imageHeight; y++ )
                  {
                    for( int x = 0; x < imageWidth; x++ )
                    {
                      byte r = raw[ src++ ];
                      byte g = raw[ src++ ];
                      byte b = raw[ src++ ];

                      float d = 0.30f * r + 0.59f * g + 0.11f * b;

                      data[ dst++ ] = (byte)d;
                    }
                  }
                  break;
                case PixelFormat.Gray:
                  data = raw;
                  break;
                case PixelFormat.BW:
                  data = raw;
                  bitsPerComponent = 1;
                  break;
              }
              break;
            case ColorSpace.RGB:
              switch( pixelFormat )
              {
                case PixelFormat.ARGB:
                  mask = new byte[ length ];
                  data = new byte[ length * 3 ];

                  for( int y = 0; y < imageHeight; y++ )
                  {
                    for( int x = 0; x < imageWidth; x++ )
                    {
                      byte a = raw[ src++ ];
                      byte r = raw[ src++ ];
                      byte g = raw[ src++ ];
                      byte b = raw[ src++ ];

                      data[ dst++ ] = r;
                      data[ dst++ ] = g;
                      data[ dst++ ] = b;
                      mask[ msk++ ] = a;

                      if( a < 255 )
                      {
                        if( !has_mask )
                        {
                          has_mask = true;
                          df_a = a;
                          df_r = r;
                          df_g = g;
                          df_b = b;
                        }
                        else if( df_a != a || df_r != r || df_g != g || df_b != b )
                        {
                          is_mask = true;
                        }
                      }
                    }
                  }
                  break;
                case PixelFormat.RGB:
                  data = raw;
                  break;
                // Gray or BW data in an RGB document stays single-channel. Only the local
                // colorSpace switches to Gray, so the dictionary says DeviceGray while
                // _document.ColorSpace is unchanged.
                case PixelFormat.Gray:
                  data = raw;
                  colorSpace = ColorSpace.Gray;
                  bitsPerComponent = 8;
                  break;
                case PixelFormat.BW:
                  data = raw;
                  colorSpace = ColorSpace.Gray;
                  bitsPerComponent = 1;
                  break;
              }
              break;
            case ColorSpace.CMYK:
              switch( pixelFormat )
              {
                case PixelFormat.ARGB:
                  mask = new byte[ length ];
                  data = new byte[ length * 4 ];

                  for( int y = 0; y < imageHeight; y++ )
                  {
                    for( int x = 0; x < imageWidth; x++ )
                    {
                      byte a = raw[ src++ ];
                      byte r = raw[ src++ ];
                      byte g = raw[ src++ ];
                      byte b = raw[ src++ ];

                      byte c = (byte)( 255 - r );
                      byte m = (byte)( 255 - g );
                      // Named y0 because y is the row counter.
                      byte y0 = (byte)( 255 - b );
                      byte k = c;
                      if( k > m ) k = m;
                      if( k > y0 ) k = y0;
                      c -= k;
                      m -= k;
                      y0 -= k;

                      data[ dst++ ] = c;
                      data[ dst++ ] = m;
                      data[ dst++ ] = y0;
                      data[ dst++ ] = k;

                      mask[ msk++ ] = a;

                      if( a < 255 )
                      {
                        if( !has_mask )
                        {
                          has_mask = true;
                          df_a = a;
                          df_r = r;
                          df_g = g;
                          df_b = b;
                        }
                        else if( df_a != a || df_r != r || df_g != g || df_b != b )
                        {
                          is_mask = true;
                        }
                      }
                    }
                  }
                  break;
                case PixelFormat.RGB:
                  data = new byte[ length * 4 ];

                  for( int y = 0; y < imageHeight; y++ )
                  {
                    for( int x = 0; x < imageWidth; x++ )
                    {
                      byte r = raw[ src++ ];
                      byte g = raw[ src++ ];
                      byte b = raw[ src++ ];

                      byte c = (byte)( 255 - r );
                      byte m = (byte)( 255 - g );
                      byte y0 = (byte)( 255 - b );
                      byte k = c;
                      if( k > m ) k = m;
                      if( k > y0 ) k = y0;
                      c -= k;
                      m -= k;
                      y0 -= k;

                      data[ dst++ ] = c;
                      data[ dst++ ] = m;
                      data[ dst++ ] = y0;
                      data[ dst++ ] = k;
                    }
                  }
                  break;
                case PixelFormat.Gray:
                  data = raw;
                  colorSpace = ColorSpace.Gray;
                  bitsPerComponent = 8;
                  break;
                case PixelFormat.BW:
                  data = raw;
                  colorSpace = ColorSpace.Gray;
                  bitsPerComponent = 1;
                  break;
              }
              break;
          }
        }
        else
        {
          // Locking as Format32bppArgb converts any source pixel format to 32 bits per pixel,
          // which GDI+ lays out in memory as B, G, R, A.
          System.Drawing.Imaging.BitmapData imageData = bitmap.LockBits(
            new System.Drawing.Rectangle( 0, 0, imageWidth, imageHeight ),
            System.Drawing.Imaging.ImageLockMode.ReadOnly,
            System.Drawing.Imaging.PixelFormat.Format32bppArgb );

          unsafe
          {
            byte* ptr = (byte*)imageData.Scan0.ToPointer();
            int stride = imageData.Stride;
            // The bitmap path always collects alpha, even for images that turn out fully opaque.
            // In that case the mask bytes are simply dropped.
            mask = new byte[ length ];

            int count = 0;
            int msk = 0;

            switch( colorSpace )
            {
              case PDF.ColorSpace.Gray:
                data = new byte[ length ];
                for( int y = 0; y < imageHeight; y++ )
                {
                  int increment = 0;
                  // Rows can be padded, so each row's start is computed from stride rather than
                  // from width * 4, and the byte offset restarts at 0.
                  byte* ptrPixels = ptr + ( y * stride );
                  for( int x = 0; x < imageWidth; x++ )
                  {
                    byte b = ptrPixels[ increment++ ];
                    byte g = ptrPixels[ increment++ ];
                    byte r = ptrPixels[ increment++ ];
                    byte a = ptrPixels[ increment++ ];

                    float d = 0.30f * r + 0.59f * g + 0.11f * b;

                    data[ count++ ] = (byte)d;
                    mask[ msk++ ] = a;

                    if( a < 255 )
                    {
                      if( !has_mask )
                      {
                        has_mask = true;
                        df_a = a;
                        df_r = r;
                        df_g = g;
                        df_b = b;
                      }
                      else if( df_a != a || df_r != r || df_g != g || df_b != b )
                      {
                        is_mask = true;
                      }
                    }
                  }
                }
                break;
              case PDF.ColorSpace.RGB:
                data = new byte[ length * 3 ];
                for( int y = 0; y < imageHeight; y++ )
                {
                  int increment = 0;
                  byte* ptrPixels = ptr + ( y * stride );
                  for( int x = 0; x < imageWidth; x++ )
                  {
                    byte b = ptrPixels[ increment++ ];
                    byte g = ptrPixels[ increment++ ];
                    byte r = ptrPixels[ increment++ ];
                    byte a = ptrPixels[ increment++ ];

                    data[ count++ ] = r;
                    data[ count++ ] = g;
                    data[ count++ ] = b;
                    mask[ msk++ ] = a;

                    if( a < 255 )
                    {
                      if( !has_mask )
                      {
                        has_mask = true;
                        df_a = a;
                        df_r = r;
                        df_g = g;
                        df_b = b;
                      }
                      else if( df_a != a || df_r != r || df_g != g || df_b != b )
                      {
                        is_mask = true;
                      }
                    }
                  }
                }
                break;
              case PDF.ColorSpace.CMYK:
                data = new byte[ length * 4 ];
                for( int y = 0; y < imageHeight; y++ )
                {
                  int increment = 0;
                  byte* ptrPixels = ptr + ( y * stride );
                  for( int x = 0; x < imageWidth; x++ )
                  {
                    byte b = ptrPixels[ increment++ ];
                    byte g = ptrPixels[ increment++ ];
                    byte r = ptrPixels[ increment++ ];
                    byte a = ptrPixels[ increment++ ];

                    byte c = (byte)( 255 - r );
                    byte m = (byte)( 255 - g );
                    byte y0 = (byte)( 255 - b );
                    byte k = c;
                    if( k > m ) k = m;
                    if( k > y0 ) k = y0;
                    c -= k;
                    m -= k;
                    y0 -= k;

                    data[ count++ ] = c;
                    data[ count++ ] = m;
                    data[ count++ ] = y0;
                    data[ count++ ] = k;
                    mask[ msk++ ] = a;

                    if( a < 255 )
                    {
                      if( !has_mask )
                      {
                        has_mask = true;
                        df_a = a;
                        df_r = r;
                        df_g = g;
                        df_b = b;
                      }
                      else if( df_a != a || df_r != r || df_g != g || df_b != b )
                      {
                        is_mask = true;
                      }
                    }
                  }
                }
                break;
            }
          }

          // Unlocking and disposing come after the last read through ptr, which is only valid
          // while the bits are locked.
          bitmap.UnlockBits( imageData );
          bitmap.Dispose();
        }

        // Only the color data is deflated here. The alpha bytes go separately into the SoftMask
        // when one is used.
        content = _document.Compressor.Deflate( new System.IO.MemoryStream( data ) ).ToArray();

        switch( colorSpace )
        {
          case ColorSpace.Gray:
            dictionary.Add( new Name( "ColorSpace" ), new Name( "DeviceGray" ) );
            break;
          case PDF.ColorSpace.RGB:
            dictionary.Add( new Name( "ColorSpace" ), new Name( "DeviceRGB" ) );
            break;
          case PDF.ColorSpace.CMYK:
            dictionary.Add( new Name( "ColorSpace" ), new Name( "DeviceCMYK" ) );
            break;
        }

        dictionary.Add( new Name( "BitsPerComponent" ), new Integer( bitsPerComponent ) );

        // Varying alpha goes into the SoftMask as one 8-bit DeviceGray byte per pixel. Its Width
        // and Height come from _image and must match the row and column counts used to build mask.
        if( is_mask )
        {
          _smask.Dictionary.Add( new Name( "Name" ), new Name( ResourceName() + "Mask" ) );
          _smask.Dictionary.Add( new Name( "Type" ), new Name( "XObject" ) );
          _smask.Dictionary.Add( new Name( "Subtype" ), new Name( "Image" ) );
          _smask.Dictionary.Add( new Name( "Width" ), new Integer( _image.Width ) );
          _smask.Dictionary.Add( new Name( "Height" ), new Integer( _image.Height ) );
          _smask.Dictionary.Add( new Name( "ColorSpace" ), new Name( "DeviceGray" ) );
          _smask.Dictionary.Add( new Name( "BitsPerComponent" ), new Integer( 8 ) );
          _smask.Content.Write( mask, 0, mask.Length );

          dictionary.Add( new Name( "SMask" ), new Reference( _smask ) );
        }
        else if( has_mask )
        {
          Array array = new Array();

          ColorSpace cs = _document.ColorSpace;
          switch( cs )
          {
            case PDF.ColorSpace.Gray:
              {
                // Same luminance as the pixel data. A key color of (255,0,0) gives 76.5, truncated
                // to 76, so the array is [76 76].
                float gray = 0.30f * df_r + 0.59f * df_g + 0.11f * df_b;
                array.Add( new Integer( (byte)gray ) );
                array.Add( new Integer( (byte)gray ) );
              }
              break;
            case PDF.ColorSpace.RGB:
              array.Add( new Integer( df_r ) );
              array.Add( new Integer( df_r ) );
              array.Add( new Integer( df_g ) );
              array.Add( new Integer( df_g ) );
              array.Add( new Integer( df_b ) );
              array.Add( new Integer( df_b ) );
              break;
            case PDF.ColorSpace.CMYK:
              {
                // Same CMYK split as the pixels. A key color of (200,100,50) gives c=0, m=100,
                // y=150, k=55.
                byte c = (byte)( 255 - df_r );
                byte m = (byte)( 255 - df_g );
                byte y = (byte)( 255 - df_b );
                byte k = c;
                if( k > m ) k = m;
                if( k > y ) k = y;
                c -= k;
                m -= k;
                y -= k;
                array.Add( new Integer( c ) );
                array.Add( new Integer( c ) );
                array.Add( new Integer( m ) );
                array.Add( new Integer( m ) );
                array.Add( new Integer( y ) );
                array.Add( new Integer( y ) );
                array.Add( new Integer( k ) );
                array.Add( new Integer( k ) );
              }
              break;
          }

          dictionary.Add( new Name( "Mask" ), array );

        }

        // Encryption follows compression, and Length below counts the final encrypted bytes.
        Encryptor encryptor = writer.Encryptor;
        if( encryptor != null )
          content = encryptor.Cipher.Encrypt( content, encryptor.Key ).ToArray();

        dictionary.Add( new Name( "Length" ), new Long( content.Length ) );
        dictionary.Add( new Name( "Filter" ), new Name( "FlateDecode" ) );
      }

      // The dictionary goes before the stream because it carries Length. Stream data is framed by
      // CR LF on both sides.
      dictionary.Write( writer );
      writer.Write( (byte)'\n' );

      writer.Write( "stream" );
      writer.Write( (byte)'\r' );
      writer.Write( (byte)'\n' );
      writer.WriteUnchecked( content );
      writer.Write( (byte)'\r' );
      writer.Write( (byte)'\n' );
      writer.Write( "endstream" );
      writer.Write( (byte)'\n' );

      writer.Write( "endobj" );
      writer.Write( (byte)'\n' );
    }
  }
}
