using System;
using System.Runtime.InteropServices;

namespace Talvato.GridCtrl
{
    public class WindowOp
    {
        /// <summary>
        /// Special hWndInsertAfter values for SetWindowPos.
        /// </summary>
        private const Int32 HWND_TOPMOST = -1;
        private const Int32 HWND_NOTOPMOST = -2;
        private const uint SWP_NOSIZE = 0x01;
        private const uint SWP_NOMOVE = 0x02;

        //let the window show in the active top
        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);

        //get the handle of the window which is in the active top currently
        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        //find the window which belongs to the thread that has created the window(hWnd)
        [DllImport("user32.dll")]
        private static extern IntPtr GetWindowThreadProcessId(IntPtr hWnd, IntPtr ProcessId);

        //attach or detached the mouse and keyboard between threads
        [DllImport("user32.dll")]
        private static extern IntPtr AttachThreadInput(IntPtr idAttach, IntPtr idAttachTo, Int32 fAttach);

        [DllImport("user32.dll")]
        private static extern bool SetWindowPos(IntPtr hWnd, Int32 hWndInsertAfter, Int32 X, Int32 Y, Int32 cx, Int32 cy, uint uFlags);

        private IntPtr m_hWnd;
        public IntPtr hWnd
        {
            get { return this.m_hWnd; }
        }

        public WindowOp(IntPtr hWnd)
        {
            this.m_hWnd = hWnd;
        }

        /// <summary>
        /// Brings the window to the front, returning early when it is already there. Windows
        /// restricts which threads may change the foreground window, so when another thread owns
        /// it, that thread's input is attached to this window's thread for the SetForegroundWindow
        /// call and detached right after.
        /// </summary>
        public void ActivateWindow()
        {
            //if the window is the activated top
            if (this.m_hWnd == GetForegroundWindow())
                return;

            //get the handle which currently showing in the activate top
            IntPtr nForeThreadID = GetWindowThreadProcessId(GetForegroundWindow(), IntPtr.Zero);

            //get the handle of thread which owns the window
            IntPtr nAppThreadID = GetWindowThreadProcessId(this.m_hWnd, IntPtr.Zero);

            //if the thread which owns window is not the current thread
            //attach it
            if (nForeThreadID != nAppThreadID)
            {
                //attach current window to the thread, and allow the thread to receive the signal
                AttachThreadInput(nForeThreadID, nAppThreadID, 1);

                //let the window show on the active top between the attached thread
                SetForegroundWindow(this.m_hWnd);

                //detached it
                AttachThreadInput(nForeThreadID, nAppThreadID, 0);
            }
            //else,the thread which owns the window is the current thread,just make the target window to be the active one
            else
            {
                SetForegroundWindow(this.m_hWnd);
            }
        }

        /// <summary>
        /// Raising the window to topmost and clearing that at once puts it above other windows
        /// without leaving it always on top. SWP_NOMOVE and SWP_NOSIZE keep position and size, so
        /// the zero arguments are ignored.
        /// </summary>
        public void SetTopMostWindow()
        {
            // Show as noactivate
            SetWindowPos(this.m_hWnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE | SWP_NOSIZE);
            SetWindowPos(this.m_hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOMOVE | SWP_NOSIZE);
        }
    }
}
