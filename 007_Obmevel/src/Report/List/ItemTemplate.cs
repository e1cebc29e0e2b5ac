/*
 * A list item used as a template. It keeps all of Item's content, layout and state handling, and
 * changes only the element type it reports and the interface under which visitors see it and its
 * children.
 */
namespace Obmevel.Report.List {
    using System;
    using System.Collections.Generic;
    using Obmevel.Graphics;
    using Obmevel.Report.Projection;

    internal class ItemTemplate : Item, IItemTemplate {

        public ItemTemplate(Report report, IElement parent)
            : base(report, parent) {
        }

        public override ElementType Type {
            get { return ElementType.ListItemTemplate; }
        }

        #region Element 成员
        public override void Process(IVisitor visitor) {
            visitor.Process((IItemTemplate)this);
            foreach (Element item in _content) {
                item.Process(visitor);
            }
            visitor.Exit((IItemTemplate)this);
        }
        #endregion
    }
}
