/*
 * Describes a grid footer built from rows added with AddRow, with a Repeat flag and the usual
 * Clear, Remove, Find, Select and Perform members. It matches the grid IHeader member for member.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.Report.Grid
{
    public interface IFooter : IElement
    {
        IGrid Grid { get; }

        bool Repeat { get; set; }

        IRow AddRow();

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
