/*
 * Declares a COM view of a collection of defined names. Single Name objects are looked up through
 * Item or the default member by up to three optional VARIANT keys, and Count gives the size.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security;
using System;

namespace Excel
{
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208B8-0000-0000-C000-000000000046"), ComImport, TypeIdentifier, DefaultMember("_Default")]
  public interface Names
  {
    /// <summary>
    /// Item and _Default take the same three optional object parameters. Arguments a C# caller
    /// leaves out go to COM as missing, so usually only one of Index, IndexLocal or RefersTo is
    /// supplied.
    /// </summary>
    [return: MarshalAs(UnmanagedType.Interface)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(170)]
    Name Item([Optional, In, MarshalAs(UnmanagedType.Struct)] object Index, [Optional, In, MarshalAs(UnmanagedType.Struct)] object IndexLocal, [In, MarshalAs(UnmanagedType.Struct)] [Optional] object RefersTo);

    [return: MarshalAs(UnmanagedType.Interface)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)]
    Name _Default([Optional, In, MarshalAs(UnmanagedType.Struct)] object Index, [In, MarshalAs(UnmanagedType.Struct)] [Optional] object IndexLocal, [Optional, In, MarshalAs(UnmanagedType.Struct)] object RefersTo);

    [DispId(118)]
    int Count { [DispId(118), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
  }
}
