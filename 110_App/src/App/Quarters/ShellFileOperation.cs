/*
 * Wraps SHFileOperation. Callers set the public fields (operation, owner window, option flags,
 * title, sources and destinations) and then call Execute. Execute packs the path arrays into
 * unmanaged Unicode lists, runs the operation and afterwards notifies the shell of changes. It
 * reports success only when the call returned zero and nothing was aborted.
 */
using System;
using System.Runtime.InteropServices;
using App.Resources;

namespace App.Quarters
{
	public class ShellFileOperation
	{
		public FileOperation operation;
		public IntPtr owner;
		public FileOperationOptions options;
		public string progressTitle;
		public string[] sources;
		public string[] destinations;

		public ShellFileOperation()
		{
			operation = FileOperation.Copy;
			owner = IntPtr.Zero;
			// MultiDestFiles pairs each destination entry with the source at the same index, which
			// is how ShellFileCopy fills destinations.
			options = FileOperationOptions.MultiDestFiles | FileOperationOptions.AllowUndo | FileOperationOptions.NoConnectedElements | FileOperationOptions.WantNukeWarning;
			progressTitle = StringTable.ao();
		}

		public bool Execute()
		{
			NativeShell.FileOperationInfo info = new NativeShell.FileOperationInfo();
			info.Hwnd = owner;
			info.Function = (int) operation;

			// Each array becomes one string with the Kk() separator after every path and one more
			// at the end, and that string is then copied to unmanaged memory for the native call.
			string source = ToNullTerminatedString(sources);
			string dest = ToNullTerminatedString(destinations);
			info.From = Marshal.StringToHGlobalUni(source);
			info.To = Marshal.StringToHGlobalUni(dest);
			// Every option value fits in the low 16 bits, so the ushort cast keeps all the flags.
			info.Flags = (ushort) options;
			info.ProgressTitle = progressTitle;
			info.Aborted = 0;
			info.NameMappings = IntPtr.Zero;

			int result = NativeShell.SHFileOperation(ref info);

			// Sent after every call, even a failed one; int.MaxValue equals
			// ShellChangeEvents.AllEvents.
			NativeShell.SHChangeNotify(int.MaxValue, 3, IntPtr.Zero, IntPtr.Zero);

			// A nonzero result is a shell error code, and a nonzero Aborted means part of the
			// operation was cancelled.
			if (result != 0)
				return false;

			if (info.Aborted != 0)
				return false;

			return true;
		}

		/// <summary>
		/// The result is ao() followed by a, Kk(), b, Kk(), Kk() for two paths a and b; a null
		/// array returns only ao().
		/// </summary>
		private string ToNullTerminatedString(string[] files)
		{
			string result = StringTable.ao();
			if (files == null)
				return StringTable.ao();
			for (int i = 0; i < files.Length; i++)
			{
				result = result + files[i] + StringTable.Kk();
			}
			result = result + StringTable.Kk();
			return result;
		}

		/// <summary>
		/// The numeric value is passed as the function code in FileOperationInfo.
		/// </summary>
		public enum FileOperation : int
		{
			Move = 1,
			Copy = 2,
			Delete = 3,
			Rename = 4
		}

		[Flags]
		public enum ShellChangeEvents : uint
		{
			Rename = 0x00000001,
			Create = 0x00000002,
			Delete = 0x00000004,
			MakeDirectory = 0x00000008,
			RemoveDirectory = 0x00000010,
			MediaInserted = 0x00000020,
			MediaRemoved = 0x00000040,
			DriveRemoved = 0x00000080,
			DriveAdded = 0x00000100,
			NetShare = 0x00000200,
			NetUnshare = 0x00000400,
			Attributes = 0x00000800,
			UpdateDirectory = 0x00001000,
			UpdateItem = 0x00002000,
			ServerDisconnect = 0x00004000,
			UpdateImage = 0x00008000,
			DriveAddedGui = 0x00010000,
			RenameFolder = 0x00020000,
			FreeSpace = 0x00040000,
			ExtendedEvent = 0x04000000,
			AssocChanged = 0x08000000,
			ComboLow = 0x0002381F,
			ComboHigh = 0x0C0581E0,
			AllEvents = 0x7FFFFFFF,
			Interrupt = 0x80000000
		}

		[Flags]
		public enum FileOperationOptions : int
		{
			/// <summary>
			/// Combinable bits, stored in the structure's Flags field.
			/// </summary>
			MultiDestFiles = 0x0001,
			ConfirmMouse = 0x0002,
			Silent = 0x0004,
			RenameOnCollision = 0x0008,
			NoConfirmation = 0x0010,
			WantMappingHandle = 0x0020,
			AllowUndo = 0x0040,
			FilesOnly = 0x0080,
			SimpleProgress = 0x0100,
			NoConfirmMkDir = 0x0200,
			NoErrorUi = 0x0400,
			NoCopySecurity = 0x0800,
			NoRecursion = 0x1000,
			NoConnectedElements = 0x2000,
			WantNukeWarning = 0x4000,
			NoRecurseReparse = 0x8000
		}

		public enum ShellFolderFlags : int
		{
			None = 0,
			One = 1,
			Two = 2,
			Three = 3,
			Five = 5,
			Six = 6,
			Max255 = 255,
			Offset4096 = 4096,
			Offset8192 = 8192
		}
	}
}
