/*
 * Describes a section decoration that places report elements at given coordinates rather than in
 * sequence. Every Add method takes left and top as floats, and each element kind has a second
 * overload that also takes a float angle. Images and metafiles also have overloads that take an
 * existing Obmevel.Graphics object. The decoration also exposes an IShapes collection, a Repeat
 * flag and the shared Clear, Remove, Find, Select and Perform members. GridTypes and ListTypes
 * alias Obmevel.Report.Grid and Obmevel.Report.List.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using GridTypes = Obmevel.Report.Grid;
using ListTypes = Obmevel.Report.List;
using Text=Obmevel.Report.Text;
using Tree=Obmevel.Report.Tree;

namespace Obmevel.Report.Section
{
    public interface IDecoration : IElement
    {
        bool Repeat { get; set; }

        IShapes Shapes { get; }

        /// <summary>
        /// Coordinates apply only at this level. The three-argument form adds the angle, and
        /// elements are otherwise placed at left and top.
        /// </summary>
        Text.IText AddText(float left, float top);
        Text.IText AddText(float left, float top, float angle);
        IImage AddImage(float left, float top);
        IImage AddImage(float left, float top, float angle);
        IImage AddImage(Obmevel.Graphics.Image image, float left, float top);
        IImage AddImage(Obmevel.Graphics.Image image, float left, float top, float angle);
        IMetafile AddMetafile(float left, float top);
        IMetafile AddMetafile(float left, float top, float angle);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top);
        IMetafile AddMetafile(Obmevel.Graphics.Metafile metafile, float left, float top, float angle);
        IFrame AddFrame(string factoryId, string extensionId, float left, float top);
        IFrame AddFrame(string factoryId, string extensionId, float left, float top, float angle);
        IGroup AddGroup(float left, float top);
        IGroup AddGroup(float left, float top, float angle);

        /// <summary>
        /// Containers such as grids, slots, lists, trees and flows are placed by coordinates.
        /// Inside them, content is added through their own Add methods, which take no positions.
        /// </summary>
        GridTypes.IGrid AddGrid(float left, float top);
        GridTypes.IGrid AddGrid(float left, float top, float angle);

        Slot.ISlot AddSlot(float left, float top);
        Slot.ISlot AddSlot(float left, float top, float angle);

        ListTypes.IList AddList(float left, float top);
        ListTypes.IList AddList(float left, float top, float angle);

        Tree.ITree AddTree(float left, float top);
        Tree.ITree AddTree(float left, float top, float angle);

        Flow.IFlow AddFlow(float left, float top);
        Flow.IFlow AddFlow(float left, float top, float angle);

        ISite AddSite(float left, float top);
        ISite AddSite(float left, float top, float angle);

        ICanvas AddCanvas(float left, float top);
        ICanvas AddCanvas(float left, float top, float angle);

        Repeater.IRepeater AddRepeater(float left, float top);
        Repeater.IRepeater AddRepeater(float left, float top, float angle);

        /// <summary>
        /// Only page numbers and page references can be placed here; unlike the flow-style
        /// containers, this interface has no page-break or gap method.
        /// </summary>
        IPageNumber AddPageNumber(float left, float top);
        IPageNumber AddPageNumber(float left, float top, float angle);
        IPageReference AddPageReference(string reference, float left, float top);
        IPageReference AddPageReference(string reference, float left, float top, float angle);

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
