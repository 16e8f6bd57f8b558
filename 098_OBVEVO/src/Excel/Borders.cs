/*
 * Declares a late-bound COM view of a borders collection whose one shown member is Color, read and
 * written through IDispatch by dispatch ID 99, with values passed as VARIANTs boxed in object.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System;

namespace Excel
{
  /// <summary>
  /// an interface representing a collection of Border objects.
  /// </summary>
  [DefaultMember("_Default")]
  [TypeIdentifier, ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("00020855-0000-0000-C000-000000000046")]
  public interface Borders
  {
    [DispId(99)]
    object Color
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(99)]
      [return: MarshalAs(UnmanagedType.Struct)]
      get;
      // The setter takes the same ID as the getter and passes the value in as a VARIANT.
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(99)]
      [param: In, MarshalAs(UnmanagedType.Struct)]
      set;
    }
  }
}
