/*
 * Describes a list that holds fixed items from AddItem and item templates from AddItemTemplate. It
 * also has a DataBinding, a template selector, bullets, indent, interval, width, spacings, keep
 * flags and a Measure method.
 */
using System;
using System.Collections.Generic;
using Obmevel.Graphics;
using Obmevel.Report.Data;

namespace Obmevel.Report.List
{
    public interface IList : IElement
    {
        DataBinding Binding { get; set; }
        /// <summary>
        /// This property is typed as the base ITemplateSelector. List.IItemTemplateSelector is the
        /// list-specific variant that returns an IItemTemplate.
        /// </summary>
        ITemplateSelector TemplateSelector { get; set; }

        Width Width { get; set; }

        Spacings Spacings { get; set; }

        Bullets Bullets { get; set; }

        float Indent { get; set; }
        float Interval { get; set; }

        bool KeepSolid { get; set; }
        bool KeepWithNext { get; set; }

        IItemTemplate AddItemTemplate();

        IItem AddItem();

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
