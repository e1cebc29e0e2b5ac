using System;
using System.Collections.Generic;

using Obmevel.Report.Data;
using Obmevel.Report.Shapes;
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
    /// Defines fixed content at the top of each page
    /// </summary>
    public interface IHeader : IElement
    {
        /// <summary>
        /// Place header at all pages
        /// </summary>
        Boolean Repeat { get; set; }


        /// <summary>
        /// Header height
        /// </summary>
        Height Height { get; set; }


        /// <summary>
        /// Defines absolutely positioned shapes
        /// </summary>
        IShapes Shapes { get; }


        /// <summary>
        /// Adds text at an absolute position within the header, measured from the header's top-left
        /// corner.
        /// </summary>
        IText AddText(float left, float top);
        /// <summary>
        /// The angle overload also rotates the added text; the two-argument form places it without
        /// rotation.
        /// </summary>
        IText AddText(float left, float top, float angle);

        /// <summary>
        /// Header image overloads without an Image argument add an empty element whose content is
        /// assigned later.
        /// </summary>
        IImage AddImage(float left, float top);
        IImage AddImage(float left, float top, float angle);
        /// <summary>
        /// Overloads taking an Image add the element with that source already set.
        /// </summary>
        IImage AddImage(Obmevel.Graphics.Image image, float left, float top);
        IImage AddImage(Obmevel.Graphics.Image image, float left, float top, float angle);

        /// <summary>
        /// Metafile overloads mirror the image overloads: without a Metafile the element starts
        /// empty.
        /// </summary>
        IMetafile AddMetafile(float left, float top);
        IMetafile AddMetafile(float left, float top, float angle);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top, float angle);

        /// <summary>
        /// The factory and extension identifiers together select the frame's content provider.
        /// </summary>
        IFrame AddFrame(String factoryId, String extensionId, float left, float top);
        IFrame AddFrame(String factoryId, String extensionId, float left, float top, float angle);


        /// <summary>
        /// Container elements placed this way hold their own children, positioned relative to the
        /// header.
        /// </summary>
        IGroup AddGroup(float left, float top);
        IGroup AddGroup(float left, float top, float angle);


        IGrid AddGrid(float left, float top);
        IGrid AddGrid(float left, float top, float angle);

        ISlot AddSlot(float left, float top);
        ISlot AddSlot(float left, float top, float angle);

        IList AddList(float left, float top);
        IList AddList(float left, float top, float angle);


        ITree AddTree(float left, float top);
        ITree AddTree(float left, float top, float angle);


        IFlow AddFlow(float left, float top);
        IFlow AddFlow(float left, float top, float angle);

        ISite AddSite(float left, float top);
        ISite AddSite(float left, float top, float angle);

        ICanvas AddCanvas(float left, float top);
        ICanvas AddCanvas(float left, float top, float angle);


        IRepeater AddRepeater(float left, float top);
        IRepeater AddRepeater(float left, float top, float angle);


        /// <summary>
        /// Page numbers placed in a repeated header show the number of each page they are printed
        /// on.
        /// </summary>
        IPageNumber AddPageNumber(float left, float top);
        IPageNumber AddPageNumber(float left, float top, float angle);

        /// <summary>
        /// The reference names a target element; the printed value is the page on which that target
        /// lands.
        /// </summary>
        IPageReference AddPageReference(String reference, float left, float top);
        IPageReference AddPageReference(String reference, float left, float top, float angle);


        /// <summary>
        /// Clears all elements within header.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes specified element from this header.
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
        /// The Func overloads also pass each element's zero-based position to the match.
        /// </summary>
        IElement Find(Func<IElement, int, bool> match);

        /// <summary>
        /// Retrieves all the elements that a match to the specified match.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the elements to search for.</param>
        /// <returns>A System.Collections.Generic.List containing all the elements that match wthe schema.</returns>
        List<IElement> Select(Predicate<IElement> match);
        /// <summary>
        /// Returns an empty list, not null, when nothing matches, as the List return type allows.
        /// </summary>
        List<IElement> Select(Func<IElement, int, bool> match);

        /// <summary>
        /// Performs the specified action on each element that matches the specified schema.
        /// </summary>
        /// <param name="match">The method that defines the conditions of the elements to search for.</param>
        /// <param name="action">The Action delegate to perform on the elements schemaed by match.</param>
        void Perform(Predicate<IElement> match, Action<IElement> action);
        /// <summary>
        /// The action runs only on elements for which the match returns true.
        /// </summary>
        void Perform(Func<IElement, int, bool> match, Action<IElement> action);
    }
}
