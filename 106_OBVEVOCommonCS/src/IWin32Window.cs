/*
 * Callback signature in the shape of the native window-enumeration procedure, taking a window
 * handle and a caller-defined parameter.
 */
using System;
using System.Security.Permissions;

namespace OBVEVO.Common.CS
{
	public delegate int EnumWindowsProc(IntPtr hWnd, IntPtr lParam);
}
