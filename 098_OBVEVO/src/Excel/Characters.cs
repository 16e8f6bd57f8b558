using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System;

namespace Excel
{
  /// <summary>
  /// An interface representing a Characters element that provides access to character-level formatting.
  /// </summary>
  [TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComImport, Guid("00020878-0000-0000-C000-000000000046")]
  public interface Characters
  {
    /// <summary>
    /// Character-range font; read-only, changes go through the returned Font.
    /// </summary>
    [DispId(146)]
    Font Font
    {
      [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
      [DispId(146)]
      [return: MarshalAs(UnmanagedType.Interface)]
      get;
    }
  }
}
