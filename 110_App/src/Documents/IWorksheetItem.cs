/*
 * Declares a late-bound Excel interface with a read-only Value, a readable and writable Text, and
 * a Cells range.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Documents
{
	/// <summary>
	/// Excel dispatch interface; DispIds must match the type library because late-bound calls resolve
	/// members by these numbers.
	/// </summary>
	[ComImport]
	[TypeIdentifier]
	[Guid("000208B9-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[DefaultMember("_Default")]
	public interface IWorksheetItem
	{
		/// <summary>
		/// DispId 0 is the COM default-property slot, so late-bound calls that name no member reach
		/// Value.
		/// </summary>
		[DispId(0)]
		string Value
		{
			[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// DispId 110 serves both accessors of Text, so its getter and setter share one dispatch
		/// number.
		/// </summary>
		[DispId(110)]
		string Text
		{
			[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
			[DispId(110)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			// The setter marshals the incoming string as a BSTR.
			[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
			[DispId(110)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// Cells comes back as an interface pointer typed Range2 under DispId 1160.
		/// </summary>
		[DispId(1160)]
		Range2 Cells
		{
			[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
			[DispId(1160)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
