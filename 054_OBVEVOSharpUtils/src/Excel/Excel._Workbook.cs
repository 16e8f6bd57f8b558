/*
 * Declares a COM view of Excel's workbook interface with only the active sheet, Close and SaveAs.
 * Calls go out by the given DispIds, and each optional object argument is marshalled as a VARIANT.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Excel;

/// <summary>
/// TypeIdentifier with this GUID makes the interface type-equivalent to the interop workbook
/// interface.
/// </summary>
[ComImport()]
[TypeIdentifier]
[Guid("000208DA-0000-0000-C000-000000000046")]
public interface _Workbook
{
    /// <summary>
    /// The sheet comes back as an untyped object marshalled from IDispatch.
    /// </summary>
    [DispId(307)]
    object ActiveSheet { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(307)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }

    /// <summary>
    /// LCIDConversion(3) passes the locale ID as the fourth unmanaged argument, after the three
    /// declared ones.
    /// </summary>
    [DispId(277)]
    [LCIDConversion(3)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    void Close([Optional][MarshalAs(UnmanagedType.Struct)][In] object SaveChanges, [Optional][MarshalAs(UnmanagedType.Struct)][In] object Filename, [Optional][MarshalAs(UnmanagedType.Struct)][In] object RouteWorkbook);

    /// <summary>
    /// LCIDConversion(11) appends the locale ID after all eleven parameters; AccessMode defaults to
    /// xlNoChange.
    /// </summary>
    [DispId(284)]
    [LCIDConversion(11)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    void SaveAs([Optional][MarshalAs(UnmanagedType.Struct)][In] object Filename, [Optional][MarshalAs(UnmanagedType.Struct)][In] object FileFormat, [Optional][MarshalAs(UnmanagedType.Struct)][In] object Password, [Optional][MarshalAs(UnmanagedType.Struct)][In] object WriteResPassword, [Optional][MarshalAs(UnmanagedType.Struct)][In] object ReadOnlyRecommended, [Optional][MarshalAs(UnmanagedType.Struct)][In] object CreateBackup, [Optional][DefaultParameterValue(XlSaveAsAccessMode.xlNoChange)][In] XlSaveAsAccessMode AccessMode, [Optional][MarshalAs(UnmanagedType.Struct)][In] object ConflictResolution, [Optional][MarshalAs(UnmanagedType.Struct)][In] object AddToMru, [Optional][MarshalAs(UnmanagedType.Struct)][In] object TextCodepage, [Optional][MarshalAs(UnmanagedType.Struct)][In] object TextVisualLayout);
}
