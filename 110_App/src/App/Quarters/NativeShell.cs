/*
 * Declares the shell32 entry points used to launch documents, to run file operations and to notify
 * the shell of changes, plus the structure that SHFileOperation reads.
 */
using System.Runtime.InteropServices;

namespace App.Quarters
{
	public class NativeShell
	{
		/// <summary>
		/// Strings for this entry are marshalled as ANSI (LPStr), while SHFileOperation uses
		/// Unicode.
		/// </summary>
		[DllImport("shell32.dll", EntryPoint = "ShellExecute")]
		public static extern System.IntPtr ShellExecute(System.IntPtr hwnd, [MarshalAs(UnmanagedType.LPStr)]string verb, [MarshalAs(UnmanagedType.LPStr)]string file, [MarshalAs(UnmanagedType.LPStr)]string parameters, [MarshalAs(UnmanagedType.LPStr)]string directory, int showCmd);

		[DllImport("shell32.dll", EntryPoint = "SHFileOperation", CharSet = CharSet.Unicode)]
		public static extern int SHFileOperation(ref NativeShell.FileOperationInfo fileOperation);

		[DllImport("shell32.dll", EntryPoint = "SHChangeNotify")]
		public static extern void SHChangeNotify(int eventId, int flags, System.IntPtr item1, System.IntPtr item2);

		public delegate int ShellCallback(System.IntPtr hwnd, int message, int lParam, int data);

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct FileOperationInfo
		{
			/// <summary>
			/// Sequential layout keeps this field order in memory. From and To are raw pointers, so
			/// the caller allocates the path lists before the call.
			/// </summary>
			public System.IntPtr Hwnd;
			public int Function;
			public System.IntPtr From;
			public System.IntPtr To;
			public int Flags;
			/// <summary>
			/// The shell sets this to a nonzero value when the operation was aborted;
			/// ShellFileOperation.Execute checks it after the call.
			/// </summary>
			public int Aborted;
			public System.IntPtr NameMappings;
			[MarshalAs(UnmanagedType.LPWStr)]
			public string ProgressTitle;
		}
	}
}
