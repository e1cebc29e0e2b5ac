using System.IO;
using System.Drawing;
using Obmevel.Utils;

namespace Obmevel.Report.Resources
{
#region Image

/// <summary>
/// Определяет изображение.
/// Determines image.
/// </summary>
public class Image : IImage
{
				/// <summary>
				/// Key used by ResourceManager.UpdateImages; a null source keeps the image out of
				/// the name index.
				/// </summary>
				private string _source;
				/// <summary>
				/// A stream or decoded image can be supplied instead of, or alongside, the source
				/// name; this class only stores them.
				/// </summary>
				private Stream _stream;
				private System.Drawing.Image _value;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public Image() : this("", (Stream)null, (System.Drawing.Image)null)
				{
    }

				/// <summary>
				/// Конструктор.
				/// Constructor.
				/// </summary>
				public Image(string source, Stream stream, System.Drawing.Image value)
				{
								_source = source;
        _stream = stream;
        _value = value;
				}
#endregion


#region Public properties

				/// <summary>
				/// Определяет имя изображения, которое может быть файлом,
				/// имя ресурса или ссылкой на предопределенное в IResourceManager изображение.
				/// Decetmines name of image which can be file, resource or
				/// link to predefined image in IResourceManager.
				/// </summary>
				public string Source
    {
        get {
            return _source;
        }
        // A changed source is not found by GetImage until UpdateImages runs again.
        set {
            _source = value;
        }
    }

				/// <summary>
				/// Ссылка на предопределенный поток данных, содержащий изображение.
				/// Link to predifined datastream with image.
				/// </summary>
				public Stream Stream
    {
        get {
            return _stream;
        }
        set {
            _stream = value;
        }
    }

				/// <summary>
				/// Ссылка на предопределенное в IResourceManager изображение.
				/// Link to predefined image in IResourceManager.
				/// </summary>
				public System.Drawing.Image Value
    {
        get {
            return _value;
        }
        set {
            _value = value;
        }
    }
#endregion
}
#endregion
}
