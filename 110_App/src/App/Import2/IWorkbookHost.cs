/*
 * COM interface that declares the same GUID as IDefaultValueHolder and IOfficeApplication. Its
 * members are picked by DispId, and Name uses ID 0, the default value, as the Value and Name
 * members of those interfaces do.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Import2
{
    [ComImport]
    [Guid("000208D5-0000-0000-C000-000000000046")]
    [DefaultMember("_Default")]
    [TypeIdentifier]
    public interface IWorkbookHost
    {
        [DispId(0)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(302)]
        void Quit();

        /// <summary>
        /// Application returns a COM interface marshaled as App.Csv.IIndexedReader.
        /// </summary>
        [DispId(1801)]
        global::App.Csv.IIndexedReader Application
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1801)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
