/*
 * Builds report objects from markup read through the shared `_reader`: rich-text runs and their
 * inline items, images, metafiles, frames with packed extension data, groups, grids, grid columns
 * and grid headers. Each loader first reads its element's own attributes. Loaders that have
 * children then walk child nodes until an end tag whose name maps to code 1 in that loader's
 * symbol table, and they dispatch each known child element by its short code, often to another
 * loader or recursively to themselves. Visual settings are gathered in a PropertyCollection from
 * both attributes and child elements, and are only turned into objects and assigned after the
 * closing tag. Objects with load hooks get their Id before OnLoadStart and get OnLoadEnd last.
 * Drawings, merge codes and injectors are resolved through the report's Callback when one is set,
 * and otherwise through the matching delegate.
 */
namespace Obmevel.Report.IO
{
    using System;
    using System.IO;
    using System.Xml;
    using System.Drawing;

    using Obmevel.Utils;
    using Obmevel.Graphics;
    using Obmevel.Report.Grid;
    using Obmevel.Report.Data;
    using Obmevel.Utils.Inflater;
    using Obmevel.Report.Text;

    internal partial class Reader
    {
        /// <summary>
        /// Appends one text block, and everything nested in it, to text. The Content attribute, if
        /// not empty, becomes the first run. Child text and whitespace are gathered in a CharBuffer
        /// and flushed as a run before each known child element and once more at the end, so runs
        /// keep document order. Example: an element with Content "A" that holds text b, a binder
        /// child, then text c adds the runs A, b, the binder, then c. Every run from this block
        /// carries the block's Id.
        /// </summary>
        private void LoadTextBlock(IText text, Style style, Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            // LoadStyle receives the style inherited from the caller. Its result is what this
            // block's runs use and what nested children inherit. Only the local parameter is
            // reassigned, so the caller keeps its own style.
            style = this.LoadStyle(style);

            // Same for the hyperlink: nested children inherit this block's result, and the
            // caller's value is unchanged.
            hyperlink = this.LoadLink(hyperlink);

            string content = this.GetAttribute("Content", null);

            // Missing or empty Content adds nothing, so a block made only of children starts with
            // its first child.
            if (String.IsNullOrEmpty(content) == false)
                text.AddContent(content, style, hyperlink).Id = id;

            // Проверяем на закрывающий тэг
            if (_reader.IsEmptyElement)
                return;

            // Consecutive text and whitespace node values are joined here, so adjacent pieces
            // become one run instead of one run per node.
            CharBuffer buffer = new CharBuffer();

            // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
            bool cycle = true;

            // Nodes are read one at a time with _reader.Read(), so text and whitespace nodes reach
            // the switch. The loop ends on this block's own end tag, or at end of stream thanks to
            // the EOF check above.
            while (cycle)
            {
                // Если достигли конца потока, то выходим из цикла, чтобы не залочиться
                if (_reader.EOF)
                    break;

                _reader.Read();

                switch (_reader.NodeType)
                {
                    case XmlNodeType.Text:

                    // Whitespace is kept as text, so spaces between child elements survive into
                    // the runs when the reader reports them.
                    case XmlNodeType.Whitespace:

                        buffer.Add(_reader.Value);

                        break;

                    // Elements missing from _textBlockSymbols are neither loaded nor skipped over.
                    // Text inside them therefore still lands in the buffer as part of this block.
                    case XmlNodeType.Element:

                        if (_textBlockSymbols.ContainsKey(_reader.Name))
                        {
                            // Pending text is flushed before the child is loaded, so it comes
                            // before the child's items in text.
                            if (buffer.Count > 0)
                            {
                                text.AddContent(buffer.ToString(), style, hyperlink).Id = id;

                                buffer.Clear();
                            }

                            // Code 1 is the block's own tag. A nested block recurses with this
                            // block's style and hyperlink as its inherited values. The inner call
                            // consumes its own end tag, or returns at once for an empty element,
                            // so this loop does not stop there.
                            switch (_textBlockSymbols[_reader.Name])
                            {
                                case 1:

                                    this.LoadTextBlock(text, style, hyperlink);

                                break;

                                case 2:

                                    // Codes 2 and 3 load a data-bound item and a spacer, both with
                                    // the current style and hyperlink.
                                    this.LoadTextBinder(text, style, hyperlink);

                                break;

                                case 3:

                                    this.LoadTextSpacer(text, style, hyperlink);

                                break;

                                case 4:

                                    // Images, metafiles and plots take only the hyperlink; no
                                    // style is passed to them.
                                    this.LoadTextImage(text, hyperlink);

                                    break;

                                case 5:

                                    this.LoadTextMetafile(text, hyperlink);

                                    break;

                                case 6:

                                    this.LoadTextPlot(text, hyperlink);

                                break;

                                case 7:

                                    // Codes 7 to 13 each add one flow-control item. They differ
                                    // only in the TextFlowControl value and ignore style and
                                    // hyperlink.
                                    this.LoadTextFlowControl(text, TextFlowControl.LRM);

                                break;

                                case 8:

                                    this.LoadTextFlowControl(text, TextFlowControl.RLM);

                                break;

                                case 9:

                                    this.LoadTextFlowControl(text, TextFlowControl.LRE);

                                break;

                                case 10:

                                    this.LoadTextFlowControl(text, TextFlowControl.RLE);

                                break;

                                case 11:

                                    this.LoadTextFlowControl(text, TextFlowControl.PDF);

                                break;

                                case 12:

                                    this.LoadTextFlowControl(text, TextFlowControl.LRO);

                                break;

                                case 13:

                                    this.LoadTextFlowControl(text, TextFlowControl.RLO);

                                break;

                                case 14:

                                    // Codes 14 to 16 insert content that comes from outside the
                                    // markup at load time: a merge code, the current time, or an
                                    // injector.
                                    this.LoadTextMergeCode(text, style, hyperlink);

                                break;

                                case 15:

                                    this.LoadTextDateTime(text, style, hyperlink);

                                break;

                                case 16:

                                    this.LoadTextInjector(text, style, hyperlink);

                                break;
                            }
                        }

                    break;

                    // Only an end tag whose name maps to code 1 ends the loop. End tags of other
                    // children, known or not, are passed over.
                    case XmlNodeType.EndElement:

                        // Проверяем на совпадение текущего имени тэга и первоначального
                        if (_textBlockSymbols.ContainsKey(_reader.Name) && _textBlockSymbols[_reader.Name] == 1)
                            cycle = false;

                    break;
                }
            }

            // Flushes text after the last child element, such as the trailing c in the example
            // above. If the stream ended early, whatever was buffered is still added.
            if (buffer.Count > 0)
                text.AddContent(buffer.ToString(), style, hyperlink).Id = id;
        }

        /// <summary>
        /// Adds a data-bound item. Binding settings come from the Binding attribute split on ';',
        /// then from the three-argument LoadBinding overload, then from any child elements with
        /// code 2. All of them feed one PropertyCollection, and GetBinding builds the DataBinding
        /// only after the end tag.
        /// </summary>
        private void LoadTextBinder(IText text, Style style, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            style = this.LoadStyle(style);

            hyperlink = this.LoadLink(hyperlink);

            PropertyCollection properties = new PropertyCollection();

            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // If Next() returns false before the end tag, the method returns and no binder
                    // is added.
                    if (this.Next() == false)
                        return;

                    // Names absent from _textBinderSymbols are ignored, whatever their node type.
                    if (_textBinderSymbols.ContainsKey(_reader.Name))
                    {
                        // Code 1 is the binder's own tag and only matters as an end tag. Code 2 is
                        // a child binding element.
                        short symbol = _textBinderSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        // Child elements use an empty prefix, while the attribute
                                        // pass above used "Binding". Both write into the same
                                        // collection that GetBinding reads.
                                        this.LoadBinding("Binding", "", properties);

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            // When GetBinding returns null, the element adds nothing to text.
            if (binding != null)
                text.AddBinder(binding, style, hyperlink).Id = id;
        }

        /// <summary>
        /// Adds a spacer of fixed size from attributes alone. No child nodes are read here, so the
        /// calling loop goes on from the spacer's element.
        /// </summary>
        private void LoadTextSpacer(IText text, Style style, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            style = this.LoadStyle(style);

            hyperlink = this.LoadLink(hyperlink);

            // Width and Height fall back to 0 when absent, so a spacer with neither attribute has
            // zero size.
            float width = this.GetAttribute("Width", 0f);
            float height = this.GetAttribute("Height", 0f);

            text.AddSpacer(width, height, style, hyperlink).Id = id;
        }

        /// <summary>
        /// Adds an inline image resolved by GetImage from the Source attribute. Binding and
        /// Spacings are gathered from attributes and child elements into one PropertyCollection,
        /// and are applied after the end tag only when GetBinding and GetSpacings return something.
        /// </summary>
        private void LoadTextImage(IText text, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            hyperlink = this.LoadLink(hyperlink);

            // Получаем изображение
            Obmevel.Graphics.Image source = this.GetImage(this.GetAttribute("Source", null));

            // Width and Height stay null when their attribute is missing, so an absent size can be
            // told apart from an explicit 0.
            float? width = null;

            if (this.ContainsAttribute("Width"))
                width = this.GetAttribute("Width", 0f);

            float? height = null;

            if (this.ContainsAttribute("Height"))
                height = this.GetAttribute("Height", 0f);

            // Enum.Parse is case-sensitive here and throws ArgumentException for a name matching
            // no BaselineAlignment member. "Baseline" is used when the attribute is absent.
            BaselineAlignment alignment = (BaselineAlignment)Enum.Parse(typeof(BaselineAlignment),  this.GetAttribute("Alignment", "Baseline"));

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            // Spacings is split with Converter.Split's default separator, unlike Binding, which is
            // split on ';'.
            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // If the stream ends before the end tag, the method returns and the image is
                    // never added to text.
                    if (this.Next() == false)
                        return;

                    if (_textImageSymbols.ContainsKey(_reader.Name))
                    {
                        // Code 1 is the image's own tag. Codes 2 and 3 are child binding and
                        // spacings elements.
                        short symbol = _textImageSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadBinding("Binding", "", properties);

                                    break;

                                    case 3:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            // The image is created only once the whole element has been read. Binding and spacings
            // are then set only when built, so the new item keeps its own values otherwise.
            Obmevel.Report.Text.Blocks.IImage image = text.AddImage(source, width, height, hyperlink);

            image.Alignment = alignment;

            if (binding != null)
                image.Binding = binding;

            if (spacings != null)
                image.Spacings = spacings;

            // The Id is set last, after the other properties.
            image.Id = id;
        }

        /// <summary>
        /// Works like LoadTextImage for a metafile resolved by GetMetafile. Only Width is read,
        /// nullable in the same way, and AddMetafile gets no height.
        /// </summary>
        private void LoadTextMetafile(IText text, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            hyperlink = this.LoadLink(hyperlink);

            // Получаем метафайл
            Obmevel.Graphics.Metafile source = this.GetMetafile(this.GetAttribute("Source", null));

            float? width = null;

            if (this.ContainsAttribute("Width"))
                width = this.GetAttribute("Width", 0f);

            // Same Enum.Parse rule as for images: the name must match exactly, and "Baseline" is
            // the fallback.
            BaselineAlignment alignment = (BaselineAlignment)Enum.Parse(typeof(BaselineAlignment), this.GetAttribute("Alignment", "Baseline"));

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream returns without adding the metafile.
                    if (this.Next() == false)
                        return;

                    if (_textMetafileSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _textMetafileSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadBinding("Binding", "", properties);

                                    break;

                                    case 3:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            // The metafile is added after all children are read, with alignment always set and
            // binding and spacings only when built.
            Obmevel.Report.Text.Blocks.IMetafile metafile = text.AddMetafile(source, width, hyperlink);

            metafile.Alignment = alignment;

            if (binding != null)
                metafile.Binding = binding;

            if (spacings != null)
                metafile.Spacings = spacings;

            metafile.Id = id;
        }

        /// <summary>
        /// Adds an inline plot for a drawing looked up by the Drawing attribute. Only spacings are
        /// gathered from attributes and children; there is no binding.
        /// </summary>
        private void LoadTextPlot(IText text, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            string id = this.GetAttribute("Id", null);

            hyperlink = this.LoadLink(hyperlink);

            // Получаем чертеж
            IDrawing source = null;

            // The drawing is resolved through _report.Callback.OnDrawing when a callback is set;
            // OnDrawingDelegate is asked only when it is not. With no Drawing attribute or no
            // handler, source stays null.
            string drawingId = this.GetAttribute("Drawing", null);

            if (drawingId != null)
            {
                if (_report.Callback != null)
                    source = _report.Callback.OnDrawing(drawingId);
                else
                {
                    if (_report.Delegates.OnDrawingDelegate != null)
                        source = _report.Delegates.OnDrawingDelegate(drawingId);
                }
            }

            // Unlike images, the plot's Width and Height are plain floats that fall back to 0.
            float width = this.GetAttribute("Width", 0f);
            float height = this.GetAttribute("Height", 0f);

            BaselineAlignment alignment = (BaselineAlignment)Enum.Parse(typeof(BaselineAlignment), this.GetAttribute("Alignment", "Baseline"));

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    if (this.Next() == false)
                        return;

                    // Code 1 is the plot's own tag and code 2 a child spacings element; other
                    // names are ignored.
                    if (_textPlotSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _textPlotSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            Spacings spacings = this.GetSpacings("Spacings", properties);

            // Once the end tag is reached the plot is always added, even when source is null.
            Obmevel.Report.Text.Blocks.IPlot plot = text.AddPlot(source, width, height, hyperlink);

            plot.Alignment = alignment;

            if (spacings != null)
                plot.Spacings = spacings;

            plot.Id = id;
        }

        /// <summary>
        /// Reads only the Id attribute and no children. The TextFlowControl value comes from the
        /// code in the text block's symbol table.
        /// </summary>
        private void LoadTextFlowControl(IText text, TextFlowControl control)
        {
            text.AddFlowControl(control).Id = this.GetAttribute("Id", null);
        }

        /// <summary>
        /// The element's Id attribute is passed as the key to Callback.OnMergeCode, or to
        /// OnMergeCodeDelegate when no callback is set. The returned string is added as a run with
        /// the inherited style and hyperlink. With neither handler, nothing is added.
        /// </summary>
        private void LoadTextMergeCode(IText text, Style style, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            if (_report.Callback != null)
                text.AddContent(_report.Callback.OnMergeCode(this.GetAttribute("Id", null)), style, hyperlink);
            else
            {
                if (_report.Delegates.OnMergeCodeDelegate != null)
                    text.AddContent(_report.Delegates.OnMergeCodeDelegate(this.GetAttribute("Id", null)), style, hyperlink);
            }
        }

        /// <summary>
        /// Adds the local time at load time as a run, formatted with the Format attribute under the
        /// current culture. Without the attribute the format is null, which DateTime.ToString
        /// treats as the general "G" format. Example: Format "yyyy" yields the four-digit year.
        /// </summary>
        private void LoadTextDateTime(IText text, Style style, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            text.AddContent(DateTime.Now.ToString(this.GetAttribute("Format", null)), style, hyperlink);
        }

        /// <summary>
        /// Passes the Id attribute, with text, style and hyperlink, to Callback.OnInjector, or to
        /// OnTextInjectorDelegate when no callback is set. The handler can then add its own items
        /// at this point of the text. With neither handler, the element adds nothing.
        /// </summary>
        private void LoadTextInjector(IText text, Style style, Obmevel.Report.Text.Hyperlink hyperlink)
        {
            if (_report.Callback != null)
                _report.Callback.OnInjector(this.GetAttribute("Id", null), text, style, hyperlink);
            else
            {
                if (_report.Delegates.OnTextInjectorDelegate != null)
                    _report.Delegates.OnTextInjectorDelegate(this.GetAttribute("Id", null), text, style, hyperlink);
            }
        }

        /// <summary>
        /// Fills an image block the caller has already created; LoadGroup creates it from the
        /// Source attribute. Data context, sizes, binding, spacings and metadata are read between
        /// OnLoadStart and OnLoadEnd.
        /// </summary>
        private void LoadImage(IImage image)
        {
            // The Id is assigned before OnLoadStart so the start hook can see it.
            image.Id = this.GetAttribute("Id", null);

            this.OnLoadStart(image);

            // A data context is assigned only when LoadDataContext returns one; otherwise the
            // image keeps what it had.
            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                image.DataContext = dataContext;

            // Проверяем размеры
            image.Width = this.LoadWidth(null);
            image.Height = this.LoadHeight(null);

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            // Binding is collected from the ';'-split attribute, then from the "Binding" overload,
            // and later from child elements with code 2. Spacings follow the same pattern with
            // code 3.
            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // When Next() returns false the method returns at once, so binding and
                    // spacings are not applied and OnLoadEnd is not called.
                    if (this.Next() == false)
                        return;

                    if (_imageSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _imageSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadBinding("Binding", "", properties);

                                    break;

                                    case 3:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;

                                    case 4:

                                        // Each metadata element gets a fresh Metadata object,
                                        // which LoadMetadata fills for this image.
                                        this.LoadMetadata(image, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            // Устанавливаем визуализатор
            if (binding != null)
                image.Binding = binding;

            // Устанавливаем отступы
            if (spacings != null)
                image.Spacings = spacings;

            // OnLoadEnd runs only after all settings have been assigned.
            this.OnLoadEnd(image);
        }

        /// <summary>
        /// Works like LoadImage for a metafile block the caller created from its Source. Only the
        /// width is loaded; the height is not set here.
        /// </summary>
        private void LoadMetafile(IMetafile metafile)
        {
            metafile.Id = this.GetAttribute("Id", null);

            // The Id is set before OnLoadStart, as for images.
            this.OnLoadStart(metafile);

            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                metafile.DataContext = dataContext;

            // Проверяем размеры
            metafile.Width = this.LoadWidth(null);

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            // Binding and Spacings gather from attributes first and child elements later, into one
            // shared PropertyCollection.
            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream skips the remaining settings and OnLoadEnd.
                    if (this.Next() == false)
                        return;

                    if (_metafileSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _metafileSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadBinding("Binding", "", properties);

                                    break;

                                    case 3:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;

                                    case 4:

                                        // Code 4 loads metadata into a fresh Metadata object for
                                        // this metafile.
                                        this.LoadMetadata(metafile, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            // Устанавливаем визуализатор
            if (binding != null)
                metafile.Binding = binding;

            // Устанавливаем отступы
            if (spacings != null)
                metafile.Spacings = spacings;

            // OnLoadEnd follows the assignment of binding and spacings.
            this.OnLoadEnd(metafile);
        }

        /// <summary>
        /// Fills a frame that LoadGroup created from its FactoryId and ExtensionId. Besides sizes
        /// and spacings, a child with code 3 carries the frame's extension data, decoded by
        /// LoadExtensionData, and code 4 carries metadata. The Id is set before OnLoadStart, and
        /// OnLoadEnd runs last.
        /// </summary>
        private void LoadFrame(IFrame frame)
        {
            frame.Id = this.GetAttribute("Id", null);

            this.OnLoadStart(frame);

            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                frame.DataContext = dataContext;

            // Проверяем размеры
            frame.Width = this.LoadWidth(null);
            frame.Height = this.LoadHeight(null);

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            // Spacings is the only visual setting a frame reads, from the attribute and from child
            // elements with code 2.
            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    if (this.Next() == false)
                        return;

                    // Code 1 is the frame's own tag; other names are ignored.
                    if (_frameSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _frameSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;

                                    case 3:

                                        // frame.Extension receives the decoded payload. The Data
                                        // element's content and end tag are consumed inside this
                                        // call, not by the loop.
                                        this.LoadExtensionData(frame.Extension);

                                        // The read leaves the reader on the node after </Data>.
                                        // Where no whitespace is kept (after a text) that is
                                        // </Frame> itself, which Next() would step past.
                                        if (_reader.NodeType == XmlNodeType.EndElement && _reader.Name == "Frame")
                                            cycle = false;

                                    break;

                                    case 4:

                                        this.LoadMetadata(frame, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            Spacings spacings = this.GetSpacings("Spacings", properties);

            // Устанавливаем отступы
            if (spacings != null)
                frame.Spacings = spacings;

            this.OnLoadEnd(frame);
        }

        /// <summary>
        /// Reads the base64 content of the current element into memory, inflates it with
        /// _compressor and hands the result to extension.Load. An empty element returns before
        /// anything is read, so Load is not called and the extension keeps its state.
        /// </summary>
        private void LoadExtensionData(IExtension extension)
        {
            if (_reader.IsEmptyElement)
                return;

            MemoryStream ms = new MemoryStream();

            // The chunk buffer holds 100000 bytes, so 250000 decoded bytes need at least three
            // reads.
            byte[] buffer = new byte[100000];

            // ReadBase64 keeps returning chunks while the reader stays on the Data node. Once the
            // content is used up the reader moves on, its Name is no longer "Data", and the loop
            // ends. EOF stops the loop when the stream ends first.
            while (_reader.EOF == false && _reader.Name == "Data")
            {
                int count = _reader.ReadBase64(buffer, 0, buffer.Length);

                // A read that returns zero writes nothing.
                if (count > 0)
                    ms.Write(buffer, 0, count);
            }

            // The stream is rewound so Inflate reads the payload from its start, not from the end
            // left by the writes.
            ms.Position = 0;

            ms = _compressor.Inflate(ms);

            // The inflated stream is rewound as well, so extension.Load sees it from the first
            // byte.
            ms.Position = 0;

            extension.Load(ms);
        }

        /// <summary>
        /// Fills a group container and loads its children recursively through the group's Add
        /// methods, so children are added in markup order. Alignment, borders, spacings, paddings,
        /// background and foreground are gathered from attributes and child elements into one
        /// PropertyCollection. Each is applied after the end tag only when built.
        /// </summary>
        private void LoadGroup(IGroup group)
        {
            // The Id is set before OnLoadStart, as in the other loaders.
            group.Id = this.GetAttribute("Id", null);

            this.OnLoadStart(group);

            // The group's data context is replaced only when one is loaded.
            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                group.DataContext = dataContext;

            // Проверяем размеры
            group.Width = this.LoadWidth(null);
            group.Height = this.LoadHeight(null);

            // Параметры группы
            group.KeepSolid = this.GetAttribute("KeepSolid", group.KeepSolid);

            // Each layout flag passes the group's current value as the fallback, so a missing
            // attribute leaves that flag unchanged.
            group.KeepWithNext = this.GetAttribute("KeepWithNext", group.KeepWithNext);

            group.StretchOnBreak = this.GetAttribute("StretchOnBreak", group.StretchOnBreak);

            group.MinHeightOnBreak = this.GetAttribute("MinHeightOnBreak", group.MinHeightOnBreak);

            // Информация о визуализаторе контейнера
            PropertyCollection properties = new PropertyCollection();

            // Alignment, Spacings and Paddings attributes are split with the default separator,
            // while Borders, Background and Foreground are split on ';'.
            this.LoadAlignment("Alignment", properties, Converter.Split(this.GetAttribute("Alignment", null)));

            this.LoadAlignment("Alignment", "Alignment", properties);

            this.LoadBorders("Borders", properties, Converter.Split(this.GetAttribute("Borders", null), ';'));

            this.LoadBorders("Borders", "Borders", properties);

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            this.LoadPaddings("Paddings", properties, Converter.Split(this.GetAttribute("Paddings", null)));

            this.LoadPaddings("Paddings", "Paddings", properties);

            this.LoadBackground("Background", properties, Converter.Split(this.GetAttribute("Background", null), ';'));

            this.LoadBackground("Background", "Background", properties);

            this.LoadForeground("Foreground", properties, Converter.Split(this.GetAttribute("Foreground", null), ';'));

            this.LoadForeground("Foreground", "Foreground", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream returns before any visual setting is applied and before
                    // OnLoadEnd.
                    if (this.Next() == false)
                        return;

                    if (_groupSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _groupSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    // Code 1 is both a nested group's start tag and this group's
                                    // end tag. A nested group is loaded by a recursive call that
                                    // consumes its own end tag, so this loop stops only on its
                                    // own.
                                    case 1:

                                        this.LoadGroup(group.AddGroup());

                                    break;

                                    case 2:

                                        this.LoadAlignment("Alignment", "", properties);

                                    break;

                                    case 3:

                                        this.LoadBorders("Borders", "", properties);

                                    break;

                                    case 4:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;

                                    case 5:

                                        this.LoadPaddings("Paddings", "", properties);

                                    break;

                                    case 6:

                                        this.LoadBackground("Background", "", properties);

                                    break;

                                    case 7:

                                        // Text, grids, slots, lists, trees, flows, sites,
                                        // canvases, repeaters, page numbers, page breaks and gaps
                                        // are each created empty, then filled by their loader from
                                        // the child element.
                                        this.LoadText(group.AddText());

                                    break;

                                    case 8:

                                        // Source is read from the child element before LoadImage
                                        // runs, because AddImage needs the image up front.
                                        Obmevel.Graphics.Image image = this.GetImage(this.GetAttribute("Source", null));

                                        this.LoadImage(group.AddImage(image));

                                    break;

                                    case 9:

                                        this.LoadGrid(group.AddGrid());

                                    break;

                                    case 10:

                                        this.LoadSlot(group.AddSlot());

                                    break;

                                    case 11:

                                        this.LoadList(group.AddList());

                                    break;

                                    case 12:

                                        this.LoadTree(group.AddTree());

                                    break;

                                    case 13:

                                        this.LoadFlow(group.AddFlow());

                                    break;

                                    case 14:

                                        this.LoadSite(group.AddSite());

                                    break;

                                    case 15:

                                        this.LoadCanvas(group.AddCanvas());

                                    break;

                                    case 16:

                                        this.LoadRepeater(group.AddRepeater());

                                    break;

                                    case 17:

                                        this.LoadPageNumber(group.AddPageNumber());

                                    break;

                                    case 18:

                                        // AddPageReference needs the Reference attribute, so it is
                                        // read before the reference is loaded.
                                        IPageReference reference = group.AddPageReference(this.GetAttribute("Reference", null));

                                        this.LoadPageReference(reference);

                                    break;

                                    case 19:

                                        this.LoadPageBreak(group.AddPageBreak());

                                    break;

                                    case 20:

                                        // As with images, the metafile is resolved from Source
                                        // before the block is created and filled.
                                        Obmevel.Graphics.Metafile source = this.GetMetafile(this.GetAttribute("Source", null));

                                        this.LoadMetafile(group.AddMetafile(source));

                                    break;

                                    case 21:

                                        // FactoryId and ExtensionId are needed to create the
                                        // frame; LoadFrame then reads everything else from the
                                        // same element.
                                        this.LoadFrame(group.AddFrame(this.GetAttribute("FactoryId", null), this.GetAttribute("ExtensionId", null)));

                                    break;

                                    case 22:

                                        this.LoadGap(group.AddGap());

                                    break;

                                    case 23:

                                        // The injector receives the group so the handler can add
                                        // items itself. Callback takes precedence over
                                        // OnInjectorDelegate, and with neither handler nothing
                                        // happens.
                                        if (_report.Callback != null)
                                            _report.Callback.OnInjector(this.GetAttribute("Id", null), group);
                                        else
                                        {
                                            if (_report.Delegates.OnInjectorDelegate != null)
                                                _report.Delegates.OnInjectorDelegate(this.GetAttribute("Id", null), group);
                                        }

                                    break;

                                    case 24:

                                        this.LoadForeground("Foreground", "", properties);

                                    break;

                                    case 25:

                                        // Each metadata element gets a fresh Metadata object for
                                        // this group.
                                        this.LoadMetadata(group, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            Alignment alignment = this.GetAlignment("Alignment", properties);

            Borders borders = this.GetBorders("Borders", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            Paddings paddings = this.GetPaddings("Paddings", properties);

            Background background = this.GetBackground("Background", properties);

            Foreground foreground = this.GetForeground("Foreground", properties);

            // Only values that were built replace the group's own, so a group with no visual
            // markup keeps its defaults.
            if (alignment != null)
                group.Alignment = alignment;

            if (borders != null)
                group.Borders = borders;

            if (spacings != null)
                group.Spacings = spacings;

            if (paddings != null)
                group.Paddings = paddings;

            if (background != null)
                group.Background = background;

            if (foreground != null)
                group.Foreground = foreground;

            // OnLoadEnd runs after every child and setting is in place.
            this.OnLoadEnd(group);
        }

        /// <summary>
        /// Fills a grid the caller created. It follows the pattern of LoadGroup, but adds a
        /// template selector and a binding and has no alignment. Its children are columns, headers,
        /// footers, row templates, rows, injectors and metadata, each created through the grid's
        /// Add methods in markup order and filled by its own loader.
        /// </summary>
        private void LoadGrid(IGrid grid)
        {
            grid.Id = this.GetAttribute("Id", null);

            // The Id is set before OnLoadStart so the hook can use it.
            this.OnLoadStart(grid);

            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                grid.DataContext = dataContext;

            // The template selector is assigned only when LoadTemplateSelector returns one.
            ITemplateSelector templateSelector = this.LoadTemplateSelector();

            if (templateSelector != null)
                grid.TemplateSelector = templateSelector;

            // Проверяем размеры
            grid.Width = this.LoadWidth(null);
            grid.Height = this.LoadHeight(null);

            // Параметры группы
            grid.KeepSolid = this.GetAttribute("KeepSolid", grid.KeepSolid);

            // Like groups, the grid's flags keep their current values unless the attribute is
            // present.
            grid.KeepWithNext = this.GetAttribute("KeepWithNext", grid.KeepWithNext);

            grid.StretchOnBreak = this.GetAttribute("StretchOnBreak", grid.StretchOnBreak);

            grid.MinHeightOnBreak = this.GetAttribute("MinHeightOnBreak", grid.MinHeightOnBreak);

            // Информация о визуализаторе контейнера
            PropertyCollection properties = new PropertyCollection();

            // Binding is split on ';', and the same holds for Borders, Background and Foreground.
            // Spacings and Paddings use the default separator.
            this.LoadBinding("Binding", properties, Converter.Split(this.GetAttribute("Binding", null), ';'));

            this.LoadBinding("Binding", "Binding", properties);

            this.LoadBorders("Borders", properties, Converter.Split(this.GetAttribute("Borders", null), ';'));

            this.LoadBorders("Borders", "Borders", properties);

            this.LoadSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadSpacings("Spacings", "Spacings", properties);

            this.LoadPaddings("Paddings", properties, Converter.Split(this.GetAttribute("Paddings", null)));

            this.LoadPaddings("Paddings", "Paddings", properties);

            this.LoadBackground("Background", properties, Converter.Split(this.GetAttribute("Background", null), ';'));

            this.LoadBackground("Background", "Background", properties);

            this.LoadForeground("Foreground", properties, Converter.Split(this.GetAttribute("Foreground", null), ';'));

            this.LoadForeground("Foreground", "Foreground", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream returns before visual settings and OnLoadEnd are
                    // applied.
                    if (this.Next() == false)
                        return;

                    // Code 1 is the grid's own tag and matters only as an end tag.
                    if (_gridSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _gridSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadBinding("Binding", "", properties);

                                    break;

                                    case 3:

                                        this.LoadBorders("Borders", "", properties);

                                    break;

                                    case 4:

                                        this.LoadSpacings("Spacings", "", properties);

                                    break;

                                    case 5:

                                        this.LoadPaddings("Paddings", "", properties);

                                    break;

                                    case 6:

                                        this.LoadBackground("Background", "", properties);

                                    break;

                                    case 7:

                                        // Columns are loaded in markup order, each with its own
                                        // width and spacings.
                                        this.LoadGridColumn(grid.AddColumn());

                                    break;

                                    case 8:

                                        this.LoadGridHeader(grid.AddHeader());

                                    break;

                                    case 9:

                                        this.LoadGridFooter(grid.AddFooter());

                                    break;

                                    case 10:

                                        this.LoadGridRowTemplate(grid.AddRowTemplate());

                                    break;

                                    case 11:

                                        // Rows added straight to the grid, as well as rows inside
                                        // headers, are loaded by the same LoadGridRow.
                                        this.LoadGridRow(grid.AddRow());

                                    break;

                                    case 12:

                                        // Same injector rule as for groups, but the handler
                                        // receives the grid.
                                        if (_report.Callback != null)
                                            _report.Callback.OnInjector(this.GetAttribute("Id", null), grid);
                                        else
                                        {
                                            if (_report.Delegates.OnInjectorDelegate != null)
                                                _report.Delegates.OnInjectorDelegate(this.GetAttribute("Id", null), grid);
                                        }

                                    break;

                                    case 13:

                                        this.LoadForeground("Foreground", "", properties);

                                    break;

                                    case 14:

                                        // Each metadata element gets a fresh Metadata object for
                                        // this grid.
                                        this.LoadMetadata(grid, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            DataBinding binding = this.GetBinding("Binding", properties);

            Borders borders = this.GetBorders("Borders", properties);

            Spacings spacings = this.GetSpacings("Spacings", properties);

            Paddings paddings = this.GetPaddings("Paddings", properties);

            Background background = this.GetBackground("Background", properties);

            Foreground foreground = this.GetForeground("Foreground", properties);

            // Устанавливаем визуализатор
            if (binding != null)
                grid.Binding = binding;

            // Each visual value replaces the grid's own only when it was built from the markup.
            if (borders != null)
                grid.Borders = borders;

            if (spacings != null)
                grid.Spacings = spacings;

            if (paddings != null)
                grid.Paddings = paddings;

            if (background != null)
                grid.Background = background;

            if (foreground != null)
                grid.Foreground = foreground;

            // OnLoadEnd runs once all children and settings are loaded.
            this.OnLoadEnd(grid);
        }

        /// <summary>
        /// Fills a grid column. Its only settings are a data context, a width, horizontal spacings
        /// and metadata. Spacings use the horizontal variants of the load and get methods, from the
        /// attribute and from child elements with code 2.
        /// </summary>
        private void LoadGridColumn(IColumn column)
        {
            // The Id is set before OnLoadStart so the hook can see it.
            column.Id = this.GetAttribute("Id", null);

            this.OnLoadStart(column);

            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                column.DataContext = dataContext;

            // Проверяем размеры
            column.Width = this.LoadWidth(null);

            // Информация о визуализаторе
            PropertyCollection properties = new PropertyCollection();

            this.LoadHorizontalSpacings("Spacings", properties, Converter.Split(this.GetAttribute("Spacings", null)));

            this.LoadHorizontalSpacings("Spacings", "Spacings", properties);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream skips the spacings and OnLoadEnd.
                    if (this.Next() == false)
                        return;

                    // Code 1 is the column's own tag; other names are ignored.
                    if (_gridColumnSymbols.ContainsKey(_reader.Name))
                    {
                        short symbol = _gridColumnSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadHorizontalSpacings("Spacings", "", properties);

                                    break;

                                    case 3:

                                        this.LoadMetadata(column, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // Конструируем
            HorizontalSpacings spacings = this.GetHorizontalSpacings("Spacings", properties);

            // Устанавливаем отступы
            if (spacings != null)
                column.Spacings = spacings;

            // OnLoadEnd follows the spacings assignment.
            this.OnLoadEnd(column);
        }

        /// <summary>
        /// Fills a grid header with rows, loaded through LoadGridRow in markup order, and with
        /// metadata. It reads no visual settings.
        /// </summary>
        private void LoadGridHeader(IHeader header)
        {
            header.Id = this.GetAttribute("Id", null);

            this.OnLoadStart(header);

            IDataContext dataContext = this.LoadDataContext();

            if (dataContext != null)
                header.DataContext = dataContext;

            // Repeat passes the header's current value as the fallback, so it keeps that value
            // when the attribute is missing.
            header.Repeat = this.GetAttribute("Repeat", header.Repeat);

            if (_reader.IsEmptyElement == false)
            {
                // Читаем в цикле до тех пор, пока не доберемся до закрывающего тэга
                bool cycle = true;

                while (cycle)
                {
                    // Early end of stream returns without calling OnLoadEnd.
                    if (this.Next() == false)
                        return;

                    if (_gridHeaderSymbols.ContainsKey(_reader.Name))
                    {
                        // Code 1 is the header's own tag, code 2 a row, and code 3 metadata.
                        short symbol = _gridHeaderSymbols[_reader.Name];

                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:

                                switch (symbol)
                                {
                                    case 2:

                                        this.LoadGridRow(header.AddRow());

                                    break;

                                    case 3:

                                        this.LoadMetadata(header, new Metadata());

                                    break;
                                }

                            break;

                            case XmlNodeType.EndElement:

                                switch (symbol)
                                {
                                    case 1:

                                        cycle = false;

                                    break;
                                }

                            break;
                        }
                    }
                }
            }

            // OnLoadEnd runs after all rows and metadata have been loaded.
            this.OnLoadEnd(header);
        }
    }
}
