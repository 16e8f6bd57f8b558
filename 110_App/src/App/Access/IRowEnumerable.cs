/*
 * COM collection that can be enumerated through IEnumerable and read by count or by index. The
 * runtime implements every member.
 */
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComImport]
    [Guid("000208D7-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    [ComVisible(true)]
    public interface IRowEnumerable : IEnumerable
    {
        [DispId(118)]
        int Count
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(118)]
            get;
        }

        /// <summary>
        /// Item takes its index as a VARIANT and returns an IDispatch object. get__Default does the
        /// same through dispatch ID 0, the default member.
        /// </summary>
        [IndexerName("Item")]
        [DispId(170)]
        object this[[In] [MarshalAs(UnmanagedType.Struct)] object index]
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(170)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [SpecialName]
        object get__Default([In] [MarshalAs(UnmanagedType.Struct)] object index);
    }
}
