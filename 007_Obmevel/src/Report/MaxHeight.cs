namespace Obmevel.Report
{
    /// <summary>
    /// Implementa a propriedade que determina a altura dinâmica do elemento no valor máximo permitido pelo contêiner.
    /// </summary>
    public class MaxHeight : Height
    {
        /// <summary>
        /// Height takes all residual space left in the container.
        /// </summary>
        internal override HeightType Type
        {
            get { return HeightType.Max; }
        }
    }
}
