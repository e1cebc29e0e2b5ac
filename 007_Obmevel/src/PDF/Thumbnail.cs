/*
 * Writes an image as a PDF stream object: a dictionary with Width, Height, Length and the entries
 * its compressor calls for, then the image bytes between stream and endstream. The bytes come from
 * the image's own compressor and converter and are encrypted when the writer has an Encryptor.
 * Length is taken only after that, so it matches the bytes actually written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using Obmevel.Graphics;
using Obmevel.Graphics.Image.Converters;
using Obmevel.Graphics.Image.Compressors;
using Obmevel.PDF;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
	internal class Thumbnail : Object
	{
		private Graphics.Image _image;

		/*
		 * construction
		 */
		public Thumbnail(Graphics.Image image)
		{
			if (image == null) throw new ArgumentNullException("image");
			_image = image;
		}

		/*
		 * write to output
		 */
		public override void Write(Writer writer)
		{
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)10);
			Dictionary dictionary = new Dictionary();
			dictionary.WrapBound = 1;
			dictionary.Add(new Name("Width"), new Integer(_image.Width));
			dictionary.Add(new Name("Height"), new Integer(_image.Height));
			// Compression has to happen before the dictionary is finished, because Length needs
			// the final byte count.
			MemoryStream buffer = _image.Preferences.Compressor.Compress(_image, _image.Preferences.Converter);
			Encryptor encryptor = writer.Encryptor;
			if (encryptor != null)
			{
				// The compressed stream is rewound before it goes to the cipher, and the encrypted
				// stream then replaces it.
				buffer.Position = 0;
				buffer = encryptor.Cipher.Encrypt(buffer, encryptor.Key, encryptor.Document.Cipher);
			}
			dictionary.Add(new Name("Length"), new Long(buffer.Length));
			switch (_image.Preferences.Compressor.Type)
			{
				// JPEG data is described as 8-bit RGB.
				case CompressorType.JPEG:
					dictionary.Add(new Name("Filter"), new Name("DCTDecode"));
					dictionary.Add(new Name("ColorSpace"), new Name("DeviceRGB"));
					dictionary.Add(new Name("BitsPerComponent"), new Integer(8));
					break;
				// 1-bit gray fax data. In the CCITTFaxDecode parameters, K -1 selects pure
				// two-dimensional (Group 4) coding, and BlackIs1 true paints 1 bits black.
				case CompressorType.CCITT:
					dictionary.Add(new Name("Filter"), new Name("CCITTFaxDecode"));
					dictionary.Add(new Name("ColorSpace"), new Name("DeviceGray"));
					dictionary.Add(new Name("BitsPerComponent"), new Integer(1));
					Dictionary parms = new Dictionary();
					parms.WrapBound = 1;
					parms.Add(new Name("K"), new Integer(-1));
					parms.Add(new Name("Columns"), new Integer(_image.Width));
					parms.Add(new Name("Rows"), new Integer(_image.Height));
					parms.Add(new Name("EndOfLine"), new Atoms.Boolean(false));
					parms.Add(new Name("EncodedByteAlign"), new Atoms.Boolean(false));
					parms.Add(new Name("BlackIs1"), new Atoms.Boolean(true));
					dictionary.Add(new Name("DecodeParms"), parms);
					break;
				case CompressorType.Flate:
					dictionary.Add(new Name("Filter"), new Name("FlateDecode"));
					// The color space follows the converter. A converter type not listed here, or
					// a compressor type not listed above, leaves those entries out.
					switch (_image.Preferences.Converter.Type)
					{
						case ConverterType.RGB:
							dictionary.Add(new Name("ColorSpace"), new Name("DeviceRGB"));
							dictionary.Add(new Name("BitsPerComponent"), new Integer(8));
							break;
						case ConverterType.Grey:
							dictionary.Add(new Name("ColorSpace"), new Name("DeviceGray"));
							dictionary.Add(new Name("BitsPerComponent"), new Integer(8));
							break;
						case ConverterType.BW:
							dictionary.Add(new Name("ColorSpace"), new Name("DeviceGray"));
							dictionary.Add(new Name("BitsPerComponent"), new Integer(1));
							break;
					}
					break;
			}
			dictionary.Write(writer);
			writer.Write((byte)10);
			writer.Write("stream");
			// The stream keyword is followed by CR LF before the raw bytes.
			writer.Write((byte)13);
			writer.Write((byte)10);
			writer.WriteUnchecked(buffer.ToArray());
			writer.Write((byte)13);
			writer.Write((byte)10);
			writer.Write("endstream");
			writer.Write((byte)10);
			writer.Write("endobj");
			writer.Write((byte)10);
		}
	}
}
