/*
 * Defines a Height subtype whose internal Type override always reports HeightType.Dynamic, its
 * only behaviour.
 */
using System;
using System.Web;

namespace Obmevel.Report {
    /// <summary>
    /// The dynamic height.
    /// </summary>
    public class DynamicHeight: Height {
        internal override HeightType Type {
            get {
                return HeightType.Dynamic;
            }
        }
    }
}
