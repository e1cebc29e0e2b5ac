/*
 * Describes one list item, a container of report elements owned by an IList, with KeepSolid and
 * KeepWithNext flags. Its Add, Clear, Remove, Find, Select and Perform members are the same set as
 * a grid ICell, without the cell's alignment, border, padding, colour or span settings.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Grid;
using Obmevel.Report.Repeater;
using Obmevel.Report.Slot;
using Text = Obmevel.Report.Text;
using Tree = Obmevel.Report.Tree;

namespace Obmevel.Report.List
{
    public interface IItem : IElement
    {
        /// <summary>
        /// List returns the owning IList. It is get-only, so the owner cannot be reassigned through
        /// this interface.
        /// </summary>
        IList List { get; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }

        Text.IText AddText();
        IImage AddImage();
        IImage AddImage(Obmevel.Graphics.Image image);
        IMetafile AddMetafile();
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);
        IFrame AddFrame(string factoryId, string extensionId);
        IGroup AddGroup();

        IGrid AddGrid();

        ISlot AddSlot();

        /// <summary>
        /// Lists can nest, because an item's AddList returns another IList.
        /// </summary>
        IList AddList();

        Tree.ITree AddTree();

        /// <summary>
        /// Obmevel.Report.Flow is not imported here, so Flow.IFlow is resolved as a sibling of the
        /// enclosing Obmevel.Report.List namespace.
        /// </summary>
        Flow.IFlow AddFlow();

        ISite AddSite();

        ICanvas AddCanvas();

        IRepeater AddRepeater();

        IPageNumber AddPageNumber();
        IPageReference AddPageReference(string reference);
        IPageBreak AddPageBreak();
        IGap AddGap();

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
