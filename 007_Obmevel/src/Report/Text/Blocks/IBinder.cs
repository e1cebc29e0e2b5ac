using Obmevel.Report.Data;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content binder element
    /// </summary>
    public interface IBinder : IBlock
    {
        /// <summary>
        /// Gets or sets data binding object
        /// </summary>
        DataBinding Binding { get; set; }


        /// <summary>
        /// Text Style overriding. Null for no effect.
        /// </summary>
        Style Style { get; set; }

        /// <summary>
        /// Text Hyperlink. Null for no effect.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
    }
}
