using System;

using Obmevel.Graphics.Fonts;

namespace Obmevel.Graphics
{
    /// <summary>
    /// Graphics platform information.
    /// </summary>
    public static class Native
    {
        /// <summary>
        /// Number of supported platforms.
        /// </summary>
        public static Int32 PlatformCount = Enum.GetNames(typeof(Platform)).Length;
        /// <summary>
        /// Supported graphics platforms.
        /// </summary>
        public enum Platform : byte
        {
            GDIPlus = 0, Other
        }
    }
}
