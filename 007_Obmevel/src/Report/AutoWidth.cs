namespace Obmevel.Report
{
    /// <summary>
    /// Implementa a propriedade que determina a largura dinâmica do elemento com base no conteúdo.
    /// </summary>
    public class AutoWidth : Width
    {
        /// <summary>
        /// Width shrinks to the extent the content actually uses after layout.
        /// </summary>
        internal override WidthType Type
        {
            get { return WidthType.Auto; }
        }
    }
}
