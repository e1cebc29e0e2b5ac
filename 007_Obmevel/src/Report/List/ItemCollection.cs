/*
 * A plain list of Item objects that adds no behavior of its own.
 */
namespace Obmevel.Report.List {
    internal class ItemCollection : System.Collections.Generic.List<Item> {

        public ItemCollection() {
        }
    }
}
