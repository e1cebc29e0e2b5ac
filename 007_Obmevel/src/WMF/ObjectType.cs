/*
 * Kind of WMF graphics object, int-backed from Default = 0: font, brush, pen or image.
 */
namespace Obmevel.WMF
{
    internal enum ObjectType: int
    {
        Default,
        Font,
        Brush,
        Pen,
        Image
    }
}
