/*
 * Describes a table built from columns, a header, a footer, row templates and rows, with a
 * DataBinding and a template selector. It also holds width, height, borders, spacings, paddings,
 * background and foreground. It has keep and break settings and a Measure method.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Data;

namespace Obmevel.Report.Grid
{
    public interface IGrid : IElement
    {
        DataBinding Binding { get; set; }
        /// <summary>
        /// This property is typed as the base ITemplateSelector. IRowTemplateSelector is the
        /// grid-specific variant that picks an IRowTemplate for each item.
        /// </summary>
        ITemplateSelector TemplateSelector { get; set; }

        Width Width { get; set; }

        Height Height { get; set; }

        Borders Borders { get; set; }

        Spacings Spacings { get; set; }

        Paddings Paddings { get; set; }

        Background Background { get; set; }

        Foreground Foreground { get; set; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }
        bool StretchOnBreak { get; set; }
        float MinHeightOnBreak { get; set; }

        IColumn AddColumn();

        /// <summary>
        /// These return Grid.IHeader and Grid.IFooter, which hold rows. They are not the Section
        /// types of the same names.
        /// </summary>
        IHeader AddHeader();
        IFooter AddFooter();

        IRowTemplate AddRowTemplate();

        IRow AddRow();

        void Clear();
        void Remove(IElement element);

        IElement Find(Predicate<IElement> match);
        IElement Find(Func<IElement, int, bool> match);
        List<IElement> Select(Predicate<IElement> match);
        List<IElement> Select(Func<IElement, int, bool> match);
        void Perform(Predicate<IElement> match, Action<IElement> action);
        void Perform(Func<IElement, int, bool> match, Action<IElement> action);

        Size Measure();
    }
}
