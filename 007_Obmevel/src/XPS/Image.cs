/*
 * Represents an embedded picture part. It names the part from its index and its detected type, and
 * supplies bytes that are either JPEG as given or re-encoded to PNG.
 */
using System.IO;

namespace Obmevel.XPS
{
	internal class Image
	{
		private int _index;
		private int _relationId;
		private string _extension;
		private Obmevel.Graphics.Image _image;

		public Image(int index, int relationId, Obmevel.Graphics.Image image)
		{
			_index = index;
			_relationId = relationId;
			_image = image;
		}

		public string ResourceName(bool relative)
		{
			if (relative)
				return "../Resources/Images/image" + _index + GetExtension();
			return "Documents/1/Resources/Images/image" + _index + GetExtension();
		}

		public string RelationId()
		{
			return "rId" + _relationId;
		}

		/// <summary>
		/// Reads the first two bytes once and caches the result. 0xFF 0xD8 means JPEG; anything
		/// else is named PNG, matching GetData's conversion of every non-JPEG source. The lock
		/// guards the shared source stream's position.
		/// </summary>
		public string GetExtension()
		{
			if (_extension == null)
			{
				Stream stream = _image.Stream;
				int temp1, temp2;

				lock (stream)
				{
					stream.Position = 0;
					if (((temp1 = stream.ReadByte()) == 0xFF) && ((temp2 = stream.ReadByte()) == 0xD8))
						_extension = ".jpg";
					else
						_extension = ".png";
				}
			}
			return _extension;
		}

		public Stream GetData()
		{
			Stream stream = _image.Stream;

			lock (stream)
			{
			    int temp1, temp2;
			    stream.Position = 0L;

				if (((temp1 = stream.ReadByte()) != 0xFF) || ((temp2 = stream.ReadByte()) != 0xD8))
				{
                    stream.Position = 0L;

                    System.Drawing.Bitmap image;

                    // Streams tagged for RawImage are decoded by it and all others by Bitmap;
                    // either way the result is saved as PNG.
                    if (Obmevel.Graphics.RawImage.CheckTag(stream))
                    {
                        image = Obmevel.Graphics.RawImage.ToBitmap(stream);
                    }
                    else
                        image = new System.Drawing.Bitmap(stream);

                    MemoryStream memoryStream = new MemoryStream();

                    image.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Png);
                    image.Dispose();

					return memoryStream;
                }
			}

			return stream;
		}
	}
}
