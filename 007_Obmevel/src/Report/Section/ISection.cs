using System;
using System.Collections.Generic;

using Obmevel.Graphics;
using Obmevel.Report.Data;
using Obmevel.Report.Grid;
using Obmevel.Report.Slot;
using Obmevel.Report.List;
using Obmevel.Report.Flow;
using Obmevel.Report.Tree;
using Obmevel.Report.Text;
using Obmevel.Report.Repeater;

using Image = Obmevel.Graphics.Image;
using Metafile = Obmevel.Graphics.Metafile;

namespace Obmevel.Report.Section
{
    /// <summary>
    /// Logical unit of a report (page of material)
    /// </summary>
    public interface ISection
    {
        /// <summary>
        /// Gets or sets Section ID.
        /// </summary>
        String Id { get; set; }

        /// <summary>
        /// Gets or sets Section DataContext.
        /// </summary>
        IDataContext DataContext { get; set; }

        
        /// <summary>
        /// Gets or sets whether Section is mirrored.
        /// </summary>
        Boolean Flip { get; set; }


        /// <summary>
        /// Gets or sets Section PapeSize. Default value is Letter.
        /// </summary>
        PageSize Size { get; set; }

        /// <summary>
        /// Gets or sets Section Orientation. Default value is Portrait.
        /// </summary>
        Orientation Orientation { get; set; }

        /// <summary>
        /// Gets or sets Section Alignment. Default value is {Left, Top}.
        /// </summary>
        Alignment Alignment { get; set; }


        /// <summary>
        /// Gets or sets Section Borders. Default value is None.
        /// </summary>
        Borders Borders { get; set; }


        /// <summary>
        /// Gets or sets Section Spacings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// Gets or sets Section Paddings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Paddings Paddings { get; set; }


        /// <summary>
        /// Gets or sets Section Background. Default value is Transparent black.
        /// </summary>
        Background Background { get; set; }

        /// <summary>
        /// Gets or sets Section Foreground. Default value is Opaque black.
        /// </summary>
        Foreground Foreground { get; set; }


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IHeader AddHeader();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IFooter AddFooter();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IWatermark AddWatermark();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IDecoration AddDecoration();


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IText AddText();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IImage AddImage();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <returns>Added element.</returns>
        IImage AddImage(Obmevel.Graphics.Image image);

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IMetafile AddMetafile();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <returns>Added element.</returns>
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <param name="factoryId">Factory identifier.</param>
        /// <param name="extensionId">Extension identifier.</param>
        /// <returns>Added element.</returns>
        IFrame AddFrame(String factoryId, String extensionId);


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IGroup AddGroup();


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IGrid AddGrid();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        ISlot AddSlot();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IList AddList();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        ITree AddTree();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IFlow AddFlow();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        ISite AddSite();


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        ICanvas AddCanvas();


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IRepeater AddRepeater();


        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IPageNumber AddPageNumber();

        /// <summary>
        /// Adds element to section.
        /// </summary>
        /// <param name="reference">Reference name of target;</param>
        /// <returns>Added element.</returns>
        IPageReference AddPageReference(String reference);


        /// <summary>
        /// Adds empty element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IPageBreak AddPageBreak();

        /// <summary>
        /// Adds empty element to section.
        /// </summary>
        /// <returns>Added element.</returns>
        IGap AddGap();


        /// <summary>
        /// Clears all elements within section.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes specified element from this section.
        /// </summary>
        /// <param name="element">Element to remove.</param>
        void Remove(IElement element);


        /// <summary>
        /// Searches for an element.
        /// </summary>
        /// <param name="match">The method that checks whether an element is a match.</param>
        /// <returns>The first element that matches the conditions defined by the specified predicate or null.</returns>
        IElement Find(Predicate<IElement> match);
        /// <summary>
        /// This overload also passes each element's zero-based index to the match.
        /// </summary>
        IElement Find(Func<IElement, int, bool> match);

        /// <summary>
        /// Retrieves all the elements that a match to the specified match.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the elements to search for.</param>
        /// <returns>A System.Collections.Generic.List containing all the elements that match wthe schema.</returns>
        List<IElement> Select(Predicate<IElement> match);
        /// <summary>
        /// This overload also passes each element's zero-based index to the match.
        /// </summary>
        List<IElement> Select(Func<IElement, int, bool> match);


        /// <summary>
        /// Performs the specified action on each element that matches the specified schema.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the elements to search for.</param>
        /// <param name="action">The Action delegate to perform on the elements schemaed by match.</param>
        void Perform(Predicate<IElement> match, Action<IElement> action);
        /// <summary>
        /// This overload also passes each element's zero-based index; the action runs only on
        /// matches.
        /// </summary>
        void Perform(Func<IElement, int, bool> match, Action<IElement> action);
    }
}
