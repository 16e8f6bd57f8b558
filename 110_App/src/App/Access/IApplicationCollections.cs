/*
 * Declares a COM interface with two read-only properties, each returning an IRowEnumerable. The
 * runtime supplies both getters, and each is called by its DispId when going through IDispatch.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComImport]
    [Guid("000208DA-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    [ComVisible(true)]
    public interface IApplicationCollections
    {
        [DispId(485)]
        IRowEnumerable Workbooks
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(485)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(494)]
        IRowEnumerable Worksheets
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(494)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
