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
        /// Width and height are passed as Int32 beside the image.
        /// </summary>
        void OnImage (Image image, Int32 width, Int32 height);
    }
}
