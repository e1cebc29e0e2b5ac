/*
 * Writes a ZIP archive to a stream. Each AddItem call computes the CRC32 of one input stream,
 * deflates it, writes a local file header with the compressed bytes, and records the entry. Seal
 * must run once after the last AddItem to write the central directory and the end record. _offset
 * holds the position where the next local header will start, and after the last item it is where
 * the central directory begins. Positions are taken from the stream directly, so the archive must
 * start at stream offset zero.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

using Obmevel.Utils.Deflater;

namespace Obmevel.Utils
{
  internal class Packager
  {
    private Stream _stream;
    private List<Item> _items;
    private Engine _compressor;
    private Checksum _checksum;
    private uint _offset;

    public Packager(Stream stream)
    {
      _stream = stream;
      _items = new List<Item>();
      _compressor = new Engine(false);
      _checksum = new Checksum();
    }

    public Stream Stream { get { return _stream; } }

    /// <summary>
    /// The data is rewound before the checksum and again before compression because Update reads
    /// from the current position to the end. The lock on the data stream keeps other users of the
    /// same stream from moving its position in between.
    /// </summary>
    public void AddItem(string name, Stream data)
    {
      MemoryStream compressedData;
      lock (data)
      {
        data.Position = 0;
        _checksum.Reset();
        _checksum.Update(data);
        data.Position = 0;
        compressedData = _compressor.Deflate(data);
      }
      Item item = new Item();
      item.Name = name;
      item.Size = (uint)data.Length;
      item.CompressedSize = (uint)compressedData.Length;
      item.Checksum = _checksum.Value;
      item.DateTime = PackDateTime(DateTime.Now);
      // The entry's offset is recorded before its header is written, because the central directory
      // points at the start of that header.
      item.Offset = _offset;
      _items.Add(item);
      WriteUInt(0x04034B50);      // signature code
      WriteUShort(20);            // compression version
      WriteUShort(0);             // flags
      WriteUShort(8);             // compression method
      WriteUInt(item.DateTime);
      WriteUInt(item.Checksum);   // CRC32
      WriteUInt(item.CompressedSize);
      WriteUInt(item.Size);
      // Names are encoded as ASCII, and the length field is taken from the encoded bytes.
      byte[] nameBytes = Encoding.ASCII.GetBytes(item.Name);
      WriteUShort((ushort)nameBytes.Length);
      WriteUShort(0);             // extra
      _stream.Write(nameBytes, 0, nameBytes.Length);
      byte[] buffer = compressedData.ToArray();
      _stream.Write(buffer, 0, buffer.Length);
      // This becomes the start of the next header, or of the central directory once Seal runs.
      _offset = (uint)_stream.Position;
    }

    public void Seal()
    {
      foreach (Item item in _items)
      {
        WriteUInt(0x02014B50);      // signature code
        WriteUShort(20);            // compression version
        WriteUShort(20);            // archive version
        WriteUShort(0);             // flags
        WriteUShort(8);             // compression method
        WriteUInt(item.DateTime);
        WriteUInt(item.Checksum);   // CRC32
        WriteUInt(item.CompressedSize);
        WriteUInt(item.Size);
        byte[] nameBytes = Encoding.ASCII.GetBytes(item.Name);
        WriteUShort((ushort)nameBytes.Length);
        WriteUShort(0);             // extra
        WriteUShort(0);             // comment
        WriteUShort(0);             // disk number
        WriteUShort(0);             // internal attributes
        WriteUInt(0);               // external attributes
        WriteUInt(item.Offset);
        _stream.Write(nameBytes, 0, nameBytes.Length);
      }
      // The distance from the directory start to the current position gives the size of the
      // central directory just written.
      uint end = (uint)(_stream.Position - _offset);
      WriteUInt(0x06054B50);      // signature code
      WriteUShort(0);             // disk number
      WriteUShort(0);             // number of disk with start of central catalog
      // The entry count is written twice, once for this disk and once for the whole archive. The
      // ushort cast means that counts above 65535 wrap.
      WriteUShort((ushort)_items.Count);
      WriteUShort((ushort)_items.Count);
      WriteUInt(end);
      WriteUInt(_offset);
      WriteUShort(0);             // comment length
    }

    /// <summary>
    /// Writes the low byte first, as ZIP requires, so 0x1234 becomes 34 12.
    /// </summary>
    public void WriteUShort(ushort value)
    {
      byte b1 = (byte)value;
      byte b2 = (byte)(value >> 8);
      _stream.WriteByte(b1);
      _stream.WriteByte(b2);
    }

    private void WriteUInt(uint value)
    {
      byte b1 = (byte)value;
      byte b2 = (byte)(value >> 8);
      byte b3 = (byte)(value >> 16);
      byte b4 = (byte)(value >> 24);
      _stream.WriteByte(b1);
      _stream.WriteByte(b2);
      _stream.WriteByte(b3);
      _stream.WriteByte(b4);
    }

    /// <summary>
    /// Packs the time into the ZIP date/time field: year minus 1980 in the top 7 bits, then month,
    /// day, hour and minute. Seconds are halved to fit 5 bits, so 59 is stored as 29.
    /// </summary>
    private uint PackDateTime(DateTime value)
    {
      return (uint)(((value.Year - 1980 & 0x7f) << 25) | (value.Month << 21) |
        (value.Day << 16) | (value.Hour << 11) | (value.Minute << 5) | (value.Second >> 1));
    }

    private class Checksum
    {
      private static uint Seed = 0xffffffff;

      private static uint[] Table = new uint[256];

      /// <summary>
      /// Precomputes one CRC32 value for each possible byte, processing eight bits per entry.
      /// </summary>
      static Checksum()
      {
        for (uint i = 0; i < 256; i++)
        {
          uint number = i;
          for (int k = 0; k < 8; k++)
          {
            if ((number & 1) == 1)
            {
              // In C# the & operator binds tighter than ^, so the polynomial is XORed after the
              // mask.
              number = ((number & 0xfffffffe) >> 1) & 0x7fffffff ^ 0xedb88320;
            }
            else
            {
              number = ((number & 0xfffffffe) >> 1) & 0x7fffffff;
            }
          }
          Table[i] = number;
        }
      }

      private uint _value;

      public uint Value { get { return _value; } }

      public void Reset()
      {
        _value = 0;
      }

      /// <summary>
      /// The stream must already be positioned at the first byte to include. Inverting with Seed at
      /// both entry and exit lets consecutive Update calls continue the same checksum.
      /// </summary>
      public void Update(Stream stream)
      {
        _value ^= Seed;
        for (long i = stream.Position, l = stream.Length; i < l; i++)
        {
          byte b = (byte)stream.ReadByte();
          _value = Table[(_value ^ b) & 0xff] ^ (_value >> 8);
        }
        _value ^= Seed;
      }
    }

    private class Item
    {
      private string _name;
      private uint _size;
      private uint _compressedSize;
      private uint _checksum;
      private uint _dateTime;
      private uint _offset;

      public string Name { get { return _name; } set { _name = value; } }

      public uint Size { get { return _size; } set { _size = value; } }

      public uint CompressedSize { get { return _compressedSize; } set { _compressedSize = value; } }

      public uint Checksum { get { return _checksum; } set { _checksum = value; } }

      public uint DateTime { get { return _dateTime; } set { _dateTime = value; } }

      public uint Offset { get { return _offset; } set { _offset = value; } }
    }
  }
}
