/*
 * Declares the user32 SendMessageA import, with the window handle, message, both arguments and the
 * result all passed as int.
 */
using System.Runtime.InteropServices;

namespace FlexNetSecurity
{
    internal static class Module1
    {
        [DllImport("user32.dll")]
        public static extern int SendMessageA(int hWnd, int wMsg, int wParam, int lParam);
    }
}
