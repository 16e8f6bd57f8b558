/*
 * Imported IUnknown-based COM interface whose only method, Initialize, receives an
 * IComHandleBroker and an unsigned value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Core2
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("7F73BE3F-FB79-493C-A6C7-7EE14E245841")]
	internal interface IComStorage
	{
		void Initialize(IComHandleBroker p0, uint p1);
	}
}
