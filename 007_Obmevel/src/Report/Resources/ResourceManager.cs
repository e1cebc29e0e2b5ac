using System.IO;
using System.Collections;
using System.Drawing;
using System.Drawing.Text;
using Obmevel.Utils;

namespace Obmevel.Report.Resources
{
#region ResourceManager

/// <summary>
/// Представляет диспетчера ресурсов.
/// Represenst resource manager.
/// </summary>
public class ResourceManager : IResourceManager
{


#region Private fields

				/// <summary>
				/// Коллекция шрифтов.
				/// Collection of fonts.
				/// </summary>
				private IFontCollection _fonts;

				/// <summary>
				/// Коллекция изображений.
				/// Collection of images.
				/// </summary>
				private IImageCollection _images;

				/// <summary>
				/// Коллекция цветов.
				/// Collection of colors.
				/// </summary>
				private IColorCollection _colors;

    /// <summary>
    /// Name indexes start as null, so every Get method returns null until the matching Update
    /// method has run.
    /// </summary>
    private Hashtable _fontHash;
    private Hashtable _imageHash;
    private Hashtable _colorHash;
#endregion


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public ResourceManager()
				{
        // Each collection starts with a capacity of 10 and doubles when full.
        _fonts = new FontCollection();
        _images = new ImageCollection();
        _colors = new ColorCollection();
    }
#endregion


#region Public properties

				/// <summary>
				/// Коллекция шрифтов.
				/// Collection of fonts.
				/// </summary>
				public IFontCollection Fonts
    {
        get {
            return _fonts;
        }
    }

				/// <summary>
				/// Коллекция изображений.
				/// Collection of images.
				/// </summary>
				public IImageCollection Images
    {
        get {
            return _images;
        }
    }

				/// <summary>
				/// Коллекция цветов.
				/// Collection of colors.
				/// </summary>
				public IColorCollection Colors
    {
        get {
            return _colors;
        }
    }
#endregion


#region Public methods

				/// <summary>
				/// Добавление шрифта.
				/// Add font.
				/// </summary>
				public IFont AddFont()
    {
        // The new font has no name, so it is not reachable through GetFont until a name is set and
        // UpdateFonts runs.
        Font font = new Font();
        _fonts.Add(font);
        return font;
    }

				/// <summary>
				/// Добавление шрифта.
				/// Add font.
				/// </summary>
				/// <param name="fileName">Имя файла, содержащего шрифт. File name with font</param>
				/// <param name="name">Имя шрифта. Font name</param>
				/// <param name="style">Стиль шрифта. Font style</param>
				public IFont AddFont(string fileName, string name, FontStyle style)
    {
        Font font = new Font(fileName, name, style);
        // Adding a font does not index it; call UpdateFonts before looking it up by name.
        _fonts.Add(font);
        return font;
    }

				/// <summary>
				/// Добавление изображения.
				/// Add image.
				/// </summary>
				public IImage AddImage()
    {
        Image image = new Image();
        _images.Add(image);
        return image;
    }

				/// <summary>
				/// Добавление изображения.
				/// Add image.
				/// </summary>
				/// <param name="source">Имя файла, ресурса или идентификатор, использующийся для ссылки на отрисовку. File, resource name or identificator linked to painting</param>
				/// <param name="stream">Поток данных, содержащий изображение. Datastream containing image</param>
				/// <param name="value">Изображение. Image</param>
				public IImage AddImage(string source, Stream stream, System.Drawing.Image value)
    {
        Image image = new Image(source, stream, value);
        // Adding an image does not index it; call UpdateImages before GetImage.
        _images.Add(image);
        return image;
    }

				/// <summary>
				/// Добавление цвета.
				/// Add color.
				/// </summary>
				public IColor AddColor()
    {
        Color color = new Color();
        _colors.Add(color);
        return color;
    }

				/// <summary>
				/// Добавление цвета.
				/// Add color.
				/// </summary>
				/// <param name="name">Имя цвета. Color name</param>
				/// <param name="value">Значение цвета. Color value</param>
				public IColor AddColor(string name, System.Drawing.Color value)
    {
        Color color = new Color(name, value);
        // Adding a colour does not index it; call UpdateColors before GetColor.
        _colors.Add(color);
        return color;
    }

				/// <summary>
				/// Получение шрифта по имени.
				/// Get font by name.
				/// </summary>
				/// <param name="name">Имя шрифта. Font name</param>
				/// <returns>Шрифт или null. Font or null</returns>
				public IFont GetFont(string name)
    {
        // Hashtable rejects a null key, so a null name is answered with null up front.
        if (name == null) {
            return null;
        }
        // The lookup uses the index built by the last UpdateFonts, not the live collection.
        if (_fontHash != null) {
            return (IFont)(_fontHash[name]);
        }
        return null;
    }

				/// <summary>
				/// Получение изображения по имени.
				/// Get image by name.
				/// </summary>
				/// <param name="source">Имя файла, ресурса или идентификатор, использующийся для ссылки на отрисовку. File, resource name or identificator linked to painting</param>
				/// <returns>Изображение или null. Image or null</returns>
				public IImage GetImage(string source)
    {
        if (source == null) {
            return null;
        }
        if (_imageHash != null) {
            return (IImage)(_imageHash[source]);
        }
        return null;
    }

				/// <summary>
				/// Получение цвета по имени.
				/// Get color by name.
				/// </summary>
				/// <param name="name">Имя цвета. Color name</param>
				/// <returns>Цвет или null. Color or null</returns>
				public IColor GetColor(string name)
    {
        if (name == null) {
            return null;
        }
        if (_colorHash != null) {
            return (IColor)(_colorHash[name]);
        }
        return null;
    }

				/// <summary>
				/// Переиндексация шрифтов, при изменении свойств.
				/// Redindexing while changing font properties.
				/// </summary>
				public void UpdateFonts()
    {
        // The index is rebuilt from scratch, so fonts removed or renamed since the last update
        // disappear from it.
        _fontHash = new Hashtable(25);
        for (int i = 0, size = _fonts.Size; i < size; i++) {
            IFont font = _fonts[i];
            // Fonts without a name are skipped and can only be reached by index.
            if (font.Name != null) {
                if (!_fontHash.ContainsKey(font.Name)) {
                    _fontHash.Add(font.Name, font);
                }
                else {
                    // On duplicate names the later font in the collection wins.
                    _fontHash[font.Name] = font;
                }
            }
        }
    }

				/// <summary>
				/// Переиндексация изображений, при изменении свойств.
				/// Redindexing while changing image properties.
				/// </summary>
				public void UpdateImages()
    {
        // Rebuilt from scratch on each call, so the index reflects only the current collection.
        _imageHash = new Hashtable(25);
        for (int i = 0, size = _images.Size; i < size; i++) {
            IImage image = _images[i];
            // Images without a source are skipped, because a null key is not allowed.
            if (image.Source != null) {
                if (!_imageHash.ContainsKey(image.Source)) {
                    _imageHash.Add(image.Source, image);
                }
                else {
                    // On a duplicate source the later image in the collection wins.
                    _imageHash[image.Source] = image;
                }
            }
        }
    }

				/// <summary>
				/// Переиндексация цветов, при изменении свойств.
				/// Redindexing while changing color properties.
				/// </summary>
				public void UpdateColors()
    {
        // Rebuilt from scratch on each call, so stale names are dropped.
        _colorHash = new Hashtable(25);
        for (int i = 0, size = _colors.Size; i < size; i++) {
            IColor color = _colors[i];
            // Colours without a name are skipped, because a null key is not allowed.
            if (color.Name != null) {
                if (!_colorHash.ContainsKey(color.Name)) {
                    _colorHash.Add(color.Name, color);
                }
                else {
                    // On a duplicate name the later colour in the collection wins.
                    _colorHash[color.Name] = color;
                }
            }
        }
    }
#endregion
}
#endregion
}
