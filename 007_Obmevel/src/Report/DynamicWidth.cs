/*
 * Defines a Width subtype whose internal Type override always reports WidthType.Dynamic, nothing
 * else.
 */
using System;
using System.Web;

namespace Obmevel.Report {
    /// <summary>
    /// The dynamic width.
    /// </summary>
    public class DynamicWidth: Width {
        internal override WidthType Type {
            get {
                return WidthType.Dynamic;
            }
        }
    }
}
