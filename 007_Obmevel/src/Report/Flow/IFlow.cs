/*
 * Describes a flow container that holds a sequence of report elements and can measure itself.
 * Content is built with the Add methods, each returning the matching element interface so it can
 * be configured in turn. AddColumn returns this namespace's IColumn, and AddColumnBreak exists
 * only on flows, not on cells, list items or repeater templates. Text and Tree are aliases for
 * Obmevel.Report.Text and Obmevel.Report.Tree.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Grid;
using Obmevel.Report.List;
using Obmevel.Report.Repeater;
using Obmevel.Report.Slot;
using Text = Obmevel.Report.Text;
using Tree = Obmevel.Report.Tree;

namespace Obmevel.Report.Flow
{
    public interface IFlow : IElement
    {
        Width Width { get; set; }
        Height Height { get; set; }
        Spacings Spacings { get; set; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }

        IColumn AddColumn();
        Text.IText AddText();
        IImage AddImage();
        IImage AddImage(Obmevel.Graphics.Image image);
        IMetafile AddMetafile();
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile);
        IFrame AddFrame(string factoryId, string extensionId);
        IGroup AddGroup();

        IGrid AddGrid();

        ISlot AddSlot();

        IList AddList();

        Tree.ITree AddTree();

        IFlow AddFlow();

        ISite AddSite();

        ICanvas AddCanvas();

        IRepeater AddRepeater();

        IPageNumber AddPageNumber();
        IPageReference AddPageReference(string reference);
        IPageBreak AddPageBreak();
        IColumnBreak AddColumnBreak();
        IGap AddGap();

        void Clear();
        void Remove(IElement element);

        IElement Find(Predicate<IElement> match);
        /// <summary>
        /// Find, Select and Perform each have a Predicate overload on the element alone and a Func
        /// overload that also receives an int.
        /// </summary>
        IElement Find(Func<IElement, int, bool> match);
        List<IElement> Select(Predicate<IElement> match);
        List<IElement> Select(Func<IElement, int, bool> match);
        void Perform(Predicate<IElement> match, Action<IElement> action);
        void Perform(Func<IElement, int, bool> match, Action<IElement> action);

        Size Measure();
    }
}
