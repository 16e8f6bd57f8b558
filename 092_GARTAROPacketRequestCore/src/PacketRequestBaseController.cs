/*
 * Generates a debtor's packet-request documents. Request content is rendered to HTML, converted by
 * the bridge into files of the chosen extension, optionally merged with scanned attachments, and
 * then saved, printed or packed into a ZIP archive. Dialogs, conversion, settings and user logging
 * go through the injected bridge. Procedure, manager and debtor records are read through the three
 * DAOs using ids the bridge supplies. The save, ZIP and print paths set
 * DocumentNameHelper.DateTimeNow from the bridge before naming files, stage work in temp folders
 * they delete afterwards, and report failures through the bridge and the log, returning false or
 * null instead of throwing.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using log4net;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Data.Interfaces;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.SaveToPathDocument;
using OBVEVO.Domain.Search;
using System.Collections.Generic;
using GARTARO.PacketRequest.Core.UnionPacketRequest;
using GARTARO.Documents;
using System.Diagnostics;
using System.Threading.Tasks;
using GARTARO.PacketRequest.Forms.Interfaces;

namespace GARTARO.PacketRequest.Core
{
	/// <summary>
	/// Subclasses supply the default path, templates, envelopes, mail-out and statistics. They may
	/// override GetTempPDFWithAttachmentsPathList and ProcessAttachmentsZIP to attach extra files
	/// to generated PDFs.
	/// </summary>
	public abstract class PacketRequestBaseController : IPacketRequestController
	{
		private readonly ILog _log = LogManager.GetLogger(typeof (PacketRequestBaseController));

		/// <summary>
		/// These DAOs are queried on each call with ids read from the bridge (ManProcId, ManagerId,
		/// DebtorId); no record is cached in this class.
		/// </summary>
		protected readonly IDebtorDAO<DebtorInfo> _debtorDAO;
		protected readonly IManagerDAO<ManagerInfo> _managerDAO;
		protected readonly IManagerProcedureDAO<ManagerProcedureInfo> _managerProcedureDAO;

		protected readonly IPacketRequestBridge _bridge;
		/// <summary>
		/// Statistic names passed to SendStatistic. In this class only SAVE_AS_ZIP is sent; the
		/// others are available to subclasses.
		/// </summary>
		protected const string PRINT_MARK = "SendPrintMark";
		protected const string SAVE_AS_DOC_MARK = "SendSaveAsDocMark";
		protected const string SAVE_AS_PDF_MARK = "SendSaveAsPdfMark";
		protected const string PERSON_LIST_FOCUSED_MARK = "SendPersonListFocusedMark";
		protected const string SAVE_AS_ZIP = "SendSaveAsZipMark";

		protected PacketRequestBaseController(IDebtorDAO<DebtorInfo> debtorDAO, IManagerDAO<ManagerInfo> managerDAO, IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO, IPacketRequestBridge bridge)
		{
			_bridge = bridge;
			_managerDAO = managerDAO;
			_managerProcedureDAO = managerProcedureDAO;
			_debtorDAO = debtorDAO;
		}

		public bool GetSupportIsActive() => _bridge.GetSupportIsActive();
		public bool GetIsLite() => _bridge.GetIsLite();

		public string OpenFolderDialog(string folderName)
		{
			// A null or empty folder name falls back to the subclass's default path before the
			// dialog opens.
			if (string.IsNullOrEmpty(folderName))
				folderName = GetDefaultPath();
			
			return _bridge.OpenFolderDialog(folderName);
		}

		public void OpenFolder(string folderName)
		{
			// Forward slashes become backslashes and surrounding spaces are trimmed, so
			// "C:/Docs/Out " becomes "C:\Docs\Out".
			folderName = folderName.Replace("/", "\\").Trim();
			if (!Directory.Exists(folderName))
			{
				// The alert runs on a background task, so OpenFolder returns at once without
				// waiting for the user to close it.
				Task.Run(() => 
				{
					_bridge.ShowAlert("Заданная директория не существует! Директория будет создана при генерации. Вы можете выбрать существующую директорию в ручном режиме!");
				});				
				return;
			}

			// Starting a process with a folder path opens that folder in the shell's file browser.
			Process.Start(folderName);
		}

		public void OpenProcedureDocCopy()
		{
			var mp = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);

			// A procedure without a start date opens nothing.
			if (!mp.StartDate.HasValue)
				return;

			_bridge.OpenProcedureDocCopy(mp.OpenProcedureDocCopyId, mp.StartDate);
		}

		public SearchSettings GetSearchOptions() => _bridge.GetSearchOptions();

		public void ShowAlert(string message) => _bridge.ShowAlert(message);
		public bool ShowCustomMessageBox(string message, string button1, string button2) => _bridge.ShowCustomMessageBox(message, button1, button2);
		public bool ShowYesNo(string message) => _bridge.ShowYesNo(message);

		public string ShowDigitalSignatureDialog(string pathToSave) => _bridge.ShowDigitalSignatureDialog(pathToSave);
		public PacketRequestKind OpenPacketRequestKindForm(PacketRequestKind requestKind = PacketRequestKind.KO) => _bridge.OpenPacketRequestKindForm(requestKind);

		public abstract void CreateMailOut(RequestInfo[] requestInfos);

		public abstract string GetDefaultPath();

		public abstract void PrintEnvelopes(OrganizationInfo[] orgInfoArray, int typeAddress = -1);

		public abstract void SendStatistic(string markName);

		public abstract string GetRequestTemplate(RequestInfo requestInfo, string procType = "");

		public abstract bool TemplateExists(PersonInfo person, string requestType, string procType = "");

		public virtual bool SaveDocumentAs(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null)
		{
			// DateTimeNow is static on the helper, so it must be set before PrepareFolderPath and
			// the name building that follows.
			DocumentNameHelper.DateTimeNow = _bridge.DateTimeNow;
			DocumentNameHelper.PrepareFolderPath(saveToPathInfo);

			// A null callback is replaced with a no-op so every later progress call can be made
			// unconditionally.
			generationLogCallback = generationLogCallback ?? (_ => { });
			generationLogCallback("Формируем html файлы...");
			var shortProcedureName = DocumentNameHelper.GetShortProcedureName(_managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId));
			var documentsDictionary = DocumentNameHelper.GetDocFileNameToContent(debtor, requestsInfoArray, saveToPathInfo, shortProcedureName, headerForWord, styles);

			// SaveDocuments has already reported its own error when it returns null, so only false
			// is returned here.
			var resultList = SaveDocuments(documentsDictionary, saveToPathInfo.PathToSave, saveToPathInfo.Extension, saveToPathInfo.SaveAsOne, settings.IsAttachManagerSign, generationLogCallback);
			if (resultList == null)
				return false;
			
			if (saveToPathInfo.OpenAfterSave)
			{
				// Explorer opens with the last saved file selected; "last" follows the enumeration
				// order of SaveDocuments' result.
				Process.Start("explorer.exe", "/select, \"" + resultList.Last() + "\"");
			}

			return true;
		}

		/// <summary>
		/// Writes each document's HTML to a temp file and has the bridge convert each one to its
		/// destination path. It then logs the generation and deletes the temp folders. Returns the
		/// destination paths, or null after any exception, which is shown to the user and logged.
		/// </summary>
		protected IEnumerable<string> SaveDocuments(IDictionary<string, string> documentsDictionary, string pathToSave,
			string extension, bool saveAsOne, bool isAttachManagerSign, Action<string> generationLogCallback = null)
		{
			generationLogCallback = generationLogCallback ?? (_ => { });
			try
			{
				// A blank extension is rejected before any temp file is written; the catch below
				// turns this into a null result.
				if (string.IsNullOrWhiteSpace(extension))
					throw new ArgumentException("Недопустимое значение параметра!", nameof(extension));

				generationLogCallback("Сохраняем html файлы во временную папку..");
				// The new dictionary maps temp HTML path to final path. If two temp paths were
				// equal, ToDictionary would throw, and the catch would return null.
				var dictionaryWithTempPaths = documentsDictionary.ToDictionary(pair =>
				{
					var htmlPath = _bridge.CreateTempHtml(pair.Value, isAttachManagerSign, pair.Key);
					// Backslashes are doubled in the logged text, so C:\t\a.html is logged as
					// C:\\t\\a.html.
					generationLogCallback($"Сохранили html по пути: {htmlPath.Replace("\\", @"\\")}");
					return htmlPath;
				}, pair =>
				{
					// The key's extension is swapped. Key "Request.html" with extension "pdf"
					// gives pathToSave\Request.pdf, which CheckFilePathExist then turns into the
					// path actually used.
					var path = Path.Combine(pathToSave, Path.ChangeExtension(pair.Key, extension));
					return DocumentNameHelper.CheckFilePathExist(path);
				});

				// The output folder is created after the temp files and before conversion writes
				// into it.
				Directory.CreateDirectory(pathToSave);

				generationLogCallback($"Конвертируем в {extension.ToUpper()} {(saveAsOne ? "пакетно" : "отдельными файлами")}...");

				_bridge.ConvertHtmlDocuments(dictionaryWithTempPaths, extension, () => false, generationLogCallback);

				generationLogCallback("Добавляем информацию о генерации документа в журнал действий пользователя");
				_bridge.WriteUserLogAboutDocs(dictionaryWithTempPaths);

				generationLogCallback("Удаляем временные файлы...");
				// This removes the whole folder containing each temp HTML file, not just the file
				// itself.
				SafeClearParentDirectoriesOfFiles(dictionaryWithTempPaths.Keys);

				return dictionaryWithTempPaths.Values;
			}
			catch (Exception err)
			{
				_bridge.Alert_ErrorMessage(err);
				_log.Error($"Возникла ошибка при формировании документов в {extension?.ToLower()}", err);
				return null;
			}
		}

		/// <summary>
		/// Builds the same documents as SaveDocumentAs, but into a GUID-named temp folder. It then
		/// merges attachments, signs the files, packs them with a generated spreadsheet into
		/// PathToSave\&lt;archive name&gt;.zip, and finally launches the MIRENOR utility on the
		/// result.
		/// </summary>
		public bool SaveDocumentAsZip(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null)
		{
			try
			{
				DocumentNameHelper.DateTimeNow = _bridge.DateTimeNow;
				SendStatistic(SAVE_AS_ZIP);
				DocumentNameHelper.PrepareFolderPath(saveToPathInfo);

				generationLogCallback("Начинаем формировать html файлы...");

				var shortProcedureName = DocumentNameHelper.GetShortProcedureName(_managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId));
				var documentsDictionary = DocumentNameHelper.GetDocFileNameToContentForZip(debtor, requestsInfoArray, saveToPathInfo, shortProcedureName, headerForWord, styles);

				// The unique GUID folder keeps each run's converted files apart; its ZIP-Archive
				// subfolder is the conversion target that the archive is later built from.
				var tempPath = Path.GetTempPath();
				var tempArchiveDirectoryName = Guid.NewGuid().ToString();
				var tempArchiveDirectory = Path.Combine(tempPath, tempArchiveDirectoryName);
				var zipDocuments = Path.Combine(tempArchiveDirectory, "ZIP-Archive");

				var results = SaveDocuments(documentsDictionary, zipDocuments, saveToPathInfo.Extension, saveToPathInfo.SaveAsOne, settings.IsAttachManagerSign, generationLogCallback);
				if (results == null)
					return false;

				// Attachments are merged before CreateDocsSign runs on the same paths, so signing
				// receives the merged files.
				ProcessAttachmentsZIP(debtor, requestsInfoArray, saveToPathInfo, settings, results, generationLogCallback);
				_bridge.CreateDocsSign(results, saveToPathInfo.CertificateSerialNumber, generationLogCallback);

				generationLogCallback("Формируем XLSX-файл и ZIP-Архив для онлайн отправки писем...");

				var archiveName = DocumentNameHelper.GetArchiveName(debtor, requestsInfoArray, shortProcedureName);
				// For an archive name "X", the archive is written to PathToSave\X.zip.
				var newZipPath = Path.Combine(saveToPathInfo.PathToSave, archiveName + ".zip");

				// Names and converted paths are paired by position, which relies on the results
				// enumerating in the same order as documentsDictionary.
				var resultsDictionary = documentsDictionary.Zip(results, (pair, docPath) => new KeyValuePair<string, string>(pair.Key, docPath));
				// If no manager is found, the address passed to the archive builder is null rather
				// than an error.
				var manager = _managerDAO.GetManagerById(_bridge.ManagerId);

				Directory.CreateDirectory(saveToPathInfo.PathToSave);
				_bridge.CreateMIRENORArchive(resultsDictionary, requestsInfoArray, manager?.CorrespondAddress?.полныйАдрес, zipDocuments, newZipPath);

				generationLogCallback("Удаляем временные файлы...");
				// Cleanup happens after the archive is built because CreateMIRENORArchive reads the
				// documents from zipDocuments.
				SafeClearParentDirectoriesOfFiles(results);
				
				// The utility is started only after cleanup, pointing at the finished archive in
				// PathToSave.
				_bridge.TryStartMIRENORUtil(newZipPath, generationLogCallback);

				if (saveToPathInfo.OpenAfterSave)
					Process.Start(newZipPath);
			}
			catch (Exception err)
			{
				_bridge.Alert_ErrorMessage(err);
				_log.Error("Возникла ошибка при формировании Zip-архива для отправки через сервис \"Отправка\" Почты России", err);
				return false;
			}

			return true;
		}

		/// <summary>
		/// The default returns an empty map, which makes ProcessAttachmentsZIP return without
		/// merging. Overrides return a map from converted PDF path to attachment path, written
		/// under attachmentsTempFolder.
		/// </summary>
		protected virtual Dictionary<string, string> GetTempPDFWithAttachmentsPathList(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, IEnumerable<string> packetRequestPdfFiles, string attachmentsTempFolder, Action<string> generationLogCallback = null)
		{
			return new Dictionary<string, string>();
		}

		/// <summary>
		/// Returns true only when the death record has a date, the divorce certificate has a date
		/// on the same calendar day, and the certificate's serial, number and issuer are all blank.
		/// For example, a death at 14:00 and a divorce dated that day with no serial gives true; a
		/// filled serial gives false.
		/// </summary>
		protected bool IsMarriageEndedByDeath(SpouseInfo spouseInfo)
		{
			SpouseDeathDataEntryModel deathCertificate = spouseInfo.DeathInfo;
			MarriageCertificateModel divorceInfo = spouseInfo.DivorceCertificate;
			
			DateTime? devorceDate = null;
			if(spouseInfo.DivorceCertificate != null && spouseInfo.DivorceCertificate.Date.HasValue)
				devorceDate = spouseInfo.DivorceCertificate.Date.Value;

			var isDateCorrect = devorceDate.HasValue;

			var areOtherInfoMissing =
				string.IsNullOrWhiteSpace(divorceInfo?.Serial) &&
				string.IsNullOrWhiteSpace(divorceInfo?.Number) &&
				string.IsNullOrWhiteSpace(divorceInfo?.GivenBy);

			// The && chain short-circuits, so devorceDate.Value and DeathDate.Value are read only
			// after HasValue has been confirmed.
			return (deathCertificate != null && deathCertificate.DeathDate.HasValue) && isDateCorrect && areOtherInfoMissing && deathCertificate.DeathDate.Value.Date == devorceDate.Value.Date;
		}

		/// <summary>
		/// Merges every request's document into one HTML, prints it through the bridge, and deletes
		/// the temp folder. Returns false only if generation or printing throws.
		/// </summary>
		public bool PrintDocument(DebtorInfo debtor, RequestInfo[] requestsInfoArray, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null)
		{
			DocumentNameHelper.DateTimeNow = _bridge.DateTimeNow;

			try
			{
				generationLogCallback("Начинаем формировать html файл для печати...");
				//Объединяем информацию по должнику и по супругам в 1 документ
				var resultDocumentContent = DocumentContentHelper.GenerateManyAsOne(requestsInfoArray.Select(t => t.Document),
					headerForWord, styles);

				var randomName = Path.GetRandomFileName();

				generationLogCallback("Создаём временный html файл для печати..");
				var tempHtmlPath = _bridge.CreateTempHtml(resultDocumentContent, settings.IsAttachManagerSign, randomName);

				generationLogCallback("Начинаем печать..");
				_bridge.PrintDocument(tempHtmlPath);

				// A separate try keeps a failed cleanup from turning a completed print into a
				// false result; the failure is only logged.
				try
				{
					generationLogCallback("Напечатали. Удаляем директорию с временным файлом...");
					Directory.Delete(Path.GetDirectoryName(tempHtmlPath), true);
				}
				catch (Exception err)
				{
					_log.ErrorFormat("Ошибка при удалении директории с временными файлами: {0}", err.Message);
				}
			}
			catch (Exception err)
			{
				_bridge.Alert_ErrorMessage(err);
				_log.Error("Возникла ошибка при попытке напечатать общий запрос по должнику и супругам", err);

				return false;
			}

			return true;
		}

		public void SaveSettings(PacketRequestSettings settings) => _bridge.SaveSettings(settings);

		public IPacketRequestExternal BuildNewExternal(PacketRequestKind kind) => _bridge.BuildNewPacketRequestExternal(kind);

		/// <summary>
		/// Null or empty entries are skipped, and each file is deleted independently, so one
		/// failure does not stop the rest.
		/// </summary>
		protected void SafeClearFiles(IEnumerable<string> paths)
		{
			if (paths == null || !paths.Any())
				return;

			foreach(var path in paths.Where(p => !string.IsNullOrEmpty(p)))
			{
				SafeClearFile(path);
			}
		}

		/// <summary>
		/// A missing file is not an error. A failed delete is logged and swallowed.
		/// </summary>
		protected void SafeClearFile(string path)
		{
			if (string.IsNullOrEmpty(path))
				return;

			try
			{
				if(File.Exists(path))
					File.Delete(path);
			}
			catch(Exception err)
			{
				_log.ErrorFormat("Ошибка при попытке удалить файл '{0}'. Причина: '{1}'.", path, err);
			}
		}

		/// <summary>
		/// Deletes each file's whole parent directory recursively, including any other files in it.
		/// Failures are logged per path and the loop continues.
		/// </summary>
		protected void SafeClearParentDirectoriesOfFiles(IEnumerable<string> paths)
		{
			if (paths == null || !paths.Any())
				return;

			foreach (var path in paths.Where(p => !string.IsNullOrEmpty(p)))
			{
				try
				{
					var dir = Path.GetDirectoryName(path);
					if (Directory.Exists(dir))
						Directory.Delete(dir, true);
				}
				catch(Exception err)
				{
					_log.ErrorFormat("Ошибка при попытке удалить папку, где находится файл '{0}'. Причина: '{1}'.", path, err.Message);
				}
			}
		}

		/// <summary>
		/// Creates a unique folder under %TEMP%\ama_temp and asks GetTempPDFWithAttachmentsPathList
		/// for attachment paths. It merges each mapped result with its attachment, pages scaled
		/// down, and shows one warning listing the documents that failed.
		/// </summary>
		protected virtual void ProcessAttachmentsZIP(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, IEnumerable<string> results, Action<string> generationLogCallback = null)
		{
			var tempTmp = Path.Combine(Path.GetTempPath(), "ama_temp");
			var tempFolderForAttachmentsToPdfs = Path.Combine(tempTmp, "pgz_attach_" + Guid.NewGuid().ToString("N"));

			var mergedErrorsDocNames = new List<string>();

			try
			{
				Directory.CreateDirectory(tempFolderForAttachmentsToPdfs);

				var setter = GetTempPDFWithAttachmentsPathList(debtor, requestsInfoArray, saveToPathInfo, settings, results, tempFolderForAttachmentsToPdfs, generationLogCallback);
				if (!setter.Any())
					return;

				// Only results that have an entry in the map are merged, and they are processed in
				// the order of results.
				foreach (var path in results.Where(p => setter.ContainsKey(p)))
				{
					generationLogCallback?.Invoke("Добавление итогового приложенного файла\r\nдля " + Path.GetFileName(path) + "...");
					var attachPath = setter[path];

					// For PDF attachments the true flag scales pages down four to a sheet. Image
					// attachments reach MergePacketRequestPDFWithImg without the flag and so are
					// merged unscaled.
					var success = MergePdfWithDocScan(path, attachPath, true);
					if (!success)
						mergedErrorsDocNames.Add(" - " + Path.GetFileName(path));
				}

				if (mergedErrorsDocNames.Count > 0)
				{
					ShowAttachmentError("итоговые файлы", mergedErrorsDocNames);
				}
			}
			finally
			{
				try
				{
					if (Directory.Exists(tempFolderForAttachmentsToPdfs))
						Directory.Delete(tempFolderForAttachmentsToPdfs, true);

					// The shared ama_temp folder is removed only when empty, so folders from other
					// runs are kept. Any exception during cleanup is swallowed.
					if (!Directory.GetFiles(tempTmp).Any() && !Directory.GetDirectories(tempTmp).Any())
						Directory.Delete(tempTmp);
				}
				catch
				{ }
			}
		}

		protected string GetCourtActPath()
		{
			var procedureInfo = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);

			return _bridge.GetProcedureCourtDocPath(procedureInfo.OpenProcedureDocCopyId, procedureInfo.StartDate);
		}

		/// <summary>
		/// The court-document alert needs the procedure's start date; without one nothing is shown.
		/// </summary>
		protected void HandleCourtActNotExist()
		{
			var procedureInfo = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);

			if (procedureInfo.StartDate.HasValue)
			{
				_bridge.ShowAlertCourtDocNotExist(procedureInfo.StartDate.Value);
			}
		}

		/// <summary>
		/// The attachment path is resolved once and reused for every result. A null or empty path
		/// runs notExistAction and merges nothing. Only results that exist on disk are merged, and
		/// the failures are reported together in one warning.
		/// </summary>
		protected virtual void AttachDocumentToPdfs(IEnumerable<string> results, Func<string> getAttachmentPathFunc, string attachmentDescription, bool scaleDownAttach,
			Action notExistAction = null, Action<string> generationLogCallback = null)
		{
			var attachmentPath = getAttachmentPathFunc();
			if (string.IsNullOrEmpty(attachmentPath))
			{
				notExistAction?.Invoke();
				return;
			}

			var mergedErrorsDocNames = new List<string>();
			foreach (var path in results.Where(t => t != null && System.IO.File.Exists(t)))
			{
				generationLogCallback?.Invoke("Добавление приложенного " + attachmentDescription + "\r\nдля " + Path.GetFileName(path) + "...");

				var mergeSuccess = MergePdfWithDocScan(path, attachmentPath, scaleDownAttach);
				if (!mergeSuccess)
				{
					mergedErrorsDocNames.Add(" - " + Path.GetFileName(path));
				}
			}

			if (mergedErrorsDocNames.Any())
			{
				ShowAttachmentError(attachmentDescription, mergedErrorsDocNames);
			}
		}

		/// <summary>
		/// Builds a heading line, one " - name" line per failed document, a blank line and a
		/// pointer to the program log, then shows it as a warning.
		/// </summary>
		protected void ShowAttachmentError(string attachmentDescription, List<string> mergedErrorsDocNames)
		{
			var warningMessage = new StringBuilder();
			warningMessage.AppendLine("Из-за ошибок не удалось прикрепить " + attachmentDescription + " к документам:");
			warningMessage.Append(string.Join("\r\n", (IEnumerable<string>)mergedErrorsDocNames));
			warningMessage.AppendLine();
			warningMessage.AppendLine();
			warningMessage.Append("Более подробное описание ошибок можно посмотреть в протоколе работы программы.");

			_bridge.Alert_Warning(warningMessage.ToString());
		}

		/// <summary>
		/// Extensions are compared upper-cased, so ".pdf" and ".PDF" both merge directly. ".jpg",
		/// ".jpeg", ".tiff" and ".png" are converted to PDF first. Anything else, such as ".tif" or
		/// ".bmp", returns false without a log entry.
		/// </summary>
		protected bool MergePdfWithDocScan(string packetRequestDocPDFPath, string docScanPath, bool scaleDownAttach = false)
		{
			if (Path.GetExtension(docScanPath).ToUpper() == ".PDF")
			{
				return MergePacketRequestPDFWithPDF(packetRequestDocPDFPath, docScanPath, scaleDownAttach);
			}
			else
			{
				var imgPathExt = Path.GetExtension(docScanPath).ToUpper();
				string[] imgExts = new[] { ".JPG", ".JPEG", ".TIFF", ".PNG" };

				if (imgExts.Contains(imgPathExt))
				{
					return MergePacketRequestPDFWithImg(packetRequestDocPDFPath, docScanPath);
				}
				else
				{
					return false;
				}
			}
		}

		protected bool MergePacketRequestPDFWithImg(string packetRequestDocPDFPath, string imagePath, bool scaleDownAttach = false)
		{
			// The converted image is written to a fixed name in the temp folder and deleted in
			// finally whether or not the merge succeeds.
			var tempPng = Path.Combine(Path.GetTempPath(), "tempImage.pdf");
			try
			{
				PDFUtils.CreatePdfFromImages(new[] { imagePath }, tempPng);
				return MergePacketRequestPDFWithPDF(packetRequestDocPDFPath, tempPng, scaleDownAttach);
				
			}
			catch (Exception err)
			{
				_log.Error("Произошла ошибка при добавлении изображения в PDF запроса.", err);
				return false;
			}
			finally
			{
				SafeClearFile(tempPng);
			}
		}

		/// <summary>
		/// Appends the attachment's pages after the request PDF and overwrites the request file
		/// with the result. If the request path is given but the file is missing, the attachment is
		/// copied there instead. A missing attachment is logged and returns false.
		/// </summary>
		protected bool MergePacketRequestPDFWithPDF(string packetRequestDocPDFPath, string anotherPDFPath, bool scaleDownAttach = false)
		{
			string tmpPath = null;
			string tmpPathMergeBenefits = null;
			string tempScaleDownFile = null;
			string filePathForMerge = null;
			// The backup is deleted in finally unless restoring from it failed, in which case it
			// is kept and its path is logged for manual recovery.
			bool removeRecoveryInfo = true;

			if (string.IsNullOrEmpty(anotherPDFPath) || !File.Exists(anotherPDFPath))
			{
				this._log.ErrorFormat("Файл для склейки документов не найден по заданному пути (Заданный путь: '{0}').", anotherPDFPath ?? string.Empty);
				return false;
			}
			else if (!string.IsNullOrEmpty(packetRequestDocPDFPath) && !File.Exists(packetRequestDocPDFPath))
				return CopyOneFile(anotherPDFPath, packetRequestDocPDFPath, scaleDownAttach);

			try
			{
				tmpPath = Path.Combine(Path.GetTempPath(), "doc_merged.pdf");

				if (scaleDownAttach)
				{
					tempScaleDownFile = Path.Combine(Path.GetTempPath(), "doc_scalled.pdf");
					var scaleSuccess = ScaleDownPDF4x(anotherPDFPath, tempScaleDownFile);
					if (!scaleSuccess)
						return false;

					filePathForMerge = tempScaleDownFile;
				}
				else
				{
					filePathForMerge = anotherPDFPath;
				}

				// Merge order is request pages first and attachment pages second, written to a
				// temp file so the original stays untouched until the merge has succeeded.
				PDFUtils.MergeFromPDFToPDF(new[] { packetRequestDocPDFPath, filePathForMerge }, tmpPath);

				tmpPathMergeBenefits = Path.Combine(Path.GetTempPath(), "doc_backup_" + Guid.NewGuid().ToString("N") + ".pdf");
				// The backup copy is taken after a successful merge and before the overwrite, so
				// the catch can put the original back.
				File.Copy(packetRequestDocPDFPath, tmpPathMergeBenefits);

				File.Copy(tmpPath, packetRequestDocPDFPath, true);
				return true;
			}
			catch (Exception err)
			{
				this._log.Error("Произошла ошибка при замене документа запроса на документ с прикреплённым файлом PDF.", err);

				try
				{
					File.Copy(tmpPathMergeBenefits, packetRequestDocPDFPath, true);
				}
				catch(Exception backUpCopyError)
				{
					this._log.Error($"Произошла ошибка при восстановлении документа запроса. Резервную копию документа можно найти по пути: '{tmpPathMergeBenefits}'.", backUpCopyError);
					removeRecoveryInfo = false;
				}

				return false;
			}
			finally
			{
				if (removeRecoveryInfo)
					SafeClearFile(tmpPathMergeBenefits);

				// SafeClearFiles skips the null entries left when scaling was not requested or the
				// merge never started.
				SafeClearFiles(new[] { tmpPath, tempScaleDownFile });
			}
		}

		/// <summary>
		/// Copies the attachment, or its four-up scaled version, to a destination that the caller
		/// has just found missing. Returns false if scaling fails or any exception is thrown.
		/// </summary>
		private bool CopyOneFile(string sourcePdf, string destPdf, bool scaleDownAttach = false)
		{
			string tempScaleDownFile = null;
			try
			{
				if (scaleDownAttach)
				{
					tempScaleDownFile = Path.Combine(Path.GetTempPath(), "doc_scalled.pdf");
					var scaleSuccess = ScaleDownPDF4x(sourcePdf, tempScaleDownFile);
					if (!scaleSuccess)
						return false;
				}

				if (!string.IsNullOrEmpty(tempScaleDownFile))
				{
					File.Copy(tempScaleDownFile, destPdf);
				}
				else
				{
					File.Copy(sourcePdf, destPdf);
				}

				return true;
			}
			catch(Exception err)
			{
				_log.Error($"Произошла ошибка при копировании файла для последующей склейки (Откуда: '{sourcePdf}', Куда: '{destPdf}').", err);
				return false;
			}
		}

		/// <summary>
		/// Converts exceptions from the four-pages-per-sheet scaling into a logged false, so
		/// callers can collect the failure instead of aborting.
		/// </summary>
		protected bool ScaleDownPDF4x(string srcPdfPath, string destPdfPath)
		{
			try
			{
				PDFUtils.ScaleDown4XPages(srcPdfPath, destPdfPath);
				return true;
			}
			catch (Exception err)
			{
				_log.Error("Произошла ошибка при размещении 4-х страниц документа на одном листе в документе PDF", err);
				return false;
			}
		}

		/// <summary>
		/// The debtor is loaded by the bridge's current DebtorId; the method returns whatever the
		/// properties dialog returns.
		/// </summary>
		public DebtorInfo OpenDebtorProps(string tabName)
		{
			var debtor = this._debtorDAO.GetDebtorById(this._bridge.DebtorId);

			return _bridge.OpenDebtorProps(debtor, tabName);
		}

		/// <summary>
		/// A null result from the edit dialog skips the API-info update, and that null is returned
		/// to the caller.
		/// </summary>
		public ManagerInfo EditApiInfo()
		{
			var manager = this._managerDAO.GetManagerById(_bridge.ManagerId);

			manager = _bridge.EditApiInfo(manager);

			if (manager != null)
				this._managerDAO.UpdateApiInfo(manager);

			return manager;
		}

		/// <summary>
		/// Unlike the other bridge calls, these use ?. and so do nothing, or return null, when no
		/// bridge was supplied.
		/// </summary>
		public string GetInfoEmail() => _bridge?.GetInfoEmail();
		public void ShowActivateSupportForm()
		{
			_bridge?.ShowActivateSupportForm();
		}
		public void OpenSite(string url)
		{
			_bridge?.OpenSite(url);
		}
		public bool IsEnableToEditDebtorInn()
		{
			return _bridge.IsEnableToEditDebtorInn();
		}
	}
}
