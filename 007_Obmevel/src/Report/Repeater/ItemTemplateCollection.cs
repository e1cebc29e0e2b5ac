/*
 * A plain list of ItemTemplate objects that adds no behavior.
 */
namespace Obmevel.Report.Repeater {
    internal class ItemTemplateCollection : System.Collections.Generic.List<ItemTemplate> {
        public ItemTemplateCollection() {
        }
    }
}
