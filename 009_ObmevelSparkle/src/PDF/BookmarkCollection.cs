using System.Collections.Generic;

using Obmevel.Sparkle.Graphics;

namespace Obmevel.Sparkle.PDF
{
  /// <summary>
  /// Defines <b>BookmarkCollection</b> class.
  /// </summary>
  internal class BookmarkCollection : List<Bookmark>
  {
  }
}
