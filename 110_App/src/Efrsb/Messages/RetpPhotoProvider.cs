/*
 * Keeps one photo folder on disk for each trading lot of a procedure and lets the overridden
 * base-class operations preview, add, delete, open and export the photos in it. Each operation
 * rebuilds the folder path from the context: a procedure id, then the storage directory, then a
 * trading folder named from the sanitized date and trading id, then the lot folder. The folder can
 * hold real image files or .lnk shortcuts, which are resolved to their targets through the
 * WScript.Shell COM object. When the trading date changes, the old trading folder is moved to its
 * new name. The class also turns a JSON report buffer into a logged PDF and reads a procedure
 * record by INN.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Microsoft.CSharp.RuntimeBinder;
using valvinia.db;
using valvinia.mod.alravio.bind_ama;
using GARTARO.ActionLog.Controllers;
using GARTARO.ActionLog.Models.Db;
using GARTARO.DBHelpers;
using valvinia.mod.alravio.lot;
using App.Resources;
using Persistence;
using Reporting2;
using Reports;

namespace Efrsb.Messages
{
	public class RetpPhotoProvider : valvinia.mod.alravio.bind_ama.Tested_over_ama_db
	{
		/// <summary>
		/// Fallback procedure id for GetProcedureId when the context has no parsable ama_id;
		/// Guid.Empty means there is no fallback.
		/// </summary>
		private readonly Guid defaultProcedureId;

		public RetpPhotoProvider(IConnection connection)
			: this(connection, Guid.Empty)
		{
		}

		public RetpPhotoProvider(IConnection connection, Guid procedureId)
			: base(connection)
		{
			defaultProcedureId = procedureId;
		}

		/// <summary>
		/// Tries three sources in order: the context's ama_id parsed as a Guid, then the
		/// constructor default, then a database lookup by debtor and manager INN. For example, an
		/// ama_id of "abc" fails to parse, so a non-empty default wins even when both INNs are
		/// present.
		/// </summary>
		private Guid GetProcedureId(Контекст context)
		{
			if (context?.процедура != null && !string.IsNullOrWhiteSpace(context.процедура.ama_id) && Guid.TryParse(context.процедура.ama_id, out var result))
			{
				return result;
			}
			if (defaultProcedureId != Guid.Empty)
			{
				return defaultProcedureId;
			}
			string debtorInn = context?.процедура?.должник?.ИНН;
			string managerInn = context?.процедура?.АУ?.ИНН;
			// The lookup runs only when both INNs are present; if either is blank, control falls
			// through to the exception.
			if (!string.IsNullOrWhiteSpace(debtorInn) && !string.IsNullOrWhiteSpace(managerInn))
			{
				return FindProcedureId(debtorInn, managerInn);
			}
			throw new InvalidOperationException("Не удалось определить Ama ID процедуры.");
		}

		/// <summary>
		/// Takes the first non-deleted row for the pair. The Couple fills param_0 with the manager
		/// INN and param_1 with the debtor INN, so its argument order must match the query. Throws
		/// when no row matches.
		/// </summary>
		private Guid FindProcedureId(string debtorInn, string managerInn)
		{
			string query = "SELECT \"ama_id\" FROM \"ama\".\"proc\" WHERE \"АУ_ИНН\"=@param_0 AND \"должник_ИНН\"=@param_1 AND \"deleted\"='False' LIMIT 1;";
			Rows rows = m_connection.execute_query(query, (object)new Couple<string, string>(managerInn, debtorInn));
			if (((List<object>)rows).Count == 0)
			{
				throw new InvalidOperationException("По ИНН должника " + debtorInn + " и АУ " + managerInn + " не найдена процедура в БД.");
			}
			// The row is read dynamically, and the cast expects the ama_id column to come back as
			// a Guid.
			return (Guid)((dynamic)((List<object>)rows)[0]).ama_id;
		}

		/// <summary>
		/// Only builds the path and never creates the directory; callers that write create it
		/// themselves. Each call opens its own connection just to read the storage directory.
		/// </summary>
		private string GetLotPhotoDirectory(Контекст context)
		{
			Guid procedureId = GetProcedureId(context);
			using IDbConnection dbConnection = DbConnectionUtils.GetAndOpenConnectionByConfig();
			return Path.Combine(new DocumentStorage(dbConnection).GetDirectory(procedureId, null), GetTradingFolderName(context.дата_торгов, context.id_Trading), GetLotFolderName(context.номер_лота.ToString()));
		}

		/// <summary>
		/// Finds an existing trading folder that may use an older name. It tries the sanitized
		/// "date_id" name, then the raw "date_id" name, then any subfolder whose name ends in "_id"
		/// or "_" plus the sanitized id, ignoring case. Returns null when the base directory is
		/// empty or missing, or when nothing matches.
		/// </summary>
		private static string FindTradingDirectory(string baseDirectory, string tradingDate, string tradingId)
		{
			if (string.IsNullOrEmpty(baseDirectory))
			{
				return null;
			}
			if (!string.IsNullOrEmpty(tradingDate))
			{
				string sanitizedPath = Path.Combine(baseDirectory, GetTradingFolderName(tradingDate, tradingId));
				if (Directory.Exists(sanitizedPath))
				{
					return sanitizedPath;
				}
				string rawPath = Path.Combine(baseDirectory, tradingDate + "_" + tradingId);
				if (Directory.Exists(rawPath))
				{
					return rawPath;
				}
			}
			// The suffix scan needs a non-blank id; otherwise it would match any folder ending in
			// "_".
			if (!Directory.Exists(baseDirectory) || string.IsNullOrWhiteSpace(tradingId))
			{
				return null;
			}
			string sanitizedTradingId = DocumentStorage.SanitizeFileName(tradingId);
			string[] suffixes = new string[2]
			{
				"_" + tradingId,
				"_" + sanitizedTradingId
			};
			foreach (string directory in Directory.GetDirectories(baseDirectory))
			{
				string directoryName = Path.GetFileName(directory);
				foreach (string suffix in suffixes)
				{
					// The length check skips a bare "_" suffix, which appears when sanitizing
					// leaves the id empty.
					if (suffix.Length > 1 && directoryName.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
					{
						return directory;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// The same name builds new folders and finds current ones; changing this rule leaves
		/// existing folders reachable only through the fallbacks in FindTradingDirectory.
		/// </summary>
		private static string GetTradingFolderName(string tradingDate, string tradingId)
		{
			return DocumentStorage.SanitizeFileName(tradingDate + "_" + tradingId);
		}

		private static string GetLotFolderName(string lotNumber)
		{
			return DocumentStorage.SanitizeFileName("n:" + lotNumber);
		}

		/// <summary>
		/// Merges the source tree into the destination. Files are moved, and a name clash gets a
		/// unique name from the base helper instead of overwriting. Subfolders are merged
		/// recursively. Emptied source folders stay behind, so the caller deletes them.
		/// </summary>
		private static void MoveDirectoryContents(string sourceDirectory, string destinationDirectory)
		{
			Directory.CreateDirectory(destinationDirectory);
			string[] files = Directory.GetFiles(sourceDirectory);
			foreach (string file in files)
			{
				string fileName = Path.GetFileName(file);
				string destinationPath = Path.Combine(destinationDirectory, fileName);
				if (File.Exists(destinationPath))
				{
					destinationPath = Tested_over_ama_db.GetUniqueDestinationPath(destinationDirectory, fileName);
				}
				File.Move(file, destinationPath);
			}
			string[] directories = Directory.GetDirectories(sourceDirectory);
			foreach (string subDirectory in directories)
			{
				string subDirName = Path.GetFileName(subDirectory);
				string destinationSubDirectory = Path.Combine(destinationDirectory, subDirName);
				MoveDirectoryContents(subDirectory, destinationSubDirectory);
			}
		}

		private static bool IsAllowedExtension(string extension)
		{
			return Tested_over_ama_db.IsAllowedRetpPhotoExtension(extension);
		}

		/// <summary>
		/// Lists only the top level of the folder. It keeps files with an allowed photo extension
		/// and any .lnk file; shortcuts are not checked here, so callers resolve them. A missing
		/// folder gives an empty array.
		/// </summary>
		private static string[] GetPhotoFiles(string directory)
		{
			if (!Directory.Exists(directory))
			{
				return new string[0];
			}
			return (from x in Directory.EnumerateFiles(directory)
			let extension = Path.GetExtension(x)
			where IsAllowedExtension(extension) || extension.Equals(".lnk", StringComparison.OrdinalIgnoreCase)
			select x).ToArray();
		}

		/// <summary>
		/// Each object has two source folders, the localized header and footer names, and they are
		/// yielded lazily in that order.
		/// </summary>
		private static IEnumerable<string> GetObjectPhotoFolders(Guid procedureId, Guid objectId)
		{
			yield return StorageHelper.GetItemPath(procedureId, objectId, LocalizedPaths.GetHeaderText());
			yield return StorageHelper.GetItemPath(procedureId, objectId, LocalizedPaths.GetFooterText());
		}

		/// <summary>
		/// Unlike GetPhotoFiles, this excludes .lnk files, so only real photos become shortcut
		/// targets.
		/// </summary>
		private static string[] GetSourcePhotoFiles(string directory)
		{
			if (!Directory.Exists(directory))
			{
				return new string[0];
			}
			return (from x in Directory.EnumerateFiles(directory)
			where Tested_over_ama_db.IsAllowedRetpPhotoExtension(Path.GetExtension(x))
			select x).ToArray();
		}

		/// <summary>
		/// Late-bound COM call; it throws when the WScript.Shell ProgID cannot be found. It is used
		/// both for a new shortcut and to write over an existing file at the same path.
		/// </summary>
		private static void CreatePhotoShortcut(string shortcutPath, string targetPath)
		{
			Type shellType = Type.GetTypeFromProgID("WScript.Shell");
			if (shellType == null)
			{
				throw new InvalidOperationException("Не удалось запустить Acrobat.CAcroPathRead.");
			}
			dynamic shell = Activator.CreateInstance(shellType);
			dynamic shortcut = shell.CreateShortcut(shortcutPath);
			shortcut.TargetPath = targetPath;
			shortcut.Save();
		}

		/// <summary>
		/// True only when the file resolves to a valid photo whose full path equals the target,
		/// ignoring case.
		/// </summary>
		private static bool IsShortcutTo(string shortcutPath, string targetPath)
		{
			string resolvedPath = ResolvePhotoFile(shortcutPath);
			if (string.IsNullOrEmpty(resolvedPath))
			{
				return false;
			}
			return string.Equals(Path.GetFullPath(resolvedPath), Path.GetFullPath(targetPath), StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Checks every .lnk in the folder by its target, so a source that is already linked is
		/// found even when the shortcut has a different name.
		/// </summary>
		private static bool DirectoryHasShortcutTo(string directory, string targetPath)
		{
			if (!Directory.Exists(directory))
			{
				return false;
			}
			string fullPath = Path.GetFullPath(targetPath);
			foreach (string path in Directory.EnumerateFiles(directory, "*.lnk"))
			{
				string resolvedPath = ResolvePhotoFile(path);
				if (!string.IsNullOrEmpty(resolvedPath) && string.Equals(Path.GetFullPath(resolvedPath), fullPath, StringComparison.OrdinalIgnoreCase))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// For each object id in the context, links the photos from its header and footer folders
		/// into the lot folder as shortcuts named "{objectId}_{file}". Blank or unparsable ids are
		/// skipped. Rejection reasons go into a case-insensitive set, so a repeated reason appears
		/// once in the single warning shown after all objects.
		/// </summary>
		private void AttachObjectPhotos(Контекст context, string photoDirectory, Guid procedureId)
		{
			string[] идентификаторы_объектов_КМ = context?.идентификаторы_объектов_КМ;
			// With no object ids, nothing happens and the lot folder is not created.
			if (идентификаторы_объектов_КМ != null && идентификаторы_объектов_КМ.Length != 0)
			{
				Directory.CreateDirectory(photoDirectory);
				HashSet<string> rejectionReasons = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
				foreach (string objectIdText in идентификаторы_объектов_КМ)
				{
					if (string.IsNullOrWhiteSpace(objectIdText) || !Guid.TryParse(objectIdText, out var objectId))
					{
						continue;
					}
					foreach (string folder in GetObjectPhotoFolders(procedureId, objectId))
					{
						foreach (string sourceFile in GetSourcePhotoFiles(folder))
						{
							// The helper returns false and a reason for an unfit file; the reason
							// is kept and the file is skipped.
							if (!Tested_over_ama_db.TryGetRetpPhotoRejectionReason(sourceFile, out var reason))
							{
								rejectionReasons.Add(reason);
								continue;
							}
							// Because the check is by target, running the attach again does not
							// create duplicate shortcuts.
							if (DirectoryHasShortcutTo(photoDirectory, sourceFile))
							{
								continue;
							}
							string fileName = Path.GetFileName(sourceFile);
							string shortcutName = string.Format("{0}_{1}", objectId, fileName);
							string uniqueDestinationPath = Tested_over_ama_db.GetUniqueDestinationPath(photoDirectory, shortcutName);
							// If the helper returns a path that already exists, that file is kept
							// when it already points to this source; otherwise the shortcut is
							// written over it.
							if (!File.Exists(uniqueDestinationPath))
							{
								CreatePhotoShortcut(uniqueDestinationPath, sourceFile);
								continue;
							}
							if (IsShortcutTo(uniqueDestinationPath, sourceFile))
							{
								continue;
							}
							CreatePhotoShortcut(uniqueDestinationPath, sourceFile);
						}
					}
				}
				// This is called even when the set is empty; how an empty list is shown depends on
				// the helper.
				Tested_over_ama_db.ShowRetpPhotoRejectionWarning(rejectionReasons.ToList(), "Часть фотографий не была добавлена автоматически:", "Предупреждение");
			}
		}

		/// <summary>
		/// A non-.lnk path is returned only if the base validator accepts it. A .lnk is resolved
		/// through WScript.Shell, and its target must exist and be valid. Any failure, including a
		/// COM exception, gives null.
		/// </summary>
		private static string ResolvePhotoFile(string path)
		{
			if (!path.EndsWith(".lnk", StringComparison.OrdinalIgnoreCase))
			{
				if (!Tested_over_ama_db.IsValidRetpPhotoFile(path))
				{
					return null;
				}
				return path;
			}
			try
			{
				Type shellType = Type.GetTypeFromProgID("WScript.Shell");
				if (shellType == null)
				{
					return null;
				}
				dynamic shell = Activator.CreateInstance(shellType);
				string targetPath = shell.CreateShortcut(path).TargetPath;
				if (string.IsNullOrWhiteSpace(targetPath) || !File.Exists(targetPath))
				{
					return null;
				}
				return Tested_over_ama_db.IsValidRetpPhotoFile(targetPath) ? targetPath : null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Unpaged form: it passes a start and size of 0 to TakePhotoPage, which decides what zero
		/// means, and discards the page count.
		/// </summary>
		public override Фотография[] фотографии_для_превью(Контекст контекст, int ширина, int высота)
		{
			int out_total_pages_count;
			return фотографии_для_превью(контекст, ширина, высота, 0, 0, out out_total_pages_count);
		}

		/// <summary>
		/// Pages the raw listing first, then resolves and resizes each entry. Entries that fail to
		/// resolve or resize are dropped, so a page can hold fewer items than its size. The
		/// filename is the name in the lot folder, which is the shortcut's name for links.
		/// </summary>
		public override Фотография[] фотографии_для_превью(Контекст контекст, int ширина, int высота, int start_index, int actual_page_size, out int out_total_pages_count)
		{
			string[] pageFiles = Tested_over_ama_db.TakePhotoPage(GetPhotoFiles(GetLotPhotoDirectory(контекст)), start_index, actual_page_size, out out_total_pages_count);
			List<Фотография> list = new List<Фотография>(pageFiles.Length);
			foreach (string file in pageFiles)
			{
				string path = ResolvePhotoFile(file);
				if (!string.IsNullOrEmpty(path) && File.Exists(path))
				{
					byte[] content = Tested_over_ama_db.TryResizeToBytes(path, ширина, высота);
					if (content != null)
					{
						list.Add(new Фотография
						{
							filename = Path.GetFileName(file),
							content = content
						});
					}
				}
			}
			return list.ToArray();
		}

		/// <summary>
		/// Links the object photos, then returns the names of every entry in the lot folder,
		/// including entries that were already there, with no content.
		/// </summary>
		public override Фотография[] прикрепить_фотографии_объектов_КМ(Контекст контекст)
		{
			Guid procedureId = GetProcedureId(контекст);
			string pathDir = GetLotPhotoDirectory(контекст);
			AttachObjectPhotos(контекст, pathDir, procedureId);
			string[] files = GetPhotoFiles(pathDir);
			List<Фотография> list = new List<Фотография>(files.Length);
			foreach (string file in files)
			{
				list.Add(new Фотография
				{
					filename = Path.GetFileName(file)
				});
			}
			return list.ToArray();
		}

		/// <summary>
		/// The folder is created even when the user selects nothing. Returned names are the
		/// destination names, which can differ from the source names when a unique name was needed.
		/// </summary>
		public override Фотография[] добавить_фотографии(Контекст контекст)
		{
			string photoDirectory = GetLotPhotoDirectory(контекст);
			Directory.CreateDirectory(photoDirectory);
			string[] selectedFiles = Tested_over_ama_db.FilterManualPhotoFilesBySize(Tested_over_ama_db.SelectPhotoFilesToAdd());
			if (selectedFiles.Length == 0)
			{
				return new Фотография[0];
			}
			List<Фотография> list = new List<Фотография>(selectedFiles.Length);
			foreach (string path in selectedFiles)
			{
				string fileName = Path.GetFileName(path);
				string uniqueDestinationPath = Tested_over_ama_db.GetUniqueDestinationPath(photoDirectory, fileName);
				File.Copy(path, uniqueDestinationPath);
				list.Add(new Фотография
				{
					filename = Path.GetFileName(uniqueDestinationPath)
				});
			}
			return list.ToArray();
		}

		/// <summary>
		/// Path.GetFileName strips any directory part, so only entries directly in the lot folder
		/// can be deleted. Missing names are ignored. Deleting a shortcut removes only the link.
		/// The result is always an empty array.
		/// </summary>
		public override Фотография[] удалить_фотографии(Контекст контекст, string[] имена_файлов)
		{
			string photoDirectory = GetLotPhotoDirectory(контекст);
			foreach (string name in имена_файлов)
			{
				string fileName = Path.GetFileName(name);
				string filePath = Path.Combine(photoDirectory, fileName);
				if (File.Exists(filePath))
				{
					File.Delete(filePath);
				}
			}
			return new Фотография[0];
		}

		public override void открыть_папку_фотографий(Контекст контекст)
		{
			string photoDirectory = GetLotPhotoDirectory(контекст);
			// Creating the folder first keeps the shell open from failing for a new lot.
			Directory.CreateDirectory(photoDirectory);
			Process.Start(photoDirectory);
		}

		public override void открыть_фотографию(Контекст контекст, string имя_файла)
		{
			string photoDirectory = GetLotPhotoDirectory(контекст);
			string fileName = Path.GetFileName(имя_файла);
			string filePath = Path.Combine(photoDirectory, fileName);
			// Opens the shortcut's target when it resolves, otherwise the raw path.
			Process.Start(ResolvePhotoFile(filePath) ?? filePath);
		}

		/// <summary>
		/// Broken shortcuts and invalid files are left out, so only entries that can be exported
		/// are listed.
		/// </summary>
		public override Фотография[] подготовить_фотографии_для_этп(Контекст контекст)
		{
			string[] files = GetPhotoFiles(GetLotPhotoDirectory(контекст));
			List<Фотография> list = new List<Фотография>(files.Length);
			foreach (string file in files)
			{
				string resolvedPath = ResolvePhotoFile(file);
				if (!string.IsNullOrEmpty(resolvedPath) && File.Exists(resolvedPath))
				{
					list.Add(new Фотография
					{
						filename = Path.GetFileName(file)
					});
				}
			}
			return list.ToArray();
		}

		/// <summary>
		/// Returns at most one photo: the full bytes of the resolved target under its lot-folder
		/// name, or an empty array when it does not resolve.
		/// </summary>
		public override Фотография[] получить_фотографию_для_этп(Контекст контекст, string имя_файла)
		{
			string photoDirectory = GetLotPhotoDirectory(контекст);
			string fileName = Path.GetFileName(имя_файла);
			string resolvedPath = ResolvePhotoFile(Path.Combine(photoDirectory, fileName));
			if (string.IsNullOrEmpty(resolvedPath) || !File.Exists(resolvedPath))
			{
				return new Фотография[0];
			}
			return new Фотография[1]
			{
				new Фотография
				{
					filename = fileName,
					content = File.ReadAllBytes(resolvedPath)
				}
			};
		}

		/// <summary>
		/// An empty new date does nothing. An unchanged date only updates the context. Otherwise
		/// the old trading folder is renamed to the new name, or merged into the new folder and
		/// then deleted when the new folder already exists. The context date is set last, so the
		/// 125x125 previews read from the new folder.
		/// </summary>
		public override Фотография[] сообщить_LORDATEC_о_изменении_даты(Контекст контекст, string прежняя_дата, string новая_дата)
		{
			if (string.IsNullOrEmpty(новая_дата))
			{
				return new Фотография[0];
			}
			// An empty old date goes down the move path, where FindTradingDirectory can only use
			// the suffix scan; for example, it finds any folder ending in "_" plus the trading id.
			if (!string.IsNullOrEmpty(прежняя_дата) && прежняя_дата == новая_дата)
			{
				контекст.дата_торгов = новая_дата;
				return фотографии_для_превью(контекст, 125, 125);
			}
			Guid procedureId = GetProcedureId(контекст);
			using (IDbConnection dbConnection = DbConnectionUtils.GetAndOpenConnectionByConfig())
			{
				DocumentStorage storage = new DocumentStorage(dbConnection);
				string baseDirectory = storage.GetDirectory(procedureId, null);
				string oldDirectory = FindTradingDirectory(baseDirectory, прежняя_дата, контекст.id_Trading);
				string newDirectory = Path.Combine(baseDirectory, GetTradingFolderName(новая_дата, контекст.id_Trading));
				// Without the equality check, a folder whose old and new names are equal could be
				// moved onto itself.
				if (!string.IsNullOrEmpty(oldDirectory) && !string.Equals(oldDirectory, newDirectory, StringComparison.OrdinalIgnoreCase))
				{
					if (!Directory.Exists(newDirectory))
					{
						Directory.Move(oldDirectory, newDirectory);
					}
					else
					{
						MoveDirectoryContents(oldDirectory, newDirectory);
						Directory.Delete(oldDirectory, recursive: true);
					}
				}
			}
			контекст.дата_торгов = новая_дата;
			return фотографии_для_превью(контекст, 125, 125);
		}

		/// <summary>
		/// Reads the report path, the HTML and the two INNs from the JSON buffer. It writes the
		/// HTML into the procedure's document folder, exports it to PDF, and deletes the HTML once
		/// the PDF exists. Then it logs the action and opens the PDF. Errors from the delete and
		/// the log are swallowed, so the PDF still opens.
		/// </summary>
		public void SaveDocumentAndLog(string bufferText, Guid userId)
		{
			JObject buffer = ParseBuffer(bufferText);
			string reportPath = (string)buffer["path"];
			string html = (string)buffer["buffer"];
			string legalEntityInn = (string)buffer["procedure"]?["asbankrot"]?["asunifiedid"];
			string managerInn = (string)buffer["procedure"]?["manager"]?["asunifiedid"];
			if (string.IsNullOrWhiteSpace(reportPath) || html == null)
			{
				throw new InvalidOperationException("Буфер полей отчёта не найден. Откройте страницу \"Торги по продаже имущества\" в модуле \"1.2.2. Составление отчета о движении денежных средств\".");
			}
			if (string.IsNullOrWhiteSpace(legalEntityInn) || string.IsNullOrWhiteSpace(managerInn))
			{
				throw new InvalidOperationException("Не указан ИНН юридического лица или АУ.");
			}
			// The legal entity INN fills the debtor INN position of the lookup.
			Guid procedureId = FindProcedureId(legalEntityInn, managerInn);
			string htmlPath = null;
			string pdfPath = null;
			using (IDbConnection dbConnection = DbConnectionUtils.GetAndOpenConnectionByConfig())
			{
				DocumentStorage storage = new DocumentStorage(dbConnection);
				string documentDirectory = storage.GetDocumentDirectory(procedureId, null);
				Directory.CreateDirectory(documentDirectory);
				// The tick suffix keeps repeated saves of the same report from overwriting each
				// other.
				string htmlFileName = Path.GetFileNameWithoutExtension(reportPath) + "_" + DateTime.Now.Ticks + ".html";
				htmlPath = Path.Combine(documentDirectory, htmlFileName);
				File.WriteAllText(htmlPath, html, Encoding.UTF8);
				WordDocumentHelper.ExportPdf(htmlPath, true, false);
				// The PDF path is derived here, so it must match the name the export writes: the
				// HTML's folder and base name with a .pdf extension.
				pdfPath = Path.Combine(Path.GetDirectoryName(htmlPath), Path.GetFileNameWithoutExtension(htmlPath) + ".pdf");
				if (File.Exists(pdfPath) && File.Exists(htmlPath))
				{
					try
					{
						File.Delete(htmlPath);
						htmlPath = null;
					}
					catch (Exception)
					{
					}
				}
				if (!string.IsNullOrEmpty(pdfPath) && File.Exists(pdfPath))
				{
					try
					{
						StringBuilder stringBuilder = new StringBuilder();
						stringBuilder.AppendLine("Был сгенерирован новый отчет о движении денежных средств, размещенный в " + Path.GetFileName(pdfPath) + ".").AppendLine();
						stringBuilder.AppendLine("Путь к файлу: " + pdfPath + ".");
						ActionLogController.CreateNewRecordInDB(dbConnection, ActionLogController.GetDbModel(procedureId, userId, "", "Отчет о движении денежных средств", stringBuilder.ToString(), "", Guid.Empty, Guid.Empty, DateTime.Now, pdfPath));
					}
					catch (Exception)
					{
					}
				}
			}
			if (!string.IsNullOrEmpty(pdfPath) && File.Exists(pdfPath))
			{
				Process.Start(pdfPath);
			}
		}

		/// <summary>
		/// Accepts plain JSON object text or the same text wrapped as a JSON string literal. A
		/// leading quote triggers one unwrapping pass, turning "\"{...}\"" into "{...}" before it
		/// is parsed.
		/// </summary>
		private static JObject ParseBuffer(string bufferText)
		{
			if (string.IsNullOrWhiteSpace(bufferText))
			{
				throw new InvalidOperationException("Буфер поля отчёта пуст.");
			}
			string text = bufferText.Trim();
			if (text.Length >= 2 && text[0] == '"')
			{
				text = JsonConvert.DeserializeObject<string>(text);
			}
			return JObject.Parse(text);
		}

		/// <summary>
		/// The query and the member names come from StringTable. Both INNs are required, and they
		/// are bound in manager, debtor order. The first row's three members are cast to Guid.
		/// </summary>
		public IdHolder LoadProcedureRecord(string managerInn, string debtorInn)
		{
			if (string.IsNullOrWhiteSpace(managerInn) || string.IsNullOrWhiteSpace(debtorInn))
			{
				throw new InvalidOperationException(StringTable.ProcedureInnMissingText());
			}
			string query = StringTable.ProcedureRecordQuery();
			Rows rows = m_connection.execute_query(query, (object)new Couple<string, string>(managerInn, debtorInn));
			if (((List<object>)rows).Count == 0)
			{
				throw new InvalidOperationException("По ИНН должника " + debtorInn + " и АУ " + managerInn + " не найдена процедура в БД.");
			}
			object row = ((List<object>)rows)[0];
			IdHolder record = new IdHolder();
			record.PrimaryId = (Guid)GetRowMember(row, StringTable.CachedString748());
			record.SecondaryId = (Guid)GetRowMember(row, StringTable.CachedString742());
			record.TertiaryId = (Guid)GetRowMember(row, StringTable.AuctionIdMemberName());
			return record;
		}

		/// <summary>
		/// Dynamic member access by a name known only at run time, like ((dynamic)row).member; a
		/// missing member throws a RuntimeBinderException. A new call site is built on each call.
		/// </summary>
		private static dynamic GetRowMember(object row, string memberName)
		{
			CallSite<Func<CallSite, object, object>> site = CallSite<Func<CallSite, object, object>>.Create(Microsoft.CSharp.RuntimeBinder.Binder.GetMember(CSharpBinderFlags.None, memberName, typeof(RetpPhotoProvider), new CSharpArgumentInfo[1] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
			return site.Target(site, row);
		}
	}
}
