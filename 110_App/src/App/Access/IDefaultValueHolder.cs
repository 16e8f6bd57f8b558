/*
 * Exposes one string property that is read through dispatch ID 0, the IDispatch default value, and
 * marshaled as a BSTR. IWorkbookHost and IOfficeApplication declare the same GUID.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComImport]
    [Guid("000208D5-0000-0000-C000-000000000046")]
    [DefaultMember("_Default")]
    [TypeIdentifier]
    [ComVisible(true)]
    public interface IDefaultValueHolder
    {
        [DispId(0)]
        string Value
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }
}
