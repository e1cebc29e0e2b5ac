using System.Drawing;

namespace Obmevel.Report
{
	// public
	public delegate bool ThumbnailEventHandler(Bitmap bitmap, int pageNumber, int totalPages);
}
