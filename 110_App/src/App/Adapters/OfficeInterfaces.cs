/*
 * Declares two COM interfaces bound to fixed Guids. ComImport with TypeIdentifier makes them
 * equivalent to any other declaration carrying the same Guid, and each accessor and method carries
 * the DispId of its member. Strings cross the boundary as BSTRs. The runtime assigns native slots
 * in declaration order, so reordering members changes which slot each call reaches.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Elements;

namespace App.Adapters
{
    [ComImport]
    [Guid("000C0304-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface IFolderItem : IComObject
    {
        /// <summary>
        /// Parent comes back as a COM interface pointer, which the runtime wraps as IComCollection.
        /// </summary>
        [DispId(0x60040003)]
        IComCollection Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040003)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040004)]
        void Delete();

        /// <summary>
        /// The getter and setter of Name share DispId 0x6004000e and marshal a BSTR in each
        /// direction.
        /// </summary>
        [DispId(0x6004000e)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x6004000e)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x6004000e)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(0x6004001e)]
        bool IsHidden
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x6004001e)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x6004001e)]
            [param: In]
            set;
        }
    }

    [ComImport]
    [Guid("000C0308-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface IAutomationBase : IComObject
    {
        /// <summary>
        /// IsSaved is typed string, so its getter and setter marshal a BSTR under DispId
        /// 0x60040023.
        /// </summary>
        [DispId(0x60040023)]
        string IsSaved
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040023)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040023)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
    }
}
