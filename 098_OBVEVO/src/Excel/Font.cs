/*
 * Exposes the Bold and Color properties of a COM font object through IDispatch, by dispatch IDs 96
 * and 99. Both are VARIANT-typed and surface as object.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System;

namespace Excel
{
  /// <summary>
  /// An interface representing font attributes.
  /// </summary>
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("0002084D-0000-0000-C000-000000000046"), TypeIdentifier, ComImport]
  public interface Font
  {
    /// <summary>
    /// Bold is object rather than bool. Callers box a value to set it and must test or cast what
    /// they read back.
    /// </summary>
    [DispId(96)]
    object Bold
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(96)]
      [return: MarshalAs(UnmanagedType.Struct)]
      get;
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(96)]
      [param: In, MarshalAs(UnmanagedType.Struct)]
      set;
    }
    /// <summary>
    /// This uses the same dispatch ID 99 as Borders.Color, since the ID and not the name picks the
    /// member at call time.
    /// </summary>
    [DispId(99)]
    object Color
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(99)]
      [return: MarshalAs(UnmanagedType.Struct)]
      get;
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(99)]
      [param: In, MarshalAs(UnmanagedType.Struct)]
      set;
    }
  }
}
