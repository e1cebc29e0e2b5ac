/*
 * Callback that receives an IElement together with an IMetadata value.
 */
namespace Obmevel.Report
{
    public delegate void OnMetadataDelegate(IElement element, IMetadata metadata);
}
