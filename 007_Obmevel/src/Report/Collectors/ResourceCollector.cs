using System;
using System.Collections.Generic;

using Obmevel.Graphics;

using Obmevel.Report.Text;

namespace Obmevel.Report.Collectors
{
    /// <summary>
    /// Сбор ресурсов (шрифты, изображения)
    /// </summary>
    internal class ResourceCollector : Visitor
    {
        /// <summary>
        /// Собранные ресурсы
        /// </summary>
		private ResourceCollection _resources;

        /// <summary>
        /// Набор шрифтов
        /// </summary>
        private Dictionary<Graphics.Font.ShortHashKey, Resource> _fonts;
        /// <summary>
        /// Набор изображений
        /// </summary>
        private Dictionary<Graphics.Image, Resource> _images;
        /// <summary>
        /// Набор метафайлов
        /// </summary>
        private Dictionary<Graphics.Metafile, Resource> _metafiles;

        /// <summary>
        /// Конструктор
        /// </summary>
        public ResourceCollector()
        {
            // Each kind of resource keeps its own map, so the numbers given to fonts, images and
            // metafiles each start at 1 on their own; a font and an image can both be number 1.
            _resources = new ResourceCollection();

            _fonts = new Dictionary<Graphics.Font.ShortHashKey, Resource>(25);
            _images = new Dictionary<Graphics.Image, Resource>(25);
            _metafiles = new Dictionary<Graphics.Metafile, Resource>(25);
        }

        /// <summary>
        /// Собранные ресурсы
        /// </summary>
        public ResourceCollection Resources
        {
            get
            {
                return _resources;
            }
        }

        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="report">Объект для обработки</param>
        public override void Process(Report report)
        {
            // Шрифты
            foreach (Graphics.Font font in report.Fonts)
                AddFont(font);
            // Изображения
            foreach (Graphics.Image image in report.Images)
                AddImage(image);
            // Кисти
            foreach (Graphics.Brush brush in report.Brushes)
                ProcessBrush(brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="section">Объект для обработки</param>
        public override void Process(Obmevel.Report.Section.Section section)
        {
            // Страницы.
            if (section.PageNumbering != null)
                ProcessStyle(section.PageNumbering.Style);
            // Строки.
            if (section.LineNumbering != null)
                ProcessStyle(section.LineNumbering.Style);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="text">Объект для обработки</param>
        public override void Process(Obmevel.Report.Text.Text text)
        {
            // The text's own style comes first, so atoms that reuse that same object are skipped.
            Obmevel.Report.Text.Style style = text.Style;
            ProcessStyle(style);
            // Строки.
            if (text.LineNumbering != null)
                ProcessStyle(text.LineNumbering.Style);
            // Первая буква.
            if (text.FirstLetter != null)
                ProcessStyle(text.FirstLetter.Style);
            foreach (Obmevel.Report.Text.Atoms.Atom atom in text.Atoms)
            {
                // An atom is looked at only when its style object differs from the last one
                // handled, so a run of atoms that share one style is processed once. Style objects
                // that are equal but separate are each processed, and AddFont and AddImage drop
                // the repeats.
                if (!Object.ReferenceEquals(style, atom.Style))
                {
                    style = atom.Style;
                    ProcessStyle(style);
                }
            }
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="image">Объект для обработки</param>
        public override void Process(Image image)
        {
            AddImage(image.Value);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="image">Объект для обработки</param>
        public override void Process(RtfAsImage image)
        {
            AddImage(image.Value);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="metafile">Объект для обработки</param>
        public override void Process(Metafile metafile)
        {
            AddMetafile(metafile.Value);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="list">Объект для обработки</param>
        public override void Process(Obmevel.Report.List.List list)
		{
            // Only the bullet style is gathered here; the list's items are reached by the rest of
            // the walk.
            ProcessStyle(list.Bullets.Style);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="text">Объект для обработки</param>
        public override void Process(Obmevel.Report.QuickText.QuickText text)
        {
            AddFont(text.Font);
            ProcessBrush(text.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="list">Объект для обработки</param>
        public override void Process(Obmevel.Report.QuickList.QuickList list)
        {
            AddFont(list.Font);
            ProcessBrush(list.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="cell">Объект для обработки</param>
        public override void Process(Obmevel.Report.QuickTable.TextCell cell)
        {
            AddFont(cell.Font);
            ProcessBrush(cell.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="cell">Объект для обработки</param>
        public override void Process(Obmevel.Report.QuickTable.ImageCell cell)
        {
            AddImage(cell.Image);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="label">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Label label)
        {
            AddFont(label.Font);
            ProcessBrush(label.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="polygon">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Polygon polygon)
        {
            ProcessBrush(polygon.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="rectangle">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Rectangle rectangle)
        {
            ProcessBrush(rectangle.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="ellipse">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Ellipse ellipse)
        {
            ProcessBrush(ellipse.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="pie">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Pie pie)
        {
            ProcessBrush(pie.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="path">Объект для обработки</param>
        public override void Process(Obmevel.Report.Shapes.Path path)
        {
            ProcessBrush(path.Brush);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="toc">Объект для обработки</param>
        public override void Process(Obmevel.Report.TOC.TOC toc)
        {
            foreach (Obmevel.Report.TOC.Level level in toc.Levels)
                ProcessStyle(level.Style);
        }
        /// <summary>
        /// Обработка указанного объекта
        /// </summary>
        /// <param name="index">Объект для обработки</param>
        public override void Process(Obmevel.Report.Index.Index index)
        {
            // The alphabet style is handled along with the style of every level.
            ProcessStyle(index.Alphabet.Style);
            foreach (Obmevel.Report.Index.Level level in index.Levels)
                ProcessStyle(level.Style);
        }

        /// <summary>
        /// Обработка указанного стиля текста
        /// </summary>
        /// <param name="style">Стиль текста</param>
        private void ProcessStyle(Obmevel.Report.Text.Style style)
        {
            AddFont(style.Font);
            ProcessBrush(style.Brush);
            // The highlight goes through the same brush check, so a texture highlight also brings
            // its image in.
            ProcessBrush(style.Highlight);
        }
        /// <summary>
        /// Обработка указанной кисти
        /// </summary>
        /// <param name="brush">Кисть</param>
        private void ProcessBrush(Obmevel.Graphics.Brush brush)
        {
            // Text styles and shapes may have no brush; a missing brush adds nothing.
            if (brush == null)
                return;

            // Only the two texture kinds refer to a picture; every other brush type adds nothing.
            switch (brush.Type)
            {
                case Obmevel.Graphics.BrushType.Texture:
                    AddImage(((Obmevel.Graphics.TextureBrush)brush).Image);
                    break;
                case Obmevel.Graphics.BrushType.TextureDirect:
                    AddImage(((Obmevel.Graphics.TextureDirectBrush)brush).Image);
                    break;
            }
        }

        /// <summary>
        /// Добавление шрифта к общей коллекции ресурсов
        /// </summary>
        /// <param name="font">Шрифт</param>
        private void AddFont(Obmevel.Graphics.Font font)
        {
            if (font == null)
                return;

            // A font that is not marked for embedding is never added, so GetResource returns null
            // for it later.
            if (font.Preferences.Embed)
            {
                // Fonts are keyed by name and style only, so two font objects that share both
                // become one embedded resource, and only the first one met is streamed.
                Graphics.Font.ShortHashKey key = new Graphics.Font.ShortHashKey(font.Name, font.Style);
                if (!_fonts.ContainsKey(key))
                {
                    // The number is the count of fonts before this one plus one, so fonts are
                    // numbered 1, 2, 3 in the order they are first met; the first font gets 1.
                    Resource resource = new Resource(ResourceType.Font, _fonts.Count + 1, font.ToStream());
                    _resources.Add(resource);
                    _fonts.Add(key, resource);
                }
            }
        }
        /// <summary>
        /// Добавление изображения к общей коллекции ресурсов
        /// </summary>
        /// <param name="image">Изображение</param>
        private void AddImage(Graphics.Image image)
        {
            if (image == null)
                return;

            if (image.Preferences.Embed)
            {
                if (!_images.ContainsKey(image))
                {
                    // Images are keyed by the image object itself, so the same picture reached
                    // through a style, a brush and a cell is embedded only once.
                    Resource resource = new Resource(ResourceType.Image, _images.Count + 1, image.ToStream());
                    _resources.Add(resource);
                    _images.Add(image, resource);
                }
            }
        }
        /// <summary>
        /// Добавление rtf-изображения к общей коллекции ресурсов
        /// </summary>
        /// <param name="image">Изображение</param>
        private void AddImage(RtfAsImage image)
        {
            if (image == null)
                return;

            // The null check covers only the wrapper; a wrapper whose Value is null would fail
            // here.
            if (image.Value.Preferences.Embed)
            {
                // An RTF picture is stored under its Value, so it shares the image map and
                // numbering with plain images.
                if (!_images.ContainsKey(image.Value))
                {
                    Resource resource = new Resource(ResourceType.Image, _images.Count + 1, image.Value.ToStream());
                    _resources.Add(resource);
                    _images.Add(image.Value, resource);
                }
            }
        }
        /// <summary>
        /// Добавление метафайла к общей коллекции ресурсов
        /// </summary>
        /// <param name="metafile">Метафайл</param>
        private void AddMetafile(Obmevel.Graphics.Metafile metafile)
        {
            if (metafile == null)
                return;

            if (metafile.Preferences.Embed)
            {
                if (!_metafiles.ContainsKey(metafile))
                {
                    // Metafiles are numbered in their own sequence, starting at 1.
                    Resource resource = new Resource(ResourceType.Metafile, _metafiles.Count + 1, metafile.ToStream());
                    _resources.Add(resource);
                    _metafiles.Add(metafile, resource);
                }
            }
        }

        /// <summary>
        /// Получение ресурса шрифта
        /// </summary>
        /// <param name="font">Шрифт</param>
        /// <returns>Ресурс шрифта</returns>
        public Resource GetResource(Obmevel.Graphics.Font font)
        {
            // A null font, or one that was not embedded, returns null, so callers must expect no
            // resource.
            if (font == null)
                return null;

            // The lookup builds the same name-and-style key as AddFont, so any font object with
            // that name and style finds the shared resource.
            Graphics.Font.ShortHashKey key = new Graphics.Font.ShortHashKey(font.Name, font.Style);
            if (_fonts.ContainsKey(key))
                return _fonts[key];
            else
                return null;
        }
        /// <summary>
        /// Получение ресурса изображения
        /// </summary>
        /// <param name="image">Изображение</param>
        /// <returns>Ресурс изображения</returns>
        public Resource GetResource(Obmevel.Graphics.Image image)
        {
            if (image == null)
                return null;

            if (_images.ContainsKey(image))
                return _images[image];
            else
                return null;
        }
        /// <summary>
        /// Получение ресурса метафайла
        /// </summary>
        /// <param name="metafile">Метафайл</param>
        /// <returns>Ресурс метафайла</returns>
        public Resource GetResource(Obmevel.Graphics.Metafile metafile)
        {
            if (metafile == null)
                return null;

            if (_metafiles.ContainsKey(metafile))
                return _metafiles[metafile];
            else
                return null;
        }
    }
}
