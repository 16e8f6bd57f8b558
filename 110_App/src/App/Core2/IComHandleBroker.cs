/*
 * Imported COM interface called through IUnknown vtable order, so its methods must stay in the
 * declared order.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Core2
{
	[ComImport]
	[Guid("43826d1e-e718-42ee-bc55-a1e261c37bfe")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface IComHandleBroker
	{
		/// <summary>
		/// Both GUIDs are marshalled as pointers to structs, and the resulting interface pointer
		/// comes back through p3.
		/// </summary>
		void Connect(IntPtr p0, [MarshalAs(UnmanagedType.LPStruct)] Guid p1, [MarshalAs(UnmanagedType.LPStruct)] Guid p2, out IntPtr p3);

		void Attach(out IComHandleBroker p0);

		void Lookup(uint p0, out IntPtr p1);

		void GetCount(uint p0, out uint p1);

		void Compare(IComHandleBroker p0, uint p1, out int p2);
	}
}
