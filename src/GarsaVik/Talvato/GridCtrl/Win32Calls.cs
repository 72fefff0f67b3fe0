/*
 * Declares user32 entry points that other classes call directly: sending a window message, finding
 * a parent or named window, and enumerating top-level windows.
 */
using System;
using System.Runtime.InteropServices;

namespace Talvato.GridCtrl
{
    public abstract class Win32Calls
    {
        #region Win32 function definition

        /// <summary>
        /// The metadata conflict thread sends Macro.WM_CLOSE through this, and the call waits until
        /// the window has handled it.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern int GetParent(IntPtr hwnd);

        [DllImport("User32.dll")]
        //Declaring the parameters of EnumWindows function in the Signature
        public static extern bool EnumWindows(Delegate lpEnumFunc, int lParam);

        [DllImport("user32.dll")]
        public static extern int FindWindow(string lpClassName, string lpWindowName);

        #endregion
    }
}
