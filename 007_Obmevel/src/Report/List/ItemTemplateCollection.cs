/*
 * A plain list of ItemTemplate objects with no added behavior.
 */
namespace Obmevel.Report.List {
    internal class ItemTemplateCollection : System.Collections.Generic.List<ItemTemplate> {
        public ItemTemplateCollection() {
        }
    } // END OF CLASS ItemTemplateCollection
}
