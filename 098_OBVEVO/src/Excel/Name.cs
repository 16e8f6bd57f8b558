/*
 * Declares a COM view of one defined name: its default text, its renamable Name and the Range it
 * refers to. Each is fetched through IDispatch by dispatch ID.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System;

namespace Excel
{
  /// <summary>
  /// an interface representing a defined name for a range of cells.
  /// </summary>
  [TypeIdentifier, ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208B9-0000-0000-C000-000000000046"), DefaultMember("_Default")]
  public interface Name
  {
    /// <summary>
    /// Dispatch ID 0 is the IDispatch default member, which the DefaultMember attribute maps to
    /// _Default. It comes back as a BSTR string.
    /// </summary>
    [DispId(0)]
    string _Default
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(0)]
      [return: MarshalAs(UnmanagedType.BStr)]
      get;
    }
    
    [DispId(110)]
    string Name
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(110)]
      [return: MarshalAs(UnmanagedType.BStr)]
      get;
      // Assigning Name renames the entry, and the string is passed in as a BSTR.
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(110)]
      [param: In, MarshalAs(UnmanagedType.BStr)]
      set;
    }

    /// <summary>
    /// RefersToRange is read-only and returns an interface pointer typed as Range.
    /// </summary>
    [DispId(1160)]
    Range RefersToRange
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(1160)]
      [return: MarshalAs(UnmanagedType.Interface)]
      get;
    }
  }
}
