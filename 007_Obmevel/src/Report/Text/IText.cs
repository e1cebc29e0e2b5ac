using System;
using System.Collections.Generic;
using System.IO;

using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Text.Blocks;

namespace Obmevel.Report.Text
{
    /// <summary>
    /// Defines text which consists of blocks
    /// </summary>
    public interface IText : IElement
    {
        /// <summary>
        /// Gets or sets the Text data binding.
        /// </summary>
        DataBinding Binding { get; set; }


        /// <summary>
        /// Gets or sets Text Style. Default value is Serif 12 Black.
        /// </summary>
        Style Style { get; set; }

        /// <summary>
        /// Gets or sets Text Hyperlink.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
        

        /// <summary>
        /// Gets or sets Text Width. Default value is {0.0 + Absolute}.
        /// </summary>
        Width Width { get; set; }


        /// <summary>
        /// Gets or sets Text Spacings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }
        

        /// <summary>
        /// Gets or sets Text DropCap. Default value is None.
        /// </summary>
        DropCap DropCap { get; set; }


        /// <summary>
        /// Gets or sets Text horizonal Alignment. Default value is Left.
        /// For TextFlow.Vertical modes, supports only Left and Right.
        /// </summary>
        TextAlignment Alignment { get; set; }

        /// <summary>
        /// Gets or sets Text direction. Default value is LeftRightTopBottom.
        /// Should be set before actually text content.
        /// </summary>
        TextFlow Flow { get; set; }


        /// <summary>
        /// Gets or sets Text indentation. Default value is 0.
        /// </summary>
        float Indent { get; set; }


        /// <summary>
        /// Gets or sets Text line interval. Default value is 1.0.
        /// </summary>
        float Interval { get; set; }


        /// <summary>
        /// Gets or sets Text leader mode. Default value is None.
        /// </summary>
        Leader Leader { get; set; }


        /// <summary>
        /// Gets or sets whether text content requires to be printed at one page.
        /// </summary>
        Boolean KeepSolid { get; set; }

        /// <summary>
        /// Gets or sets whether text content should be kept with next element on the same page.
        /// </summary>
        Boolean KeepWithNext { get; set; }


        /// <summary>
        /// Adds empty element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IRun AddLineBreak();


        /// <summary>
        /// Adds escaped text to section.
        /// </summary>
        /// <param name="text">Text content.</param>
        /// <returns>Added element.</returns>
        IRun AddContent(String text);

        /// <summary>
        /// Adds escaped text to section.
        /// </summary>
        /// <param name="text">Text content.</param>
        /// <param name="style">Style override.</param>
        /// <returns>Added element.</returns>
        IRun AddContent(String text, Style style);

        /// <summary>
        /// Adds escaped text to section.
        /// </summary>
        /// <param name="text">Text content.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        IRun AddContent(String text, Hyperlink hyperlink);

        /// <summary>
        /// Adds escaped text to section.
        /// </summary>
        /// <param name="text">Text content.</param>
        /// <param name="style">Style override.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        IRun AddContent(String text, Style style, Hyperlink hyperlink);


        /// <summary>
        /// Adds text content from HTML freagment string.
        /// </summary>
        /// <param name="text">HTML fragnemnt.</param>
        void AddHTMLContent(String text);

        /// <summary>
        /// Adds text content from RTF stream.
        /// </summary>
        /// <param name="stream">Input text stream.</param>
        void AddRTFContent(Stream stream);


        /// <summary>
        /// Adds bindable text content to section.
        /// </summary>
        /// <param name="binding">Content data filter.</param>
        /// <returns>Added element.</returns>
        IBinder AddBinder(DataBinding binding);

        /// <summary>
        /// Adds bindable text content to section.
        /// </summary>
        /// <param name="binding">Content data filter.</param>
        /// <param name="style">Style override.</param>
        /// <returns>Added element.</returns>
        IBinder AddBinder(DataBinding binding, Style style);

        /// <summary>
        /// Adds bindable text content to section.
        /// </summary>
        /// <param name="binding">Content data filter.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        IBinder AddBinder(DataBinding binding, Hyperlink hyperlink);

        /// <summary>
        /// Adds bindable text content to section.
        /// </summary>
        /// <param name="binding">Content data filter.</param>
        /// <param name="style">Style override.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        IBinder AddBinder(DataBinding binding, Style style, Hyperlink hyperlink);


        /// <summary>
        /// Adds spacing block to text content.
        /// </summary>
        /// <param name="width">Width.</param>
        /// <param name="height">Height.</param>
        /// <returns>Added element.</returns>
        ISpacer AddSpacer(float width, float height);

        /// <summary>
        /// Adds spacing block to text content.
        /// </summary>
        /// <param name="width">Width.</param>
        /// <param name="height">Height.</param>
        /// <param name="style">Style override.</param>
        /// <returns>Added element.</returns>
        ISpacer AddSpacer(float width, float height, Style style);

        /// <summary>
        /// Adds spacing block to text content.
        /// </summary>
        /// <param name="width">Width.</param>
        /// <param name="height">Height.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        ISpacer AddSpacer(float width, float height, Hyperlink hyperlink);

        /// <summary>
        /// Adds spacing block to text content.
        /// </summary>
        /// <param name="width">Width.</param>
        /// <param name="height">Height.</param>
        /// <param name="style">Style override.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        ISpacer AddSpacer(float width, float height, Style style, Hyperlink hyperlink);


        /// <summary>
        /// Adds image content block to text content.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <returns>Added element.</returns>
        Blocks.IImage AddImage(Obmevel.Graphics.Image image);

        /// <summary>
        /// Adds image content block to text content.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        Blocks.IImage AddImage(Obmevel.Graphics.Image image, Hyperlink hyperlink);

        /// <summary>
        /// Adds image content block to text content.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <param name="width">Scaled width.</param>
        /// <param name="height">Scaled height.</param>
        /// <returns>Added element.</returns>
        Blocks.IImage AddImage(Obmevel.Graphics.Image image, float? width, float? height);

        /// <summary>
        /// Adds image content block to text content.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <param name="width">Scaled width.</param>
        /// <param name="height">Scaled height.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        Blocks.IImage AddImage(Obmevel.Graphics.Image image, float? width, float? height, Hyperlink hyperlink);


        /// <summary>
        /// Adds vector image content block to text content.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <returns>Added element.</returns>
        Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);

        /// <summary>
        /// Adds vector image content block to text content.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, Hyperlink hyperlink);

        /// <summary>
        /// Adds vector image content block to text content.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <param name="width">Scaled width.</param>
        /// <returns>Added element.</returns>
        Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float? width);

        /// <summary>
        /// Adds vector image content block to text content.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <param name="width">Scaled width.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        Blocks.IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float? width, Hyperlink hyperlink);


        /// <summary>
        /// Adds graph content block to text content.
        /// </summary>
        /// <param name="drawing">Drawing callback.</param>
        /// <param name="width">Resource width.</param>
        /// <param name="height">Resource height.</param>
        /// <returns>Added element.</returns>
        IPlot AddPlot(IDrawing drawing, float width, float height);

        /// <summary>
        /// Adds graph content block to text content.
        /// </summary>
        /// <param name="drawing">Drawing callback.</param>
        /// <param name="width">Resource width.</param>
        /// <param name="height">Resource height.</param>
        /// <param name="hyperlink">Hyperlink override.</param>
        /// <returns>Added element.</returns>
        IPlot AddPlot(IDrawing drawing, float width, float height, Hyperlink hyperlink);


        /// <summary>
        /// Adds text flow control block to text content for vertical text flow mode.
        /// </summary>
        /// <param name="control">Control code.</param>
        /// <returns>Added element.</returns>
        IFlowControl AddFlowControl(TextFlowControl control);


        /// <summary>
        /// Removes all content block elements.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes specified content block from this text.
        /// </summary>
        /// <param name="block">Content block to remove.</param>
        void Remove(IBlock block);

        /// <summary>
        /// Searches for the specified text content block.
        /// </summary>
        /// <param name="match">The method that checks whether an object is a match.</param>
        /// <returns>The first content block that matches the conditions defined by the specified predicate or null.</returns>
        IBlock Find(Predicate<IBlock> match);
        /// <summary>
        /// This overload also passes each block's zero-based index to the match.
        /// </summary>
        IBlock Find(Func<IBlock, int, bool> match);

        /// <summary>
        /// Retrieves all the text content blocks that a match to the specified match.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the elements to search for.</param>
        /// <returns>A System.Collections.Generic.List containing all the elements that match wthe schema.</returns>
        List<IBlock> Select(Predicate<IBlock> match);
        /// <summary>
        /// This overload also passes each block's zero-based index to the match.
        /// </summary>
        List<IBlock> Select(Func<IBlock, int, bool> match);

        /// <summary>
        /// Performs the specified action on each text content block that matches the specified schema.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the content blocks to search for.</param>
        /// <param name="action">The Action delegate to perform on the content blocks schemaed by match.</param>
        void Perform(Predicate<IBlock> match, Action<IBlock> action);
        /// <summary>
        /// This overload also passes each block's zero-based index; the action runs only on
        /// matches.
        /// </summary>
        void Perform(Func<IBlock, int, bool> match, Action<IBlock> action);


        /// <summary>
        /// Measures text with paddings and borders
        /// </summary>
        /// <returns>Logical text size.</returns>
        Size Measure();
    }
}
