/*
 * COM interface returning Range2 objects: First, Last, and an Item indexer addressed by one or two
 * cells.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Documents
{
    [ComImport]
    [Guid("000208D8-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface IOfficeItemCollection
    {
        [DispId(238)]
        Range2 First
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(238)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(241)]
        Range2 Last
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(241)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// cell1 and cell2 are marshaled as VARIANTs, and cell2 is Optional, so callers may pass
        /// only cell1.
        /// </summary>
        [IndexerName("Item")]
        [DispId(197)]
        Range2 this[
          [In] [MarshalAs(UnmanagedType.Struct)] object cell1,
          [Optional, In] [MarshalAs(UnmanagedType.Struct)] object cell2]
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(197)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
