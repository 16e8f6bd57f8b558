/*
 * Gathers Win32 message, show-window, file-attribute and shell-operation constants. It adds
 * P/Invoke declarations into user32, kernel32, uxtheme, hhctrl and shell32, plus the managed types
 * those calls marshal. The class is sealed with a private constructor, so its members are used
 * only statically. WinAPIWrapper builds on the shell file operation, the
 * FindFirstFile/FindNextFile/FindClose sequence, FindWindow, GetWindowPlacement, ShowWindow and
 * SetForegroundWindow. Window handles are uint in some signatures and IntPtr in others, so callers
 * must pass the type each declaration states.
 */
namespace OBVEVO.Common.CS
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Text;

	using Microsoft.Win32;
	using System.IO;
	using System.Windows.Forms;
	using System.Drawing;

	public sealed class WinAPI
	{ 
		//Declare all window messages
		public const int WM_SETREDRAW = 0x000B;
		public const int WM_TIMECHANGE = 0x001E;
		public const int WM_LBUTTONDOWN = 0x0201;
		public const int WM_LBUTTONUP = 0x0202;

		public const int WM_ACTIVATE = 0x0006;
		/// <summary>
		/// MK_ values are single bits that are OR'd together to describe held keys and buttons.
		/// </summary>
		public const int MK_LBUTTON = 0x0001;
		public const int MK_RBUTTON = 0x0002;
		public const int MK_SHIFT = 0x0004;
		public const int MK_CONTROL = 0x0008;

		//window position constants
	
		public const int SW_HIDE = 0;
		/// <summary>
		/// These are nCmdShow values for ShowWindow. Several names share a number: SW_NORMAL equals
		/// SW_SHOWNORMAL (1), SW_MAXIMIZE equals SW_SHOWMAXIMIZED (3), and SW_MAX equals
		/// SW_FORCEMINIMIZE (11).
		/// </summary>
		public const int SW_SHOWNORMAL = 1;
		public const int SW_NORMAL = 1;
		public const int SW_SHOWMINIMIZED = 2;
		public const int SW_SHOWMAXIMIZED = 3;
		public const int SW_MAXIMIZE = 3;
		public const int SW_SHOWNOACTIVATE = 4;
		public const int SW_SHOW = 5;
		public const int SW_MINIMIZE = 6;
		public const int SW_SHOWMINNOACTIVE = 7;
		public const int SW_SHOWNA = 8;
		public const int SW_RESTORE = 9;
		public const int SW_SHOWDEFAULT = 10;
		public const int SW_FORCEMINIMIZE = 11;
		public const int SW_MAX = 11;

		public const int WA_CLICKACTIVE = 0x0002;

		//see http://msdn.microsoft.com/library/en-us/winui/winui/windowsuserinterface/windowing/windows/windowreference/windowfunctions/showwindow.asp
		public const int WPF_RESTORETOMAXIMIZED = 0x0002;

		//FileAttribute Flags
		public const int FILE_ATTRIBUTE_READONLY = 0x00000001;     
     	/// <summary>
     	/// Each attribute is one bit, so combinations are OR'd; for example HIDDEN | SYSTEM is 0x6.
     	/// </summary>
     	public const int FILE_ATTRIBUTE_HIDDEN = 0x00000002;     
     	public const int FILE_ATTRIBUTE_SYSTEM = 0x00000004;     
     	public const int FILE_ATTRIBUTE_DIRECTORY = 0x00000010;     
     	public const int FILE_ATTRIBUTE_ARCHIVE = 0x00000020;     
     	public const int FILE_ATTRIBUTE_ENCRYPTED = 0x00004000;     
     	public const int FILE_ATTRIBUTE_NORMAL = 0x00000080;     
     	public const int FILE_ATTRIBUTE_TEMPORARY = 0x00000100;     
     	public const int FILE_ATTRIBUTE_SPARSE_FILE = 0x00000200;     
     	public const int FILE_ATTRIBUTE_REPARSE_POINT = 0x00000400;     
     	public const int FILE_ATTRIBUTE_COMPRESSED = 0x00000800;     
     	public const int FILE_ATTRIBUTE_OFFLINE = 0x00001000;     
     	public const int FILE_ATTRIBUTE_NOT_CONTENT_INDEXED = 0x00002000;

		//SHFileOperation FLags
		public const int FO_MOVE = 0x1;     
     	/// <summary>
     	/// FO_ values are exclusive operation codes for SHFILEOPSTRUCT.wFunc, while FOF_ values are
     	/// bits OR'd into fFlags. FOF_SILENT and FO_RENAME are both 0x4 but go in different fields.
     	/// </summary>
     	public const int FO_COPY = 0x2;     
     	public const int FO_DELETE = 0x3;     
     	public const int FO_RENAME = 0x4;     
     	public const int FOF_ALLOWUNDO = 0x40;     
     	public const int FOF_FILESONLY = 0x80;     
     	public const int FOF_NOCONFIRMATION = 0x10;     
     	public const int FOF_SILENT = 0x4;     
     	public const int FOF_SIMPLEPROGRESS = 0x100;

		/// <summary>
		/// This import activates the indicated window from a known handle.
		/// </summary>
		/// <param name="hWnd">The handle of the window.</param>
		/// <returns></returns>
		[DllImport("USER32.DLL")] public static extern int SetForegroundWindow(uint hWnd);
		/// <summary>
		/// This import allows direct control over the window.
		/// </summary>
		/// <param name="hWnd">The handle of the window.</param>
		/// <param name="nCmdShow">The way to display the window.</param>
		/// <returns></returns>
		[DllImport("USER32.DLL")] public static extern uint  ShowWindow( uint hWnd, int nCmdShow);
		[DllImport("USER32.DLL")] public static extern bool BringWindowToTop(IntPtr hWnd);
		/// <summary>
		/// With SetLastError=false on these imports, Marshal.GetLastWin32Error does not report
		/// their failures.
		/// </summary>
		[DllImport("USER32.DLL", SetLastError=false)] public static extern int EnumWindows(EnumWindowsProc lpEnumFunc, IntPtr lParam);
		[DllImport("USER32.DLL", SetLastError=false)] public static extern bool SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);
		[DllImport("USER32.DLL", SetLastError=false)] public static extern int GetClassName(IntPtr hWnd, [Out] StringBuilder lpString, int cch);
		/// <summary>
		/// The placement object is marshalled in and back out. Its length field must already hold
		/// the structure size, which the ManagedWindowPlacement constructor sets.
		/// </summary>
		[DllImport("USER32.DLL", SetLastError=false)] public static extern uint GetWindowPlacement(uint hwnd, [In, Out] ManagedWindowPlacement lpwndpl);
		[DllImport("USER32.DLL", SetLastError=false)] public static extern uint FindWindow(string lpClassName, string lpWindowName);
		[DllImport("kernel32.dll", SetLastError=false)] public static extern bool GetVersionEx(ref OSVERSIONINFOEX osVersionInfo);
		[DllImport("USER32.DLL", SetLastError=false)] public static extern int MessageBeep(int n);
		[DllImport("KERNEL32.DLL", SetLastError=false)] public static extern int GetUserDefaultLCID();
		/// <summary>
		/// Uses the Unicode entry point by its exact name. Each length argument is the capacity, in
		/// characters, of the StringBuilder before it.
		/// </summary>
		[DllImport("UXTHEME.DLL", SetLastError=false, ExactSpelling=true, CharSet=CharSet.Unicode)]
		public static extern int GetCurrentThemeName(StringBuilder stringThemeName, int lengthThemeName,
		                                         StringBuilder stringColorName, int lengthColorName, StringBuilder stringSizeName, int lengthSizeName);	
		/// <summary>
		/// System.Drawing.Point holds two ints in the same order as the native POINT, so it can
		/// receive the position directly.
		/// </summary>
		[DllImport("user32.dll", SetLastError=false)]
		public static extern bool GetCursorPos(out Point lpPoint);
		/// <summary>
		/// Fixes the size of WIN32_FIND_DATA.cFileName.
		/// </summary>
		public const int MAX_PATH = 260;

		public class ThemeColors
		{
			public const string Normal = "NormalColor";
			public const string Metallic = "Metallic";
			public const string Olive = "HomeStead";
		}
	
		
		/// <summary>
		/// A copy of a Windows Point structure that INTEROPs well with Managed code.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		public class ManagedPt
		{
			public int x;
			public int y;

			/// <summary>
			/// Leaves both coordinates at 0.
			/// </summary>
			public ManagedPt()
			{
				// Do nothing.
			}
	
			public ManagedPt(int x, int y)
			{
				this.x = x;
				this.y = y;
			}
		}


		/// <summary>
		/// A copy of a Windows Rect structure that INTEROPs well with Managed code.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		public class ManagedRect
		{
			/// <summary>
			/// Fields follow the native RECT order of left, top, right, bottom. The last two are
			/// edges, not sizes: (10, 20, 110, 70) is 100 wide and 50 high.
			/// </summary>
			public int x;
			public int y;
			public int right;
			public int bottom;

			public ManagedRect()
			{
				// Do nothing.
			}

			public ManagedRect(int x, int y, int right, int bottom)
			{
				this.x = x;
				this.y = y;
				this.right = right;
				this.bottom = bottom;
			}
		}


		[StructLayout(LayoutKind.Sequential)]
		public class ManagedWindowPlacement
		{
			/// <summary>
			/// GetWindowPlacement needs this to equal the unmanaged size of the structure.
			/// </summary>
			public uint length;
			public uint flags;
			public uint showCmd;
			public ManagedPt minPosition;
			public ManagedPt maxPosition;
			public ManagedRect normalPosition;
	
			public ManagedWindowPlacement ()
			{
				// Marshal.SizeOf on this sequential-layout instance gives the unmanaged size.
				this.length = (uint)Marshal.SizeOf(this);
			}
		}

		/// <summary>
		/// uCommand takes an HTMLHelpCommand value cast to uint.
		/// </summary>
		[DllImport("HHCTRL.OCX", EntryPoint="HtmlHelp", CharSet=CharSet.Auto, SetLastError=false)]
		public static extern uint HTMLHelp(IntPtr hWndCaller, string pszFile, uint uCommand, int dwData);
		
		public enum HTMLHelpCommand
		{
			HH_DISPLAY_TOPIC   = 0x0000,
			HH_DISPLAY_TOC     = 0x0001,
			HH_DISPLAY_INDEX   = 0x0002,
			HH_DISPLAY_SEARCH  = 0x0003,
			HH_HELP_CONTEXT    = 0x000F,
			HH_CLOSE_ALL       = 0x0012
		}

		/// <summary>
		/// Native WORD fields map to Int16 here. GetVersionEx needs dwOSVersionInfoSize set to the
		/// struct's marshalled size before the call.
		/// </summary>
		public struct OSVERSIONINFOEX
		{
			public int dwOSVersionInfoSize;
			public int dwMajorVersion;
			public int dwMinorVersion;
			public int dwBuildNumber;
			public int dwPlatformId;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
			public string szCSDVersion;
			public Int16 wServicePackMajor;
			public Int16 wServicePackMinor;
			public Int16 wSuiteMask;
			public byte wProductType;
			public byte wReserved;
		}

		#region WIN32 File Utility APIs

		[Serializable]
		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
		public struct WIN32_FIND_DATA
		{
			public FileAttributes dwFileAttributes;
			public System.Runtime.InteropServices.ComTypes.FILETIME ftCreationTime;
			public System.Runtime.InteropServices.ComTypes.FILETIME ftLastAccessTime;
			public System.Runtime.InteropServices.ComTypes.FILETIME ftLastWriteTime;
			/// <summary>
			/// The file size is split into two 32-bit halves: size = ((ulong)nFileSizeHigh &lt;&lt;
			/// 32) | nFileSizeLow, so high 1 and low 0 is 4 GiB.
			/// </summary>
			public uint nFileSizeHigh;
			public uint nFileSizeLow;
			public uint dwReserved0;
			public uint dwReserved1;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=MAX_PATH)]
			public string cFileName;
			/// <summary>
			/// The alternate name is the short 8.3 form, which fits in 14 characters.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=14)]
			public string cAlternateFileName;
		}

		/// <summary>
		/// The returned search handle stays open until it is passed to FindClose.
		/// </summary>
		[DllImport("KERNEL32.DLL", SetLastError=true, CharSet=CharSet.Auto)]
		public static extern IntPtr FindFirstFile(string lpFileName, out WIN32_FIND_DATA lpFindFileData);

		public enum FINDEX_INFO_LEVELS
		{
			FindExInfoStandard  = 0
		}

		public enum FINDEX_SEARCH_OPS
		{
			FindExSearchNameMatch   = 0x0,
			FindExSearchLimitToDirectories  = 0x1,
			FindExSearchLimitToDevices  = 0x2
		}

		/// <summary>
		/// The find data is passed as a raw pointer, so the caller supplies and reads its own
		/// buffer.
		/// </summary>
		[DllImport("KERNEL32.DLL", SetLastError=true, CharSet=CharSet.Auto)]
		public static extern IntPtr FindFirstFileEx(string lpFileName, FINDEX_INFO_LEVELS fInfoLevelId,
			IntPtr lpFindFileData, FINDEX_SEARCH_OPS fSearchOp, IntPtr lpSearchFilter,
			uint dwAdditionalFlags);

		[DllImport("KERNEL32.DLL", SetLastError=true, CharSet=CharSet.Auto)]
		public static extern bool FindNextFile(IntPtr hFindFile, out WIN32_FIND_DATA lpFindFileData);

		[DllImport("KERNEL32.DLL", SetLastError=true, CharSet=CharSet.Auto)]
		public static extern bool FindClose(IntPtr hFindFile);

		/// <summary>
		/// pFrom and pTo are lists that end with two nulls. The marshaller adds only one, so
		/// callers append another "\0".
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
		public struct SHFILEOPSTRUCT
		{
			public IntPtr hWnd;
			[MarshalAs(UnmanagedType.U4)]
			public int wFunc;
			public string pFrom;
			public string pTo;
			public int fFlags;
			[MarshalAs(UnmanagedType.Bool)]
			public Boolean fAnyOperationsAborted;
			public IntPtr hNameMappings;
			public string lpszProgressTitle;
		}

		/// <summary>
		/// Returns 0 on success.
		/// </summary>
		[DllImport("shell32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int SHFileOperation(ref SHFILEOPSTRUCT FileOp);

		#endregion

		/// <summary>
		/// Keeps the low 16 bits of LoWord and shifts HiWord up 16 bits. MakeLong(0x1234, 1) is
		/// 0x00011234, and a LoWord of -1 contributes 0xFFFF. A HiWord of 0x8000 gives a negative
		/// int.
		/// </summary>
		public static int MakeLong(int LoWord, int HiWord)
		{
			return ((int)((((uint)(LoWord)) & 0xFFFF) | (((uint)(HiWord)) << 16)));
		}

		/// <summary>
		/// Private so the class cannot be instantiated.
		/// </summary>
		private WinAPI()
		{
		}
	}
}
