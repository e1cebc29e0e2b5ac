/*
 * Describes a repeater whose content is declared only through item templates. Unlike IList, it has
 * no AddItem, bullets or indent. It holds a DataBinding, a template selector, width, spacings,
 * interval, keep flags and a Measure method.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Data;

namespace Obmevel.Report.Repeater
{
    public interface IRepeater : IElement
    {
        DataBinding Binding { get; set; }
        /// <summary>
        /// This property is typed as the base ITemplateSelector. Repeater.IItemTemplateSelector is
        /// the variant that picks repeater item templates.
        /// </summary>
        ITemplateSelector TemplateSelector { get; set; }

        Width Width { get; set; }

        Spacings Spacings { get; set; }

        float Interval { get; set; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }

        IItemTemplate AddItemTemplate();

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
