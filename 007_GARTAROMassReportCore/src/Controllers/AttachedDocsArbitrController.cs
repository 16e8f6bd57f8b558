/*
 * Attaches a user-picked file to one attachment slot of a report. It checks the projected path
 * length and the file size, copies the file into a per-report folder under the attachments
 * directory, and writes the new path, name and extension back onto the Attachment object.
 * UpdateAttachmentList then copies those three fields into the matching entry of the report's
 * AttachmentsJson and saves the report through the DAO under the stored user id. Dialogs, messages
 * and statistics are forwarded to the preview bridge.
 */
using log4net;

using GARTARO.MassReport.Data;
using GARTARO.MassReport.Interfaces;
using GARTARO.MassReport.Interfaces.AttachedDocs;

using Newtonsoft.Json;

using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.Common;

using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace GARTARO.MassReport.Core.Controllers
{
    public class AttachedDocsArbitrController : IAttachedDocsArbitrController
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(AttachedDocsArbitrController));
        private readonly IReportPreviewBridge _reportPreviewBridge;
        private readonly MassReportDAO _reportDAO;
        private readonly string _attachmentsDirectory;
        private readonly Guid _userId;

        /// <summary>
        /// 31457280 bytes is 30 × 1024 × 1024. The check is strictly greater, so a file of exactly
        /// that size is still accepted.
        /// </summary>
        private const long SIZE_30_MB = 31457280;
        private const int BACKUP_FORMAT_LENGTH = 20;

        public AttachedDocsArbitrController(IReportPreviewBridge reportPreviewBridge, MassReportDAO reportDAO, Guid userId, string folderPath)
        {
            _reportPreviewBridge = reportPreviewBridge;
            _reportDAO = reportDAO;
            _userId = userId != default(Guid) ? userId : Guid.Empty;
            _attachmentsDirectory = folderPath;
        }

        /// <summary>
        /// Returns the chosen file's full path, or an empty string when the dialog closes with
        /// anything other than OK.
        /// </summary>
        public string OpenFileExplorer(IWin32Window owner)
        {
           var openFileDialog = new OpenFileDialog();
           openFileDialog.Filter = GetFileExplorerFilters();

           var result = string.Empty; 
                 if (openFileDialog.ShowDialog(owner) == DialogResult.OK) 
                      result = openFileDialog.FileName;
           
           return result;
        }

        public void AddDocumentToAttachment(Report report, Attachment attachment, string fileToAddPath)
        {
            var fileExt = Path.GetExtension(fileToAddPath);
            var fileName = Path.GetFileName(fileToAddPath);

            var maxPosibleDirectoryPathLength = GetMaxPosibleDirectoryPathLength(report);
            // Example: if GetMaxPosibleDirectoryPathLength returns 171, names of up to 80
            // characters pass, while an 81-character name gives 252 and is rejected. This check
            // and the size check run before the try, so their exceptions reach the caller without
            // being logged.
            if (maxPosibleDirectoryPathLength + fileName.Length > 251)
                throw new DirectoryNotFoundException("Файл не может быть добавлен, так как путь к файлу превышает допустимый лимит в 255 символов.");

            long fileSize = new FileInfo(fileToAddPath).Length;
            if (fileSize > SIZE_30_MB)
                throw new FileFormatException("Размер загружаемого файла не должен превышать 30 MB.");

            try
            {
                // Creates the root attachments folder and any missing parents, and does nothing if
                // the folder already exists.
                Directory.CreateDirectory(_attachmentsDirectory);

                var directoryName = "Вложения_" + report.FileName;
                var directoryPath = Path.Combine(_attachmentsDirectory, directoryName);

                if (!Directory.Exists(directoryPath))
                    Directory.CreateDirectory(directoryPath);

                // The slot's previous file is removed first, so replacing an attachment does not
                // leave the old file in the report folder. Copy with overwrite set then replaces
                // any file that already has the new name.
                if (!string.IsNullOrEmpty(attachment.FileName))
                {
                    var currentFilePath = Path.Combine(directoryPath, attachment.FileName);
                    SafeDelete(currentFilePath);
                }

                var filePath = Path.Combine(directoryPath, fileName);
                File.Copy(fileToAddPath, filePath, true);

                // These three fields are the ones UpdateAttachmentList writes into the report's
                // JSON, so the Attachment passed in is changed in place.
                attachment.FullPath = filePath;
                attachment.FileName = fileName;
                attachment.FileExtension = fileExt;
            }
            catch (DirectoryNotFoundException ex)
            {
                // A DirectoryNotFoundException from the folder or copy calls is logged and
                // rethrown with the path-length message, wrapping the original. Other failures are
                // logged and rethrown unchanged.
                _log.Error($"Произошла ошибка при попытке добавить слишком длинный файл к приложению отчета АУ", ex);
                throw new DirectoryNotFoundException("Файл не может быть добавлен, так как путь к файлу превышает допустимый лимит в 255 символов.", ex);
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при попытке добавить документ к приложению отчёта АУ", ex);

                throw;
            }
        }

        /// <summary>
        /// Builds the path of the report file in storage from the procedure folder, the report
        /// folder and the report file name, then adds BACKUP_FORMAT_LENGTH and one. Example: a
        /// 150-character report path gives 150 + 20 + 1 = 171.
        /// </summary>
        public int GetMaxPosibleDirectoryPathLength(Report report)
        {
            var currentManProcFolderPath = _reportPreviewBridge.GetProcedureFolderPath(report.ManProcId);
            var currentArbitrReportsFolderPath = Path.Combine(currentManProcFolderPath, AMAFileStorage.Report.GetFolderName());
            var currentReportFilePath = Path.Combine(currentArbitrReportsFolderPath, report.FileName);
            var currentReportFilePathLength = currentReportFilePath.Length;

            return currentReportFilePathLength + BACKUP_FORMAT_LENGTH + 1;
        }

        /// <summary>
        /// Does nothing when FullPath is empty. Otherwise it deletes the file if it exists and
        /// clears the path, name and extension, which UpdateAttachmentList can then store.
        /// </summary>
        public void RemoveDocumentFromAttachment(Attachment attachment)
        {
            if (!string.IsNullOrEmpty(attachment.FullPath))
            {
                SafeDelete(attachment.FullPath);
                attachment.FullPath = string.Empty;
                attachment.FileName = string.Empty;
                attachment.FileExtension = string.Empty;
            }
        }

        /// <summary>
        /// The stored list is deserialized, and the first entry whose NumberInList equals the
        /// updated one takes its path, name and extension. The whole list is then serialized back
        /// and saved. If no entry matches, Find yields null, the assignment throws, and the
        /// exception is logged and rethrown before anything is saved.
        /// </summary>
        public void UpdateAttachmentList(Report currentReport, Attachment updatedAttachment)
        {
            try
            {
                var attachmentObject = JsonConvert.DeserializeObject<List<Attachment>>(currentReport.AttachmentsJson);
                var currentAttachment = attachmentObject.Find(a => a.NumberInList == updatedAttachment.NumberInList);

                currentAttachment.FullPath = updatedAttachment.FullPath;
                currentAttachment.FileName = updatedAttachment.FileName;
                currentAttachment.FileExtension = updatedAttachment.FileExtension;

                currentReport.AttachmentsJson = JsonConvert.SerializeObject(attachmentObject);

                _reportDAO.CreateOrUpdate(currentReport, _userId);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при попытке обновить список приложений отчета АУ", ex);

                throw;
            }
        }

        /// <summary>
        /// Missing files are skipped instead of being treated as errors.
        /// </summary>
        private void SafeDelete(string filePath)
        {
            if (File.Exists(filePath))
                File.Delete(filePath);
        }

        /// <summary>
        /// Process.Start with a document path opens it in the program associated with its
        /// extension. A path that does not exist is ignored without a message.
        /// </summary>
        public void OpenFile(string pathToDocument)
        {
            if (File.Exists(pathToDocument))
            {
                Process.Start(pathToDocument);
            }
        }

        public bool AlertYesNo(string message, IWin32Window owner)
        {
            return _reportPreviewBridge.AlertYesNo(message, owner);
        }

        public void ShowMessage(string message, IWin32Window owner)
        {
            _reportPreviewBridge.ShowMessage(message, owner);
        }

        public void SendStatisticToDatamart(int statisticNumber)
        {
            _reportPreviewBridge.SendStatisticToDatamart(statisticNumber);
        }

        /// <summary>
        /// The string holds pairs of description and pattern separated by '|'. The first pair lists
        /// every accepted extension and is what the dialog shows by default.
        /// </summary>
        private string GetFileExplorerFilters()
        {
            string filter = "Допустимые файлы|*.pdf;*.rtf;*.doc;*.docx;*.xls;*.xlsx;*.odt;*.jpeg;*.jpg;*.png;*.tiff"
                + "|PDF Files (*.pdf)|*.pdf"
                + "|Word Documents (*.doc, *.docx)|*.doc;*.docx"
                + "|Excel Files (*.xls, *.xlsx)|*.xls;*.xlsx"
                + "|OpenDocument (*.odt)|*.odt"
                + "|Images (*.jpeg, *.jpg, *.png, *.tiff)|*.jpeg;*.jpg;*.png;*.tiff"
                + "|Rich Text Format (*.rtf)|*.rtf";

            return filter;
        }
    }
}
