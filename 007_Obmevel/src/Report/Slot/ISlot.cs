using System;
using System.Collections.Generic;

using Obmevel.Graphics;

namespace Obmevel.Report.Slot
{
    /// <summary>
    /// Defines table with cells containing content.
    /// </summary>
    public interface ISlot : IElement
    {
        /// <summary>
        /// Gets or sets Slot Width. Default value is {1.0f + Relative}.
        /// </summary>
        Width Width { get; set; }

        /// <summary>
        /// Gets or sets Slot Height. Default value is {Auto}.
        /// </summary>
        Height Height { get; set; }


        /// <summary>
        /// Gets or sets Slot Borders. Default value is None.
        /// </summary>
        Borders Borders { get; set; }


        /// <summary>
        /// Gets or sets Slot Spacings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }

        /// <summary>
        /// Gets or sets Slot Paddings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Paddings Paddings { get; set; }


        /// <summary>
        /// Gets or sets Slot Background. Default value is Transparent black.
        /// </summary>
        Background Background { get; set; }

        /// <summary>
        /// Gets or sets Slot Foreground. Default value is Opaque black.
        /// </summary>
        Foreground Foreground { get; set; }


        /// <summary>
        /// Gets or sets whether slot requires to be printed at one page.
        /// </summary>
        Boolean KeepSolid { get; set; }

        /// <summary>
        /// Gets or sets whether slot should be kept with next element on the same page.
        /// </summary>
        Boolean KeepWithNext { get; set; }


        /// <summary>
        /// Gets or sets whether slot cells heights should me stretched to page height on slot page break.
        /// </summary>
        Boolean StretchOnBreak { get; set; }

        /// <summary>
        /// Gets or sets minimum slot height when using vertical stretch on slot page break.
        /// </summary>
        float MinHeightOnBreak { get; set; }


        /// <summary>
        /// Adds element to slot.
        /// </summary>
        /// <returns>Added element.</returns>
        ICell AddCell();


        /// <summary>
        /// Clears all elements within slot.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes specified element from this slot.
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
        /// Measures slot with paddings and borders.
        /// </summary>
        /// <returns>Logical slot size.</returns>
        Size Measure();
    }
}
