/*
 * Stores blocks of binary data in a temporary file as compressed chunks. A Writer gathers values
 * in memory; its Close deflates them, appends them to the file and returns a Marker holding the
 * chunk's offset and compressed length. GetReader uses such a marker to read the chunk back,
 * inflate it and wrap it in a Reader that parses values in the byte order the Writer wrote them.
 * Closing the buffer deletes the file.
 */
using System;
using System.IO;

namespace Obmevel.Utils
{
	public class FileBuffer
	{

		internal class Reader : IReader
		{
			private MemoryStream _stream;
			
			public Reader( MemoryStream stream )
			{
				_stream = stream;
			}
			
			public int ReadByte()
			{
				return _stream.ReadByte();
			}

			/// <summary>
			/// Always returns an array of the requested size; if the stream has fewer bytes left,
			/// the tail stays zero.
			/// </summary>
			public byte[] ReadBlock( int size )
			{
				byte[] b = new byte[size];
				_stream.Read( b, 0, size );
				return b;
			}

			public void ReadBlock( byte[] buffer )
			{
				this.ReadBlock( buffer, 0, buffer.Length );
			}
			
			public void ReadBlock( byte[] buffer, int size )
			{
				this.ReadBlock( buffer, 0, size );
			}

			public void ReadBlock( byte[] buffer, int offset, int size )
			{
				_stream.Read( buffer, offset, size );
			}

			/// <summary>
			/// Big-endian pair, matching WriteChar: bytes 0x12 then 0x34 give char 0x1234.
			/// </summary>
			public char ReadChar()
			{
				int high =  _stream.ReadByte();
				int low  =  _stream.ReadByte();

				high <<= 8;

				return (char) ( high | low );
			}

			/// <summary>
			/// Only a byte of 1 is true; 0, any other value or end of stream (-1) give false.
			/// </summary>
			public bool ReadBoolean()
			{
				int b = _stream.ReadByte();
				if ( b == 1 ) return true;
				return false;
			}

			public short ReadShort()
			{
				int i0 = _stream.ReadByte();
				int i1 = _stream.ReadByte();

				i0 <<= 8;

				return (short) ( i0 | i1 );
			}

			/// <summary>
			/// Big-endian, the reverse of WriteInt: bytes 00 00 01 02 give 258.
			/// </summary>
			public int ReadInt()
			{
				int i0 = _stream.ReadByte();
				int i1 = _stream.ReadByte();
				int i2 = _stream.ReadByte();
				int i3 = _stream.ReadByte();

				i0 <<= 24;
				i1 <<= 16;
				i2 <<= 8;

				return i0 | i1 | i2 | i3;
			}

			/// <summary>
			/// Unlike the integer reads, floats keep BitConverter's machine byte order, which
			/// matches WriteFloat's GetBytes.
			/// </summary>
			public float ReadFloat()
			{
				byte[] fb = new byte[4];
				fb[0] = (byte) this.ReadByte();
				fb[1] = (byte) this.ReadByte();
				fb[2] = (byte) this.ReadByte();
				fb[3] = (byte) this.ReadByte();

				return BitConverter.ToSingle( fb, 0 );
			}

			/// <summary>
			/// Only drops the stream reference; later reads throw NullReferenceException.
			/// </summary>
			public void Close()
			{
				_stream = null;
			}
		}
		
		
		internal class Writer : IWriter
		{
			private FileBuffer _fb;
			private MemoryStream _stream;

			public Writer( FileBuffer fb )
			{
				_fb = fb;
				_stream = new MemoryStream();
			}

			public void WriteByte( byte b )
			{
				_stream.WriteByte( b );
			}

			public void WriteBlock( byte[] buffer )
			{
				_stream.Write( buffer, 0, buffer.Length );
			}

			public void WriteBlock( byte[] buffer, int size )
			{
				_stream.Write( buffer, 0, size );
			}

			public void WriteBlock( byte[] buffer, int offset, int size )
			{
				_stream.Write( buffer, offset, size );
			}

			public void WriteChar( char value )
			{
				byte high = (byte) ( value >> 8 );
				byte low  = (byte) value;

				_stream.WriteByte( high );
				_stream.WriteByte( low );
			}

			public void WriteBoolean( bool value )
			{
				if ( value ) _stream.WriteByte( (byte) 1 ); else _stream.WriteByte( (byte) 0 );
			}

			public void WriteShort( short value )
			{
				byte high = (byte) ( value >> 8 );
				byte low  = (byte) value;

				_stream.WriteByte( high );
				_stream.WriteByte( low );
			}

			public void WriteInt( int value )
			{
				byte i0 = (byte) ( value >> 24 );
				byte i1 = (byte) ( value >> 16 ); 
				byte i2 = (byte) ( value >> 8 );
				byte i3 = (byte) value;

				_stream.WriteByte( i0 );
				_stream.WriteByte( i1 );
				_stream.WriteByte( i2 );
				_stream.WriteByte( i3 );
			}

			public void WriteFloat( float value )
			{
				byte[] b = BitConverter.GetBytes( value );
				_stream.Write( b, 0, 4 );
			}

			/// <summary>
			/// Ends the writer: FileBuffer.Write compresses and appends the gathered bytes, and
			/// later writes on this writer throw because the stream is gone.
			/// </summary>
			public IMarker Close()
			{
				IMarker marker = _fb.Write( _stream );
				_stream = null;
				return marker;
			}
		}


		internal class Marker : IMarker
		{
			private FileBuffer _fb;
			/// <summary>
			/// Offset of the compressed chunk in the file and its compressed length, not the
			/// inflated size.
			/// </summary>
			private long _position;
			private long _size;

			public Marker( FileBuffer fb, long position, long size )
			{
				_fb = fb;
				_position = position;
				_size = size;
			}

			public FileBuffer FileBuffer { get { return _fb; } }

			public long Position { get { return _position; } }

			public long Size { get { return _size; } }
		}

		/// <summary>
		/// Static, so one lock serializes file access across all FileBuffer instances, keeping
		/// another thread from moving _stream.Position between a seek and the read or write that
		/// follows.
		/// </summary>
		private static object _syncObject = new object();
		private string _fileName;
		private FileStream _stream;
		private Deflater.Engine _deflater;
		private Inflater.Engine _inflater;

		public FileBuffer( string fileName )
		{
			if ( fileName == null ) throw new ArgumentNullException( "fileName" );
			_fileName = fileName;
			// FileMode.Create overwrites any existing file of that name, and FileShare.None keeps
			// other handles out while the buffer is open.
			_stream = new FileStream( _fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None );
			_deflater = new Deflater.Engine();
			_inflater = new Inflater.Engine();
		}

		internal MemoryStream Read( IMarker marker )
		{
			// The cast accepts only markers made by this class; any other IMarker throws
			// InvalidCastException.
			byte[] b = new byte[ ( (Marker) marker ).Size ];
			lock ( _syncObject )
			{
				_stream.Position = ( (Marker) marker ).Position;
				_stream.Read( b, 0, b.Length );
			}
			MemoryStream s = new MemoryStream( b );
			// Decompression works on the copied bytes outside the lock; the inflated stream is
			// rewound so the reader starts at its first value.
			s = _inflater.Inflate( s );
			s.Position = 0;
			return s;
		}

		internal IMarker Write( MemoryStream stream )
		{
			Marker marker = null;
			lock ( _syncObject )
			{
				// Rewinds the writer's stream so the deflater sees all of it rather than only what
				// lies past the last write.
				stream.Position = 0;
				stream = _deflater.Deflate( stream );
				// Chunks are only appended; the marker takes the position before writing, so it
				// points at the new chunk's first byte.
				_stream.Position = _stream.Length;
				marker = new Marker( this, _stream.Position, stream.Length );
				_stream.Write( stream.ToArray(), 0, (int) stream.Length );
			}
			return marker;
		}

		public IReader GetReader( IMarker marker )
		{
			if ( marker == null ) throw new ArgumentNullException( "marker" );
			return new Reader( this.Read( marker ) );
		}

		public IWriter GetWriter()
		{
			return new Writer( this );
		}

		/// <summary>
		/// Readers already handed out keep working on their inflated copies, but GetReader or
		/// closing a writer afterwards throws because the stream and engines are null.
		/// </summary>
		public void Close()
		{
			_stream.Close();
			File.Delete( _fileName );
			_stream = null; 
			_deflater = null;
			_inflater = null;
		}

		/// <summary>
		/// A marker exposes only its owning buffer; position and size stay internal to FileBuffer.
		/// </summary>
		public interface IMarker
		{
			FileBuffer FileBuffer { get; } 
		}

		public interface IReader
		{
			int ReadByte();
			byte[] ReadBlock( int size );
			void ReadBlock( byte[] buffer );
			void ReadBlock( byte[] buffer, int size );
			void ReadBlock( byte[] buffer, int offset, int size );
			char ReadChar();
			bool ReadBoolean();
			short ReadShort();
			int ReadInt();
			float ReadFloat();
			void Close();
		}

		public interface IWriter
		{
			void WriteByte( byte b );
			void WriteBlock( byte[] buffer );
			void WriteBlock( byte[] buffer, int size );
			void WriteBlock( byte[] buffer, int offset, int size );
			void WriteChar( char value );
			void WriteBoolean( bool value );
			void WriteShort( short value );
			void WriteInt( int value );
			void WriteFloat( float value );
			IMarker Close();
		}
	}
}
