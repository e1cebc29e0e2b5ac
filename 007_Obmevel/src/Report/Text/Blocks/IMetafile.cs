using System;

using Obmevel.Graphics;
using Obmevel.Report.Data;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content vector image element
    /// </summary>
    public interface IMetafile : IBlock
    {
        /// <summary>
        /// Gets or sets metafile value, or null
        /// </summary>
        Obmevel.Graphics.Metafile Value { get; set; }

        /// <summary>
        /// Gets or sets data binding object
        /// </summary>
        DataBinding Binding { get; set; }


        /// <summary>
        /// Gets or sets width of metafile inside this block. Null for the actual metafile width. Default value is null.
        /// </summary>
        Nullable<float> Width { get; set; }


        /// <summary>
        /// Gets or sets Image Spacings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }


        /// <summary>
        /// Gets or sets Image Alignment.
        /// </summary>
        BaselineAlignment Alignment { get; set; }


        /// <summary>
        /// Gets or sets Image Hyperlink.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
    }
}
