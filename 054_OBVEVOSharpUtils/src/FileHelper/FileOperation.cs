/*
 * Copies files through a shell file operation and offers two small file-system helpers. Both
 * CopyFiles overloads end in DoFileOperation. It maps every source path to a same-named file in
 * one destination folder, fills a ShellFileOperation and returns the result of its DoOperation.
 * CreateIfNotExist and IsFileLocked stand alone and share only the class logger.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using log4net;

namespace OBVEVO.SharpUtils.FileHelper
   {
   using System.IO;

   public static class FileOperation
      {
      #region Static Members

      private static readonly ILog logger = LogManager.GetLogger(typeof(FileOperation));

      public static bool CopyFiles(IWin32Window form, ArrayList files, string destination)
         {
         if (files == null)
            {
            throw new ArgumentNullException("files");
            }

         // The typed ToArray throws InvalidCastException if any element of the list is not a
         // string.
         return CopyFiles(form, (string[])files.ToArray(typeof(string)), destination);
         }

      public static bool CopyFiles(IWin32Window form, string[] files, string destination)
         {
         return DoFileOperation(form, files, destination, ShellFileOperation.FileOperations.FO_COPY);
         }

      private static bool DoFileOperation(IWin32Window owner,
                                           string[] source,
                                           string destinatinPath,
                                           ShellFileOperation.FileOperations operationType)
         {
         var shellFileOperation = new ShellFileOperation();

         // Each target keeps only the source file name, so "C:\a\x.txt" with "D:\out" becomes
         // "D:\out\x.txt". Two sources with the same name in different folders map to the same
         // target.
         var destination = new string[source.Length];

         for (int i = 0; i < source.Length; i++)
            {
            destination[i] = Path.Combine(destinatinPath, Path.GetFileName(source[i]));
            }

         shellFileOperation.Operation = operationType;
         // Without an owner window the operation gets IntPtr.Zero as its window handle.
         shellFileOperation.OwnerWindow = owner != null ? owner.Handle : IntPtr.Zero;
         shellFileOperation.SourceFiles = source;
         shellFileOperation.DestFiles = destination;

         return shellFileOperation.DoOperation();
         }

      public static void CreateIfNotExist(string path)
         {
         if (!Directory.Exists(path))
            {
            // CreateDirectory also creates any missing parent folders.
            Directory.CreateDirectory(path);
            }
         }

      /// <summary>
      /// Returns true when the file opens for reading and writing, and false when access is
      /// denied, the file is missing or another process holds it.
      /// </summary>
      public static bool IsFileLocked(string strSourcePath)
         {
         try
            {
            // The stream is disposed at once, so no handle stays open after the check.
            using (new FileStream(strSourcePath, FileMode.Open)) return true;
            }
         catch (UnauthorizedAccessException e)
            {
            logger.ErrorFormat(e.Message);
            return false;
            }
         catch (IOException e)
            {
            // FileNotFoundException and DirectoryNotFoundException derive from IOException, so a
            // missing file or folder lands here. Other exceptions, such as one for an empty path,
            // propagate to the caller.
            logger.ErrorFormat(e.Message);
            return false;
            }
         }

      #endregion
      }
   }
