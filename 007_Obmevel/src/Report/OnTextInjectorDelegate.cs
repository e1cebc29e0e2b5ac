/*
 * Callback that receives a string id, an IText, a Text.Style and a Text.Hyperlink.
 */
namespace Obmevel.Report
{
    public delegate void OnTextInjectorDelegate(string id, Text.IText text, Text.Style style, Text.Hyperlink hyperlink);
}
