/*
 * Copies files into the folder given by AppConfig.k().BackupFolder(true) under names not yet
 * present there, and builds, normalizes and deletes paths in that folder. ResolveUniqueName and
 * FindFreeName pick the target name by comparing candidate full paths with the current directory
 * listing. CopyFile then writes the copy and resets its attributes. The import, copy and export
 * entry points catch every exception, show it through MessageDisplay and return null, so callers
 * treat null as failure. BrowseAndImport also returns an empty string when the dialog is
 * cancelled.
 */
using System;
using System.IO;
using System.Windows.Forms;
using AmaCore;
using App.Resources;
using App.Storage;
using DataAccess;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;
using ProjectData = Microsoft.VisualBasic.CompilerServices.ProjectData;

namespace Reports
{
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public class DocumentFiles
	{
		public DocumentFiles()
		{
		}

		/// <summary>
		/// Reads the directory afresh on every call. Each entry is a full path, which is why the
		/// callers compare against Path.Combine results.
		/// </summary>
		public static string[] ListFiles()
		{
			return Directory.GetFiles(AppConfig.k().BackupFolder(true));
		}

		/// <summary>
		/// First tries FN plus the StringTable.TS() suffix. Array.IndexOf matches the full path
		/// exactly, case-sensitively. When that name fails PathHelper2.IsValidFileName or already
		/// exists, the fallback numbers from StringTable.bNK() rather than from FN.
		/// </summary>
		public static string ResolveUniqueName(string FN)
		{
			string newTempFile = FN + StringTable.TS();
			if (PathHelper2.IsValidFileName(newTempFile) && Array.IndexOf(ListFiles(), Path.Combine(AppConfig.k().BackupFolder(true), newTempFile)) == -1) return newTempFile;

      return FindFreeName(StringTable.bNK(), ListFiles(), 1000);
    }

		/// <summary>
		/// Tries FN+"1"+suffix, FN+"2"+suffix and so on up to niteration, and returns the first
		/// candidate absent from FL. If all candidates are taken, or niteration is 0 or less, it
		/// returns FN unchanged, without the suffix and without checking FL.
		/// </summary>
		public static string FindFreeName(string FN, string[] FL, int niteration = 1000)
		{
			var stop = niteration;

			for (var i = 1; i <= stop; i++)
			{
				var newTempFile = FN + Conversions.ToString(i) + StringTable.TS();
				if (Array.IndexOf(FL, Path.Combine(AppConfig.k().BackupFolder(true), newTempFile)) == -1) return newTempFile;
			}
			return FN;
		}

		/// <summary>
		/// When temp is true the file name is joined to BackupFolder(true); otherwise it is joined
		/// to SharedFolder().
		/// </summary>
		public static string GetFullPath(string fileName, bool temp = true)
		{
			return temp ? Path.Combine(AppConfig.k().BackupFolder(true), fileName) : Path.Combine(AppConfig.k().SharedFolder(), fileName);
		}

		/// <summary>
		/// Both Replace calls act on every occurrence in the path, not only on a leading prefix.
		/// </summary>
		public static string NormalizeName(string fileName)
		{
			return GetFullPath(fileName, true).Replace(AppConfig.k().ActiveFolder(), StringTable.bNk()).Replace(StringTable.MU(), StringTable.Cw());
		}

		// Включить файл в рабочую папку под уникальным именем
		public static string ImportFile(string fileName)
		{
			try
			{
				// Operators.CompareString treats null like an empty string, so both skip the copy
				// and fall through to return null.
				if (!Operators.CompareString(fileName, string.Empty, false).Equals(0))
				{
					// Уникальное имя в рабочей папке
					var newTempFile = ResolveUniqueName(fileName);

					// Копия файла
					CopyFile(fileName, GetFullPath(newTempFile, true));

					return newTempFile;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exception = ex;
				MessageDisplay.ShowExceptionMessage(exception, null);

				ProjectData.ClearProjectError();
			}

			return null;
		}

		// Копирует файл с перекрытием без потери атрибута
		public static void CopyFile(string oldFile, string copyFile)
		{
			// Копия файла
			File.Copy(oldFile, copyFile, true);
			// Setting the attributes to Normal makes the overwritten copy lose any attributes it
			// inherited from the source.
			File.SetAttributes(copyFile, FileAttributes.Normal);
		}

		// Удалить файл по имени
		public static void DeleteFile(string fileName)
		{
			if (!Operators.CompareString(fileName, string.Empty, false).Equals(0))
				if (PathHelper2.IsValidFileName(fileName))
				{
					// File.Delete fails on a read-only file, so any attribute set other than
					// exactly Normal is reset first. A missing file throws here, and DeleteFile
					// itself catches nothing.
					if (File.GetAttributes(GetFullPath(fileName, true)) != FileAttributes.Normal) File.SetAttributes(GetFullPath(fileName, true), FileAttributes.Normal);
					File.Delete(GetFullPath(fileName, true));
				}
		}

		// вставить файл с выбором в диалоге
		public static string BrowseAndImport(string fileName)
		{
			try
			{
				// Stays empty when the dialog is cancelled, so a cancel returns "" while an
				// exception returns null.
				var fullFileName = string.Empty;

				// Показ диалога с выбором файла
				var openFileDialog = new OpenFileDialog
				{
					InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
					Filter = StringTable.bNL(),
					RestoreDirectory = true
				};

				// Действие по нажатию ОК
				if (openFileDialog.ShowDialog() == DialogResult.OK)
				{
					// Определение нового имени в рабочей папке
					fullFileName = ResolveUniqueName(fileName);

					// Копирование файла в рабочую папку под новым именем
					CopyFile(openFileDialog.FileName, GetFullPath(fullFileName, true));
				}
				return fullFileName;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exception = ex;
				MessageDisplay.ShowExceptionMessage(exception, null);

				ProjectData.ClearProjectError();
			}

			return null;
		}

		/// <summary>
		/// The source is fileName, but the unique target name is derived from newFileName. Returns
		/// only the new name within the folder.
		/// </summary>
		public static string CopyIntoFolder(string fileName, string newFileName)
		{
			try
			{
				// Определение нового имени в рабочей папке
				var fullFileName = ResolveUniqueName(newFileName);

				// Копирование файла в рабочую папку под новым именем
				CopyFile(fileName, GetFullPath(fullFileName, true));

				return fullFileName;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exception = ex;
				MessageDisplay.ShowExceptionMessage(exception, null);

				ProjectData.ClearProjectError();
			}

			return null;
		}

		// Выбор файла в диалоге
		public static string BrowseForFile()
		{
			try
			{
				// Показ диалога с выбором файла
				var openFileDialog = new OpenFileDialog
				{
					InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
					Filter = StringTable.bNL(),
					RestoreDirectory = true
				};

				// Действие по нажатию ОК
				if (openFileDialog.ShowDialog() == DialogResult.OK) return openFileDialog.FileName;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exception = ex;
				MessageDisplay.ShowExceptionMessage(exception, null);

				ProjectData.ClearProjectError();
			}

			// Reached on cancel or after an error. Either way no file is copied.
			return null;
		}

		/// <summary>
		/// When ddsItem.Z() is true, the source path is GetFullPath(ddsItem.G, ddsItem.c).
		/// Otherwise it comes from the first DocumentTable row loaded for ddsItem.I, with its
		/// Summary and Locked values as the arguments.
		/// </summary>
		public static string ExportAttachment(string fileName, CreditorRegistry.q.euz ddsItem)
		{
			try
			{
				string saveFileName;
				if (ddsItem.Z())
					saveFileName = GetFullPath(ddsItem.G, ddsItem.c);
				else
				{
					// If no row is returned, indexing [0] throws, and the catch below turns that
					// into a null result.
					var item = PageGateway.LoadPagesById(ddsItem.I).DocumentTable[0];
					saveFileName = GetFullPath(item.Summary, item.Locked);
				}

				var newTempFile = ResolveUniqueName(fileName);

				// Копия файла
				File.Copy(saveFileName, GetFullPath(newTempFile, true), true);

				// Сброс атрибута
				CommonHelpers.ClearReadOnlyAttribute(GetFullPath(newTempFile, true));

				return newTempFile;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exception = ex;
				MessageDisplay.ShowExceptionMessage(exception, null);

				ProjectData.ClearProjectError();
			}

			return null;
		}
	}
}
