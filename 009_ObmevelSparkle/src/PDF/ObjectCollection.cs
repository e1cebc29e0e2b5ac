/*
 * A plain list of PDF objects with no members of its own.
 */
using System.Collections.Generic;

namespace Obmevel.Sparkle.PDF
{
  internal class ObjectCollection : List<IObject>
  {
    public ObjectCollection()
    {
    }
  }
}
