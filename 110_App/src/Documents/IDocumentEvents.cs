/*
 * Dispatch-only COM event interface with before-close and before-save notifications, each passing
 * the App.Elements.TableSection involved.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Documents
{
    [ComImport]
    [Guid("000209FE-0000-0000-C000-000000000046")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier]
    public interface IDocumentEvents
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        void DocumentBeforeClose([In] [MarshalAs(UnmanagedType.Interface)] global::App.Elements.TableSection Doc, [In] ref bool Cancel);

        /// <summary>
        /// The host picks each handler by its DispId, 6 for close and 8 for save, so these IDs must
        /// not change. SaveAsUI and Cancel arrive by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void DocumentBeforeSave(
          [In] [MarshalAs(UnmanagedType.Interface)] global::App.Elements.TableSection Doc,
          [In] ref bool SaveAsUI,
          [In] ref bool Cancel);
    }
}
