/*
 * Declares COM interop views of two Windows Shell interfaces: a preview handler that renders a
 * file preview into a host window, and a shell item that can bind to handlers. COM calls each
 * method by its slot position, so the method order in each interface must match the native vtable.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Drawing;

namespace OBVEVO.Common.CS.UI.Interop
{
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("8895b1c6-b41f-4c1c-a562-0d564250836f")]
    interface IPreviewHandler
    {
        void SetWindow(IntPtr hwnd, ref Rectangle rect);
        void SetRect(ref Rectangle rect);
        void DoPreview();
        void Unload();
        void SetFocus();
        void QueryFocus(out IntPtr hwnd);

        /// <summary>
        /// PreserveSig hands back the raw HRESULT instead of throwing, so the caller can check
        /// whether the preview handler consumed the keystroke.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        uint TranslateAccelerator(ref Message message);
    }

    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("43826d1e-e718-42ee-bc55-a1e261c37bfe")]
    interface IShellItem
    {
        void BindToHandler(IntPtr bindContext, [MarshalAs(UnmanagedType.LPStruct)] Guid handlerId, [MarshalAs(UnmanagedType.LPStruct)] Guid interfaceId, out IntPtr result);

        void GetParent(out IShellItem parent);

        void GetDisplayName(uint nameType, out IntPtr name);

        void GetAttributes(uint mask, out uint attributes);

        void Compare(IShellItem other, uint hint, out int order);
    }
}
