/*
 * COM application interface exposing the active window and document, an Options object, the name,
 * visibility and Quit. Members are dispatched by DispId, and the GUID is the one
 * IDefaultValueHolder and IWorkbookHost declare.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Documents
{
    [ComImport]
    [Guid("000208D5-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    [DefaultMember("_Default")]
    public interface IOfficeApplication
    {
        [DispId(759)]
        n ActiveWindow
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(759)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(308)]
        global::App.Elements.j ActiveDocument
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(308)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(572)]
        Workbooks Options
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(572)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(0)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Quit uses DispId 302, the same ID that IWorkbookHost.Quit uses.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(302)]
        void Quit();

        /// <summary>
        /// LCIDConversion(0) makes the unmanaged call take a locale ID as its first argument, which
        /// the runtime supplies, so callers see an ordinary bool property.
        /// </summary>
        [DispId(558)]
        bool Visible
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [LCIDConversion(0)]
            [DispId(558)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(558)]
            [LCIDConversion(0)]
            [param: In]
            set;
        }
    }
}
