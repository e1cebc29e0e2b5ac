namespace Obmevel.Report
{
    /// <summary>
    /// Implementa a propriedade que determina a altura dinâmica do elemento com base no conteúdo.
    /// </summary>
    public class AutoHeight : Height
    {
        /// <summary>
        /// Height comes from the content's measured bounds.
        /// </summary>
        internal override HeightType Type
        {
            get { return HeightType.Auto; }
        }
    }
}
