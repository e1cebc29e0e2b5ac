/*
 * Creates list IItemTemplate instances; List.IItemTemplateSelector.SelectItemTemplate receives one
 * of these factories.
 */
namespace Obmevel.Report.List
{
    public interface IItemTemplateFactory
    {
        IItemTemplate CreateItemTemplate();
    }
}
