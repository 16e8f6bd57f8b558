/*
 * Declares the COM contracts and flag enums needed to drive an IFilter text extractor and to
 * create one through a class factory.
 */
using Filter.Text;
using Hashing;
using OBVEVO.Search;
using System;
using System.Runtime.InteropServices;

namespace Hashing
{
    /// <summary>
    /// Three ints passed by reference to IFilter.BindRegion as the region to bind.
    /// </summary>
    internal struct IntTriple
    {
        public int First;
        public int Second;
        public int Third;
    }
}

namespace Filter.Text
{
    /// <summary>
    /// Bit values for IFilter.Init. APPLY_CRAWL_ATTRIBUTES (0x100) and FILTER_OWNED_VALUE_OK
    /// (0x200) sit above the lower run of bits, so options are combined by ORing them.
    /// </summary>
    [Flags]
    internal enum FilterInitFlags : int
    {
        NONE = 0,
        CANON_PARAGRAPHS = 0x00000001,
        HARD_LINE_BREAKS = 0x00000002,
        CANON_HYPHENS = 0x00000004,
        CANON_SPACES = 0x00000008,
        APPLY_INDEX_ATTRIBUTES = 0x00000010,
        APPLY_CRAWL_ATTRIBUTES = 0x00000100,
        APPLY_OTHER_ATTRIBUTES = 0x00000020,
        INDEXING_ONLY = 0x00000040,
        SEARCH_LINKS = 0x00000080,
        FILTER_OWNED_VALUE_OK = 0x200
    }
}

namespace Interop.Filter
{
    [Flags]
    internal enum FilterFlags : int
    {
        IFILTER_FLAGS_OLE_PROPERTIES = 0x00000001
    }

    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("89BCB740-6119-101A-BCB7-00DD010655AF")]
    internal interface IFilter
    {
        /// <summary>
        /// PreserveSig makes each method return its status code instead of throwing, so callers
        /// must check the result themselves.
        /// </summary>
        [PreserveSig]
        FilterReturnCode Init(FilterInitFlags grfFlags, Int32 cAttributes, IntPtr aAttributes, out FilterFlags pdwFlags);

        [PreserveSig]
        FilterReturnCode GetChunk(out STAT_CHUNK pStat);

        /// <summary>
        /// pcwcBuffer goes in as the capacity of awcBuffer and comes back as the count of
        /// characters actually written.
        /// </summary>
        [PreserveSig]
        FilterReturnCode GetText(ref UInt32 pcwcBuffer, [MarshalAs(UnmanagedType.LPArray),Out]Char[] awcBuffer);

        [PreserveSig]
        Int32 GetValue(ref IntPtr ppPropValue);

        [PreserveSig]
        Int32 BindRegion(ref IntTriple origPos, ref Guid riid, ref Object ppunk);

    }
}

namespace Interop.Ole
{
    [ComImport]
    [ComVisible(false)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("00000001-0000-0000-C000-000000000046")]
    internal interface IClassFactory
    {
        /// <summary>
        /// Without PreserveSig, a failing HRESULT from these methods surfaces as an exception.
        /// </summary>
        void CreateInstance([MarshalAs(UnmanagedType.Interface)]Object pUnkOuter, ref Guid riid, [MarshalAs(UnmanagedType.Interface)]out Object ppvObject);
        void LockServer(Boolean fLock);
    }
}
