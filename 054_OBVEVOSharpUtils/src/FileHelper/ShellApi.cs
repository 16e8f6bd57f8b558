/*
 * Declares shell32 entry points and the structure they need for platform invoke: running a shell
 * verb on a file, performing a shell file operation and sending a change notification.
 */
using System;
using System.Resources;
using System.Runtime.InteropServices;

namespace OBVEVO.SharpUtils.FileHelper
   {
   public class ShellApi
      {
      public delegate int BrowseCallbackProc(IntPtr hwnd, int uMsg, int lParam, int lpData);

      /// <summary>
      /// Field order and types mirror the native structure, using sequential layout and Unicode
      /// strings, so reordering fields breaks the call. pFrom and pTo are raw pointers, so the
      /// caller must supply unmanaged buffers holding the path lists.
      /// </summary>
      [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
      public struct SHFILEOPSTRUCT
         {
         public IntPtr hwnd;
         public int wFunc;
         public IntPtr pFrom;
         public IntPtr pTo;
         public int fFlags;
         public int fAnyOperationsAborted;
         public IntPtr hNameMappings;
         [MarshalAs(UnmanagedType.LPWStr)]
         public string lpszProgressTitle;
         }

      /// <summary>
      /// All string arguments are marshalled as ANSI strings.
      /// </summary>
      [DllImport("shell32.dll", EntryPoint = "ShellExecute")]
      public static extern IntPtr ShellExecute(
         IntPtr hwnd,
         [MarshalAs(UnmanagedType.LPStr)] string lpOperation,
         [MarshalAs(UnmanagedType.LPStr)] string lpFile,
         [MarshalAs(UnmanagedType.LPStr)] string lpParameters,
         [MarshalAs(UnmanagedType.LPStr)] string lpDirectory,
         int nShowCmd
         );

      /// <summary>
      /// The structure is passed by reference as a pointer; a zero return means success.
      /// </summary>
      [DllImport("shell32.dll", EntryPoint = "SHFileOperation", CharSet = CharSet.Unicode)]
      public static extern int SHFileOperation(ref SHFILEOPSTRUCT lpFileOp);

      [DllImport("shell32.dll", EntryPoint = "SHChangeNotify")]
      public static extern void SHChangeNotify(int wEventId, int uFlags, IntPtr dwItem1, IntPtr dwItem2);
      }
   }
