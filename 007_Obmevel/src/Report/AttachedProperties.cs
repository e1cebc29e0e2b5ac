/*
 * Maps each Element to its PropertyCollection, a plain dictionary adding no behaviour.
 */
using System.Collections.Generic;

namespace Obmevel.Report
{
  internal class AttachedProperties : Dictionary<Element, PropertyCollection>
  {
    public AttachedProperties() : base()
    {
    }
  }
}
