/*
 * Picks a list IItemTemplate for a data item and its int index from the given templates and
 * factory.
 */
using System.Collections.Generic;
using Obmevel.Report.Data;

namespace Obmevel.Report.List
{
    public interface IItemTemplateSelector : ITemplateSelector
    {
        IItemTemplate SelectItemTemplate(object item, int index, List<IItemTemplate> templates, IItemTemplateFactory factory);
    }
}
