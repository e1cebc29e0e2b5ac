using System;
using Obmevel.Graphics;

namespace Obmevel.Readers.RTF
{
    /// <summary>
    /// Receives reader events between one OnStart and one OnEnd call.
    /// </summary>
    internal interface ICallback
    {
        void OnStart();
        void OnEnd();
        void OnInfo (Info info);
        void OnKeyword (Keyword keyword);
        void OnChar (Char ch);
        /// <summary>
        /// A character of right-to-left text.
        /// </summary>
        void OnCharRTL (Char ch);
        /// <summary>
        /// One byte of a double-byte character set text, passed with its code page.
        /// </summary>
        void OnCharDBCS (Byte value, TextEncoding encoding);
        /// <summary>
        /// Width and height are passed as Int32 beside the image.
        /// </summary>
        void OnImage (Image image, Int32 width, Int32 height);
    }
}
