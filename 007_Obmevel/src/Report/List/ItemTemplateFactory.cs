/*
 * Creates item templates for one list, each built with that list's report and the list as parent;
 * the factory keeps none of them.
 */
namespace Obmevel.Report.List {
    internal class ItemTemplateFactory : IItemTemplateFactory {
        #region 字段
        private List _list;
        #endregion

        #region 构造
        public ItemTemplateFactory(List list) {
            _list = list;
        }
        #endregion


        #region IItemTemplateFactory 成员

        public IItemTemplate CreateItemTemplate() {
            return new ItemTemplate(_list.Report, _list);
        }

        #endregion
    }
}
