/*
 * Holds the settings for a list item's leading marker: a symbol type, a format template that
 * defaults to "{0}", and a text style. When the style given to the constructor or the Style setter
 * is null, the style falls back to Text.DefaultStyle. Layout code reads the stored style through
 * GetStyle, which returns the default as it is, unlike the public Style getter.
 */
namespace Obmevel.Report.List {
    using System;
    using Obmevel.Report.Text;

    /// <summary>
    /// 表示一个子弹项。
    /// </summary>
    public class Bullets {
        #region 字段
        private BulletType _type;
        private string _template;
        private Style _style;
        #endregion

        #region 构造
        /// <summary>
        /// 创建一个默认的子弹项
        /// </summary>
        public Bullets() : this(BulletType.Circle, "{0}", Text.DefaultStyle) { }

        /// <summary>
        /// 创建一个子弹项
        /// </summary>
        /// <param name="type">符号类型</param>
        /// <param name="style">文本样式</param>
        public Bullets(BulletType type, Style style)
            : this(type, "{0}", style) { }

        /// <summary>
        /// 创建一个子弹项
        /// </summary>
        /// <param name="type">符号类型</param>
        /// <param name="template">模板</param>
        /// <param name="style">文本样式</param>
        public Bullets(BulletType type, string template, Style style) {
            // The template is required. A null template throws here, and the Template setter
            // applies the same rule afterwards.
            if (template == null) {
                throw new ArgumentNullException("template");
            }

            if (style != null) {
                _style = style;
            }
            else {
                _style = Text.DefaultStyle;
            }

            _type = type;
            _template = template;
        }
        #endregion

        #region 属性
        /// <summary>
        /// 获取或设置初始符号类型。
        /// </summary>
        public BulletType Type {
            get {
                return _type;
            }
            set {
                _type = value;
            }
        }

        /// <summary>
        /// 获取或设置符号格式模固。
        /// </summary>
        public string Template {
            get {
                return _template;
            }
            set {
                if (value == null) {
                    throw new ArgumentNullException();
                }

                _template = value;
            }
        }

        public Style Style {
            get {
                // The getter swaps in a new Style when the field still equals the default
                // (compared with ==). Edits made through the returned object then change this
                // bullet's own style and not the shared default.
                if (_style == Text.DefaultStyle) {
                    _style = new Style();
                }

                return _style;
            }
            set {
                if (value != null) {
                    _style = value;
                }
                else {
                    _style = Text.DefaultStyle;
                }
            }
        }
        #endregion

        #region 内部使用
        internal Style GetStyle() {
            return _style;
        }
        #endregion
    }
}
