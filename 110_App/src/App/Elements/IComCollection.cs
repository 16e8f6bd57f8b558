/*
 * Imported, enumerable COM collection whose Add method takes up to five optional variant arguments
 * and returns an IAutomationBase.
 */
using App.Adapters;
using Documents;
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Elements
{
	[ComImport]
	[Guid("000C0306-0000-0000-C000-000000000046")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	public interface IComCollection : IDocumentEvents, IEnumerable
	{
		/// <summary>
		/// Each argument is marked Optional and marshalled as a VARIANT, so callers may omit any of
		/// them; the DispId must match the type library.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809344)]
		IAutomationBase Add([In][Optional][MarshalAs(UnmanagedType.Struct)] object p0, [In][Optional][MarshalAs(UnmanagedType.Struct)] object p1, [In][Optional][MarshalAs(UnmanagedType.Struct)] object p2, [In][Optional][MarshalAs(UnmanagedType.Struct)] object p3, [In][Optional][MarshalAs(UnmanagedType.Struct)] object p4);
	}
}
