/*
 * Copies files through the Windows shell by filling a ShellFileOperation with one destination path
 * per source, each inside a target folder. It also has helpers to create a folder and to test
 * whether a file can be opened, and it logs open failures through log4net.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using App.Resources;
using log4net;

namespace App.Quarters
{
	public static class ShellFileCopy
	{
		public static bool CopyFiles(IWin32Window owner, ArrayList items, string dest)
		{
			// Every element must be a string, or ToArray throws InvalidCastException.
			if (items == null)
				throw new ArgumentNullException(StringTable.BNz());

			return CopyFiles(owner, (string[])items.ToArray(typeof(string)), dest);
		}

		public static bool CopyFiles(IWin32Window owner, string[] items, string dest)
		{
			return CopyFiles(owner, items, dest, ShellFileOperation.FileOperation.Copy);
		}

		/// <summary>
		/// Pairs each source with dest plus its file name, so C:\in\a.txt with dest D:\out gives
		/// D:\out\a.txt. Two sources with the same file name map to the same destination.
		/// </summary>
		private static bool CopyFiles(IWin32Window owner, string[] items, string dest, ShellFileOperation.FileOperation operation)
		{
			ShellFileOperation fileOp = new ShellFileOperation();
			string[] to = new String[items.Length];

			for (int i = 0; i < items.Length; i++)
			{
				to[i] = Path.Combine(dest, Path.GetFileName(items[i]));
			}
			fileOp.operation = operation;
			// A null owner passes a zero handle, so the shell gets no parent window.
			fileOp.owner = owner != null ? owner.Handle : IntPtr.Zero;
			fileOp.sources = items;
			fileOp.destinations = to;

			return fileOp.Execute();
		}

		public static void EnsureDirectory(string path)
		{
			if (!Directory.Exists(path))
			{
				Directory.CreateDirectory(path);
			}
		}

		public static bool CanOpenFile(string fileName)
		{
			try
			{
				// FileMode.Open without an access argument asks for read and write access. An
				// access denial, a missing file or a locked file returns false.
				using (new FileStream(fileName, FileMode.Open))
				{}
			}
			catch (UnauthorizedAccessException ex)
			{
				Log.ErrorFormat(ex.Message);
				return false;
			}
			catch (IOException ex)
			{
				Log.ErrorFormat(ex.Message);
				return false;
			}

			return true;
		}

		private static readonly ILog Log = LogManager.GetLogger(typeof (ShellFileCopy));
	}
}
