/*
 * Creates repeater IItemTemplate instances; Repeater.IItemTemplateSelector receives one of these
 * factories.
 */
namespace Obmevel.Report.Repeater
{
    public interface IItemTemplateFactory
    {
        IItemTemplate CreateItemTemplate();
    }
}
