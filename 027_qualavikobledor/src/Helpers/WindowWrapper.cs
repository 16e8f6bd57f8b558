/*
 * Presents a raw window handle as an IWin32Window, which WinForms accepts wherever an owner window
 * is expected.
 */
using System;
using System.Windows.Forms;

namespace qualavik.obledor.Helpers
{
    internal class WindowWrapper : IWin32Window
    {
        private IntPtr _handle;

        internal WindowWrapper(IntPtr intPtr)
        {
            _handle = intPtr;
        }

        public IntPtr Handle
            => _handle;
    }
}
