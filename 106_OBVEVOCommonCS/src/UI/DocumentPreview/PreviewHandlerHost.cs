using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;
using OBVEVO.Common.CS.UI.Interop;

namespace OBVEVO.Common.CS.UI.DocumentPreview
{
    /// <summary>
    /// Shows a document inside the control through the preview handler the system registers for the
    /// file's type (the one the Explorer preview pane uses). A type without a handler shows nothing.
    /// </summary>
    public class PreviewHandlerHost : Control
    {
        private const string PreviewHandlerKey = "shellex\\{8895b1c6-b41f-4c1c-a562-0d564250836f}";
        private const uint StgmRead = 0;

        private object _handler;

        public PreviewHandlerHost()
        {
            SetStyle(ControlStyles.ResizeRedraw, true);
        }

        /// <summary>
        /// Unloads the previous document and previews the given file. Returns false when no handler
        /// is registered for its type or the handler can't open it.
        /// </summary>
        public bool Open(string fileName)
        {
            Unload();
            if (string.IsNullOrEmpty(fileName))
                return false;
            var clsid = FindHandler(System.IO.Path.GetExtension(fileName));
            if (clsid == Guid.Empty)
                return false;
            try
            {
                var type = Type.GetTypeFromCLSID(clsid, false);
                if (type == null)
                    return false;
                _handler = Activator.CreateInstance(type);
                if (_handler is IInitializeWithFile withFile)
                {
                    withFile.Initialize(fileName, StgmRead);
                }
                else if (_handler is IInitializeWithItem withItem)
                {
                    SHCreateItemFromParsingName(fileName, IntPtr.Zero, typeof(IShellItem).GUID, out var item);
                    withItem.Initialize(item, StgmRead);
                }
                else
                {
                    Unload();
                    return false;
                }
                var preview = (IPreviewHandler)_handler;
                var rect = ClientRectangle;
                preview.SetWindow(Handle, ref rect);
                preview.DoPreview();
                return true;
            }
            catch (Exception ex) when (ex is COMException || ex is InvalidCastException || ex is NotSupportedException || ex is TypeLoadException || ex is DllNotFoundException || ex is EntryPointNotFoundException)
            {
                Unload();
                return false;
            }
        }

        /// <summary>Closes the document shown, if any.</summary>
        public void Unload()
        {
            if (_handler == null)
                return;
            try
            {
                (_handler as IPreviewHandler)?.Unload();
            }
            catch (COMException)
            {
            }
            if (Marshal.IsComObject(_handler))
                Marshal.FinalReleaseComObject(_handler);
            _handler = null;
            Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (_handler is IPreviewHandler preview)
            {
                var rect = ClientRectangle;
                preview.SetRect(ref rect);
            }
        }

        protected override void Dispose(bool disposing)
        {
            Unload();
            base.Dispose(disposing);
        }

        /// <summary>The handler's class id from the registry: under the extension, else under its file type.</summary>
        private static Guid FindHandler(string extension)
        {
            if (string.IsNullOrEmpty(extension))
                return Guid.Empty;
            var value = ReadDefault(extension + "\\" + PreviewHandlerKey);
            if (value == null)
            {
                var progId = ReadDefault(extension);
                if (progId != null)
                    value = ReadDefault(progId + "\\" + PreviewHandlerKey);
            }
            return Guid.TryParse(value, out var clsid) ? clsid : Guid.Empty;
        }

        private static string ReadDefault(string subKey)
        {
            try
            {
                using (var key = Registry.ClassesRoot.OpenSubKey(subKey))
                    return key?.GetValue(null) as string;
            }
            catch (Exception ex) when (ex is System.Security.SecurityException || ex is UnauthorizedAccessException || ex is System.IO.IOException)
            {
                return null;
            }
        }

        [DllImport("shell32.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
        private static extern void SHCreateItemFromParsingName(string path, IntPtr bindContext, [MarshalAs(UnmanagedType.LPStruct)] Guid interfaceId, out IShellItem item);

        [ComImport]
        [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        [Guid("b7d14566-0509-4cce-a71f-0a554233bd9b")]
        private interface IInitializeWithFile
        {
            void Initialize([MarshalAs(UnmanagedType.LPWStr)] string filePath, uint mode);
        }

        [ComImport]
        [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        [Guid("7f73be3f-fb79-493c-a6c7-7ee14e245841")]
        private interface IInitializeWithItem
        {
            void Initialize(IShellItem item, uint mode);
        }
    }
}
