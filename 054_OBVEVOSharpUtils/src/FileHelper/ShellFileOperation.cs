using System;
using System.Runtime.InteropServices;

namespace OBVEVO.SharpUtils.FileHelper
   {
   /// <summary>
   /// Копирование, перенос, удаление файлов средствами оболочки Windows (SHFileOperation), с её окном хода операции.
   /// </summary>
   public class ShellFileOperation
      {
      public enum FileOperations
         {
         FO_MOVE = 1,
         FO_COPY = 2,
         FO_DELETE = 3,
         FO_RENAME = 4
         }

      public FileOperations Operation { get; set; }

      public IntPtr OwnerWindow { get; set; }

      public string[] SourceFiles { get; set; }

      public string[] DestFiles { get; set; }

      /// <summary>
      /// True when the shell did the whole operation; false on an error or when the user aborted it.
      /// </summary>
      public bool DoOperation()
         {
         var op = new ShellApi.SHFILEOPSTRUCT
            {
            hwnd = OwnerWindow,
            wFunc = (int)Operation,
            pFrom = Marshal.StringToHGlobalUni(NameList(SourceFiles)),
            pTo = Marshal.StringToHGlobalUni(NameList(DestFiles)),
            fFlags = 0x0001 // FOF_MULTIDESTFILES: one target name for each source
            };
         try
            {
            return ShellApi.SHFileOperation(ref op) == 0 && op.fAnyOperationsAborted == 0;
            }
         finally
            {
            Marshal.FreeHGlobal(op.pFrom);
            Marshal.FreeHGlobal(op.pTo);
            }
         }

      /// <summary>
      /// Names separated by a null character, the list ended by two.
      /// </summary>
      private static string NameList(string[] names)
         {
         return names == null ? "\0" : string.Join("\0", names) + "\0\0";
         }
      }
   }
