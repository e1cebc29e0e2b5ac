/*
 * Creates IRowTemplate instances; IRowTemplateSelector.SelectRowTemplate receives one of these
 * factories.
 */
namespace Obmevel.Report.Grid
{
    public interface IRowTemplateFactory
    {
        IRowTemplate CreateRowTemplate();
    }
}
