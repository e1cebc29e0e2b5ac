/*
 * Handed to a template selector during Repeater.Measure so the selector can create new templates
 * tied to this repeater's report, with the repeater as parent.
 */
namespace Obmevel.Report.Repeater {
    internal class ItemTemplateFactory : IItemTemplateFactory {
        #region 字段
        private Repeater _repeater;
        #endregion

        #region 构造
        public ItemTemplateFactory(Repeater repeater) {
            _repeater = repeater;
        }
        #endregion


        #region IItemTemplateFactory 成员

        public IItemTemplate CreateItemTemplate() {
            return new ItemTemplate(_repeater.Report, _repeater);
        }

        #endregion
    }
}
