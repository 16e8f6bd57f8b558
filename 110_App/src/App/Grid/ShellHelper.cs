/*
 * Shell tasks built on NativeMethods: deleting a path through ShFileOperation, checking a folder
 * for subfolders with a FindFirstFile/FindNextFile loop, opening paths through shell execute, and
 * bringing forward a window found by its title.
 */
namespace App.Grid
{
    using App.Resources;
    using System;
    using System.Diagnostics;
    using System.IO;

    public sealed class ShellHelper
    {
        public static bool TryDelete(string path)
        {
            // The struct is a local value, so fields not set below keep their defaults. Success
            // means only that ShFileOperation returned 0.
            NativeMethods.FileOperation operation = default(NativeMethods.FileOperation);
            operation.Owner = IntPtr.Zero;
            operation.Operation = 3;
            operation.SourcePath = path + StringTable.Kk();
            operation.DestinationPath = StringTable.Kk();
            operation.Flags = 80;
            operation.NameMappings = IntPtr.Zero;
            operation.ProgressTitle = null;
            return (NativeMethods.ShFileOperation(ref operation) == 0);
        }

        public static bool HasSubdirectories(string path)
        {
            NativeMethods.FindData findData;
            IntPtr handle = NativeMethods.FindFirstFile(Path.Combine(path, StringTable.LocalText433()), out findData);
            if (!handle.Equals(IntPtr.Zero))
            {
                try
                {
                    do
                    {
                        // The do-while tests the entry from FindFirstFile before FindNextFile
                        // fetches more. Entries named StringTable.BJ() or StringTable.KL() are
                        // skipped even when they are directories.
                        if (((findData.FileName != StringTable.BJ()) && (findData.FileName != StringTable.KL())) && ((findData.Attributes & FileAttributes.Directory) != 0))
                        {
                            return true;
                        }
                    }
                    while (NativeMethods.FindNextFile(handle, out findData));
                }
                finally
                {
                    // Also runs on the early return inside the loop, so the search handle is
                    // closed either way.
                    NativeMethods.FindClose(handle);
                }
            }
            return false;
        }

        public static void OpenPath(string path)
        {
            // With UseShellExecute the path opens in its associated program; any exception from
            // Process.Start reaches the caller.
            Process.Start(new ProcessStartInfo(path) { UseShellExecute = true });
        }

        public static void OpenWithArguments(string path, string arguments)
        {
            Process.Start(new ProcessStartInfo(path) { Arguments = arguments, UseShellExecute = true });
        }

        private static uint FindWindowHandle(string windowName)
        {
            // A null class name makes FindWindow match on the window title alone.
            uint handle = NativeMethods.FindWindow(null, windowName);
            if (handle > 0)
            {
                return handle;
            }
            return 0;
        }

        public static void ActivateWindow(string windowName)
        {
            uint handle = FindWindowHandle(windowName);
            if (handle != 0)
            {
                NativeMethods.WindowPlacement placement = new NativeMethods.WindowPlacement();
                NativeMethods.GetWindowPlacement(handle, placement);
                // Only one branch runs. For ShowCmd 2 the window gets ShowWindow with 3 or 1,
                // chosen by Flags, and no SetForegroundWindow call.
                if (placement.ShowCmd == 2)
                {
                    int command = (placement.Flags == 2) ? 3 : 1;
                    NativeMethods.ShowWindow(handle, command);
                }
                else
                {
                    NativeMethods.SetForegroundWindow(handle);
                }
            }
        }

        private ShellHelper()
        {
        }
    }
}
