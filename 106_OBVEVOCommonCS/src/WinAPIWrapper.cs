/*
 * Turns WinAPI declarations into single calls. They cover moving a file to the recycle bin,
 * checking a folder for subfolders, launching files through the shell, and restoring or bringing
 * forward a top-level window found by its title. GetWindowHandle feeds ActivateWindow, and the
 * other methods stand alone.
 */
namespace OBVEVO.Common.CS
{
	using System;
	using System.Windows.Forms;
	using System.IO;
	using System.Diagnostics;

	/// <summary>
	/// A utility class/wrapper for WinAPI calls
	/// </summary>
	public sealed class WinAPIWrapper
	{

        private WinAPIWrapper()
		{
		}

		public static bool DeleteToRecycleBin(string filename)
		{
			WinAPI.SHFILEOPSTRUCT fileop = new WinAPI.SHFILEOPSTRUCT();
			fileop.hWnd = IntPtr.Zero;
			fileop.wFunc = WinAPI.FO_DELETE;
			// The appended "\0" gives the double-null ending SHFileOperation needs. FOF_ALLOWUNDO
			// sends the file to the recycle bin, and FOF_NOCONFIRMATION skips the prompt.
			fileop.pFrom = filename + "\0";
			fileop.pTo = "\0";
			fileop.fFlags = WinAPI.FOF_NOCONFIRMATION | WinAPI.FOF_ALLOWUNDO;
			fileop.hNameMappings = IntPtr.Zero;
			fileop.lpszProgressTitle = null;
			int ret = WinAPI.SHFileOperation(ref fileop);

			return (ret == 0);
		}

		public static bool HasSubfolders(string FolderName)
		{
			WinAPI.WIN32_FIND_DATA finddata = new WinAPI.WIN32_FIND_DATA();
			// Lists every entry matching FolderName\*.* and stops at the first real directory. The
			// finally block closes the search handle even on that early return.
			IntPtr hFile = WinAPI.FindFirstFile(Path.Combine(FolderName, "*.*"), out finddata);

			if (hFile.Equals(IntPtr.Zero) == false)
			{
				try
				{
					do
					{
						// The "." and ".." entries are directories too, so they must be skipped or
						// every folder would appear to have subfolders.
						if (finddata.cFileName != "." && finddata.cFileName != ".." && (finddata.dwFileAttributes & FileAttributes.Directory) != 0)
							return true;
					} while (WinAPI.FindNextFile(hFile, out finddata));
				}
				finally
				{
					WinAPI.FindClose(hFile);
				}
			}
			return false;
		}

		public static void ShellExecute(string FileName)
		{
			System.Diagnostics.Process.Start(new ProcessStartInfo(FileName) { UseShellExecute = true });
		}

		public static void ShellExecute(string path, string arguments)
		{
			System.Diagnostics.Process.Start(new ProcessStartInfo(path) {Arguments = arguments, UseShellExecute = true });
		}

		private static uint GetWindowHandle(string processName)
		{
			// With a null class name, FindWindow matches on the window title alone.
			uint hndl = WinAPI.FindWindow(null, processName);

			if (hndl <= 0)
				return 0;

			return hndl;
		}

		public static void ActivateWindow(string windowName)
		{
			uint instance = GetWindowHandle(windowName);

			if (instance == 0)
				return;

			WinAPI.ManagedWindowPlacement placement = new WinAPI.ManagedWindowPlacement();
			WinAPI.GetWindowPlacement(instance, placement);

			// A minimized window is restored, maximized again when its flags equal
			// WPF_RESTORETOMAXIMIZED. Any other window is only brought to the foreground.
			if (placement.showCmd == WinAPI.SW_SHOWMINIMIZED)
			{
				int windowOperation = placement.flags == WinAPI.WPF_RESTORETOMAXIMIZED ? WinAPI.SW_MAXIMIZE : WinAPI.SW_SHOWNORMAL;
				WinAPI.ShowWindow(instance, windowOperation);
			}
			else
			{
				WinAPI.SetForegroundWindow(instance);
			}
		}
	}
}
