/*
 * Callback that returns an IDrawing for a given string id.
 */
namespace Obmevel.Report
{
    public delegate IDrawing OnDrawingDelegate(string id);
}
