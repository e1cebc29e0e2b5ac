/*
 * Describes one grid row holding cells added with AddCell, with a Height, vertical spacings, and
 * KeepSolid and KeepWithNext flags. The row links up to its grid through Grid, and each ICell
 * links back to its row through Row.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
    public interface IRow : IElement
    {
        IGrid Grid { get; }

        Height Height { get; set; }

        /// <summary>
        /// Spacings here is VerticalSpacings, whereas grid and flow columns use HorizontalSpacings.
        /// </summary>
        VerticalSpacings Spacings { get; set; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }

        ICell AddCell();

        void Clear();
        void Remove(IElement element);

        IElement Find(Predicate<IElement> match);
        IElement Find(Func<IElement, int, bool> match);
        List<IElement> Select(Predicate<IElement> match);
        List<IElement> Select(Func<IElement, int, bool> match);
        void Perform(Predicate<IElement> match, Action<IElement> action);
        void Perform(Func<IElement, int, bool> match, Action<IElement> action);
    }
}
