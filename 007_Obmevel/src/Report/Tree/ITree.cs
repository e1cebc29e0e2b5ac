using System;
using System.Collections.Generic;

using Obmevel.Graphics;
using Obmevel.Report.Grid;
using Obmevel.Report.Slot;
using Obmevel.Report.List;
using Obmevel.Report.Flow;
using Obmevel.Report.Text;
using Obmevel.Report.Repeater;

using Image = Obmevel.Graphics.Image;
using Metafile = Obmevel.Graphics.Metafile;

namespace Obmevel.Report.Tree
{
    /// <summary>
    /// Defines hierarchical list of nodes.
    /// </summary>
    public interface ITree : IElement
    {
        /// <summary>
        /// Gets or sets Tree Width. Default value is {1.0f + Relative}.
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// Gets or sets Tree Spasings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// Gets or sets Tree Lines. Default value is None.
        /// </summary>
        Lines Lines { get; set; }


        /// <summary>
        /// Gets or sets Tree indentation. Default value is 0.
        /// </summary>
        float Indent { get; set; }


        /// <summary>
        /// Gets or sets Tree interval between target materials. Default value is 0.
        /// </summary>
        float Interval { get; set; }


        /// <summary>
        /// Gets or sets whether tree requires to be printed at one page.
        /// </summary>
        Boolean KeepSolid { get; set; }

        /// <summary>
        /// Gets or sets whether tree should be kept with next element on the same page.
        /// </summary>
        Boolean KeepWithNext { get; set; }


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IText AddText();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IImage AddImage();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <param name="image">Source image.</param>
        /// <returns>Added element.</returns>
        IImage AddImage(Obmevel.Graphics.Image image);

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IMetafile AddMetafile();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <param name="metafile">Source vector image.</param>
        /// <returns>Added element.</returns>
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <param name="factoryId">Factory identifier.</param>
        /// <param name="extensionId">Extension identifier.</param>
        /// <returns>Added element.</returns>
        IFrame AddFrame(String factoryId, String extensionId);


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IGroup AddGroup();


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IGrid AddGrid();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        ISlot AddSlot();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IList AddList();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        ITree AddTree();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IFlow AddFlow();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        ISite AddSite();


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        ICanvas AddCanvas();


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IRepeater AddRepeater();


        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IPageNumber AddPageNumber();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <param name="reference">Reference name of target.</param>
        /// <returns>Added element.</returns>
        IPageReference AddPageReference(String reference);


        /// <summary>
        /// Adds empty element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IPageBreak AddPageBreak();

        /// <summary>
        /// Adds element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        INode AddNode();

        /// <summary>
        /// Adds empty element to tree.
        /// </summary>
        /// <returns>Added element.</returns>
        IGap AddGap();


        /// <summary>
        /// Clears all elements within tree.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes specified element from this tree.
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


        /// <summary>
        /// Measures tree with paddings and borders.
        /// </summary>
        /// <returns>Logical tree size.</returns>
        Size Measure();
    }
}
