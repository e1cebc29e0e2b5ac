namespace Obmevel.Report
{
    /// <summary>
    /// Implementa a propriedade que determina a largura dinâmica do elemento no valor máximo permitido pelo contêiner.
    /// </summary>
    public class MaxWidth : Width
    {
        /// <summary>
        /// Width fills the container's scene minus spacings.
        /// </summary>
        internal override WidthType Type
        {
            get { return WidthType.Max; }
        }
    }
}
