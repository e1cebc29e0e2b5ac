using System;

using Obmevel.Graphics;
using Obmevel.Report.Data;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content image element
    /// </summary>
    public interface IImage : IBlock
    {
        /// <summary>
        /// Gets or sets image value, or null
        /// </summary>
        Obmevel.Graphics.Image Value { get; set; }


        /// <summary>
        /// Gets or sets data binding object
        /// </summary>
        DataBinding Binding { get; set; }


        /// <summary>
        /// Gets or sets width and height of image inside this block, use null in both fields to actual image width. Default values is null.
        /// </summary>
        Nullable<float> Width { get; set; }

        /// <summary>
        /// Gets or sets width and height of image inside this block, use null in both fields to actual image width. Default values is null.
        /// </summary>
        Nullable<float> Height { get; set; }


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
