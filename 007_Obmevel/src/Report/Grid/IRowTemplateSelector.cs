/*
 * Chooses an IRowTemplate for a data item and its int index, given the existing templates and a
 * factory.
 */
using System.Collections.Generic;
using Obmevel.Report.Data;

namespace Obmevel.Report.Grid
{
    public interface IRowTemplateSelector : ITemplateSelector
    {
        IRowTemplate SelectRowTemplate(object item, int index, List<IRowTemplate> templates, IRowTemplateFactory factory);
    }
}
