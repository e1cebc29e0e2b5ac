/*
 * A plain list of IObject items with no behavior added.
 */
using System.Collections.Generic;

namespace Obmevel.PDF
{
  internal class ObjectCollection : List<IObject>
  {
    public ObjectCollection()
    {
    }
  }
}
