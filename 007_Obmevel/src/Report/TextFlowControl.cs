/*
 * Seven flow-control kinds, LRM through RLO, numbered 0 to 6 in declaration order.
 */
namespace Obmevel.Report
{
    public enum TextFlowControl
    {
        LRM = 0,
        RLM,
        LRE,
        RLE,
        PDF,
        LRO,
        RLO
    }
}
