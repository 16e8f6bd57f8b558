/*
 * Dispatch-only COM event interface: the host calls Change through IDispatch with DispId 1.
 * PreserveSig keeps the signature exactly as declared, without turning HRESULTs into exceptions.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Documents
{
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("000C0354-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface IChangeListener
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void Change([In] [MarshalAs(UnmanagedType.Interface)] global::App.Items.C Range);
    }
}
