/*
 * Backs the mail properties form by keeping a current zero-based index and a cached MailInfo over
 * a file-cache worker, and hands archive validation, PDF/SIG paths and signing to a ZipController.
 * Navigation moves the index and reloads the record from the worker. Edits arrive as JSON from the
 * form, are deserialized, validated and written back with Update at _currentIndex, and failures
 * are shown as alerts. File operations on a mail's PDF and SIG (sign, load, replace, delete, add)
 * change the files on disk first and then update the stored record. Where a step fails partway,
 * backups in the temp folder are used to put the old files back. _currentIndex and
 * _currentMailInfo are meant to describe the same record, because every write targets
 * _currentIndex.
 */
using log4net;
using Newtonsoft.Json;
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using MIRENOR.API.Service;
using MIRENOR.App.Core.Certificates;
using MIRENOR.App.Core.FileCache;
using MIRENOR.App.Core.WinOpenFileDialog;
using MIRENOR.App.Core.ZIP;
using MIRENOR.App.Domain;
using MIRENOR.App.Forms.MailAdditionalProps;
using MIRENOR.App.Helpers;
using MIRENOR.App.Mappers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace MIRENOR.App.Forms.MailProps
{
    class MailPropsController
    {
        private ILog _log = LogManager.GetLogger(typeof(MailPropsController));
        /// <summary>
        /// May be null; the count and index getters then report 0, but the editing and file methods
        /// use it without a check.
        /// </summary>
        private readonly IFileCacheWorker<MailInfo> _dataWorker;
        /// <summary>
        /// Zero-based position in _dataWorker; every Update and RemoveAt in this class writes at
        /// this index.
        /// </summary>
        private int _currentIndex;
        /// <summary>
        /// Working copy of the current record; changes to it reach storage only through
        /// _dataWorker.Update.
        /// </summary>
        private MailInfo _currentMailInfo;
        private ZipController _zipController;
        /// <summary>
        /// Folder that CreateNewFromPdfFile copies newly added PDFs into; the path is built once
        /// from Settings.TempFolder when the controller is created.
        /// </summary>
        private readonly string _archiveExtractDir = Path.Combine(Settings.TempFolder, "extract");

        /// <summary>
        /// Starts at index 0 with no cached mail; GetCurrentItem fills the cache from the worker.
        /// </summary>
        public MailPropsController(IFileCacheWorker<MailInfo> dataWorker, ZipController zipController)
        {
            _dataWorker = dataWorker;
            _currentIndex = 0;
            _zipController = zipController;
        }

        /// <summary>
        /// Chains to the basic constructor and then overrides index and mail; the passed mail is
        /// replaced by the stored record on the next GetCurrentItem if the index is within range.
        /// </summary>
        public MailPropsController(IFileCacheWorker<MailInfo> dataWorker, int currentIndex, MailInfo mailInfo, ZipController zipController) : this(dataWorker, zipController)
        {
            _currentMailInfo = mailInfo;
            _currentIndex = currentIndex;
        }

        public int GetMailsCount()
        {
            if (_dataWorker == null)
                return 0;

            return _dataWorker.Count;
        }

        /// <summary>
        /// Reports 0 whenever there is no worker, even if a different index was passed to the
        /// constructor.
        /// </summary>
        public int GetCurrentIndex()
        {
            if (_dataWorker == null)
                return 0;

            return _currentIndex;
        }

        /// <summary>
        /// Reloads from the worker only when the index is within 0..Count-1; otherwise the last
        /// cached mail is returned unchanged, so with no worker it stays the mail given to the
        /// constructor.
        /// </summary>
        public MailInfo GetCurrentItem()
        {
            if (_dataWorker != null && (_currentIndex >= 0 && _currentIndex < _dataWorker.Count))
                _currentMailInfo = _dataWorker.GetByIndex(_currentIndex);

            return _currentMailInfo;
        }

        /// <summary>
        /// Moves back one record if possible: at index 3 it goes to 2 and reloads; at index 0 it
        /// returns false and changes nothing.
        /// </summary>
        public bool ToPrevMail()
        {
            if (_currentIndex - 1 >= 0)
            {
                _currentIndex--;
                _currentMailInfo = GetCurrentItem();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Moves forward only while a next record exists: with 5 mails, index 4 returns false and
        /// stays at 4.
        /// </summary>
        public bool ToNextMail()
        {
            if (_currentIndex + 1 < GetMailsCount())
            {
                _currentIndex++;
                _currentMailInfo = GetCurrentItem();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Получает URL для отображения PDF-файла письма в webView2
        /// </summary>
        /// <returns> URL string. </returns>
        public string GetPdfUrl()
        {
            // Turns the PDF path supplied by ZipController into a URI string for WebView2; returns
            // null when there is no current mail or it has no file name.
            if (_currentMailInfo != null && !string.IsNullOrEmpty(_currentMailInfo.FileName))
                return new System.Uri(GetPDFFilePath(_currentMailInfo.FileName)).ToString();

            return null;
        }

        /// <summary>
        /// Метод вызывается при каждом изменении информации по письму на форме MIRENOR.App.Forms.MailProps.MailPropsForm.
        /// </summary>
        /// <param name="mailInfoJson"> Часть структуры MailInfo в виде json-строки. </param>
        public void UpdateMailInfo(string mailInfoJson, IWin32Window owner)
        {
            try
            {
                // The deserialized object fully replaces the cached mail, so fields missing from
                // the JSON are not carried over. A JSON null also ends in the catch, because
                // reading RecepientIsPerson then throws.
                _currentMailInfo = JsonConvert.DeserializeObject<MailInfo>(mailInfoJson);
                // Only one identifier is kept: for a person the KPP is cleared, and for an
                // organisation the SNILS is cleared.
                if (_currentMailInfo.RecepientIsPerson)
                    _currentMailInfo.KPP = "";
                else
                    _currentMailInfo.SNILS = "";
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Произошла ошибка при десериализации данных письма. JSON: {0}.\r\n{1}", mailInfoJson, ex);
                Helpers.AlertHelper.Error(owner, "Произошла ошибка при десериализации данных письма.");
                return;
            }

            // Runs outside both try blocks, so an exception from validation is not caught here.
            _zipController.ValidateMail(_currentMailInfo);

            try
            {
                // The archive is rebuilt only after the save succeeds; if Update throws,
                // RecreateArchiveIfChanged is skipped.
                _dataWorker.Update(_currentIndex, _currentMailInfo);
                _zipController.RecreateArchiveIfChanged();
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при сохранении данных письма.", ex);
                Helpers.AlertHelper.Error(owner, "Произошла ошибка при сохранении данных письма.");
            }
        }

        /// <summary>
        /// Chooses between three messages: ready to send when the archive is valid, the validation
        /// error text when it is not, and a request to add a mail when there is no worker or
        /// ZipController.
        /// </summary>
        public void ShowZipStatusDialog(IWin32Window owner)
        {
            if (_dataWorker != null && _zipController != null)
            {
                if (_zipController.IsValid())
                {
                    AlertHelper.Info(owner, "Архив с отправлениями готов к отправке на сайт Почты России.");
                    return;
                }

                string validationErrorText = _zipController.GetZipValidationErrorText();
                AlertHelper.Warning(owner, validationErrorText);
                return;
            }

            AlertHelper.Warning(owner, "Для отправки пакета писем на сайт Почты России, добавьте хотя бы одно отправление.");
        }

        public bool IsZipValid() => _zipController.IsValid();

        /// <summary>
        /// Checks whether the package would be valid if the current mail's own errors are ignored.
        /// The error index lists are compared with _currentIndex + 1, so they are treated as
        /// one-based: at index 2, entries equal to 3 are skipped.
        /// </summary>
        public bool IsZipValidWithoutCurrent()
        {
            // An archive-level error fails the check no matter which mail is current.
            if (_zipController.ZipValidationResult != 0) // На случай, если ошибки с архивом.
                return false;

            if (_zipController.RequiredFieldsValidationErrorIndexes.Where(i => i != _currentIndex + 1).Any()) // Ошибки в заполнении реквизитов письма.
                return false;

            if (_zipController.ValidationErrorIndexes.Where(i => i != _currentIndex + 1).Any()) // Ошибки с подписью и прочими файлами.
                return false;

            return true;
        }

        private string GetPDFFilePath(string fileName)
        {
            return _zipController.GetPDFFilePath(fileName);
        }

        private string GetSIGFilePath(string fileName)
        {
            return _zipController.GetSIGFilePath(fileName);
        }

        /// <summary>
        /// Opens the additional-details dialog for the mail given as JSON and returns the edited
        /// mail as JSON, or null if the dialog is not confirmed or gives no result.
        /// </summary>
        public string OpenFormMailAdditionalProps(string mailInfoJSON, IWin32Window ownerForm)
        {
            MailInfo mailInfo = null;
            try
            {
                mailInfo = JsonConvert.DeserializeObject<MailInfo>(mailInfoJSON);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при десериализации данных отправления, поэтому форма доп. сведений открыта не будет.", ex);
                AlertHelper.Error(ownerForm, $@"Произошла ошибка при десериализации данных отправления, поэтому форма доп. сведений открыта не будет.

{ex.Message}");
            }

            FormMailAdditionalProps form = new FormMailAdditionalProps(mailInfo);
            using (form)
            {
                if (form.ShowDialog(ownerForm) == DialogResult.OK && form.ResultMailInfo != null)
                {
                    // Validates the delivery details before serializing and stores the list of
                    // invalid fields on the result, so the caller gets the errors inside the
                    // returned JSON.
                    DeliveryDetails deliveryDetails = DeliveryDetailsMapper.MapToDeliveryDetails(form.ResultMailInfo);
                    form.ResultMailInfo.DeliveryDetailsNoValidFields = ValidateService.ValidateDeliveryDetails(deliveryDetails);
                    return JsonConvert.SerializeObject(form.ResultMailInfo);
                }                
            }
            return null;
        }

        /// <summary>
        /// Signs the current mail's PDF. The certificate serial number comes from ZipController,
        /// and null means no certificate was chosen. On success the record gets the certificate
        /// info, a fresh validation result and the SIG hash, and is then saved.
        /// </summary>
        public bool GenerateSignature(IWin32Window owner)
        {
            string certificateSerialNumber = _zipController.OpenDigitalSignature(owner);
            if (certificateSerialNumber == null)
                return false;

            // Requires a current mail; both paths are built from its FileName.
            var pdfFilePath = GetPDFFilePath(_currentMailInfo.FileName);
            var sigFilePath = GetSIGFilePath(_currentMailInfo.FileName);

            // Checked before signing so that no SIG file is produced for a missing document.
            if (!File.Exists(pdfFilePath))
            {
                AlertHelper.Warning(owner, $"Файл документа по указанному пути \"{pdfFilePath}\" не найден.");
                return false;
            }

            try
            {
                var certificate = _zipController.Sign(certificateSerialNumber, pdfFilePath, sigFilePath);
                // A null certificate from Sign returns false without any message.
                if (certificate != null)
                {
                    _currentMailInfo.Certificate = CertificateInfoMapper.MapFromX509Certificate2(certificate);
                    // Validation reads the files now on disk, so the stored errors match the SIG
                    // file just written.
                    _currentMailInfo.SignatureValidationErrors = ValidateService.ValidateSignature(pdfFilePath, sigFilePath);
                    _currentMailInfo.SigHash = FileMD5.GetHashSum(sigFilePath);
                    _dataWorker.Update(_currentIndex, _currentMailInfo);
                    return true;
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при подписании документа.", ex);
                AlertHelper.Error(owner, $"Произошла ошибка при подписании документа.\r\n\r\n{ex.Message}");
            }

            return false;
        }

        /// <summary>
        /// Removes the current mail's SIG file if there is one, then marks the record unsigned and
        /// saves it. If no file exists, only the record is updated.
        /// </summary>
        public bool DeleteSignature(IWin32Window ownerForm)
        {
            var mailInfo = _currentMailInfo;
            var sigFilePath = GetSIGFilePath(mailInfo.FileName);

            bool fileDeletedSuccessfull = true;

            if (File.Exists(sigFilePath))
            {
                // A failed delete returns before the record is touched, so the stored mail still
                // shows as signed.
                fileDeletedSuccessfull = DeleteFileOrShowError(sigFilePath, ownerForm, "Произошла ошибка при удалении файла подписи.");
                if (!fileDeletedSuccessfull)
                    return fileDeletedSuccessfull;
            }

            try
            {
                SetMailNotSigned(mailInfo);
                _dataWorker.Update(_currentIndex, mailInfo);
                return true;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при сохранении информации о том что файл подписи был удалён.", ex);
                AlertHelper.Error(ownerForm, "Произошла ошибка при сохранении информации о том что файл подписи был удалён.");
                return false;
            }
        }

        /// <summary>
        /// Deletes in a fixed order: the signature (through DeleteSignature, which also saves the
        /// record as unsigned), then the PDF, then the record. The first failure stops the method,
        /// so later steps do not run.
        /// </summary>
        public bool DeleteMail(IWin32Window ownerForm)
        {
            var mailInfo = _currentMailInfo;
            var pdfFilePath = GetPDFFilePath(mailInfo.FileName);
            var sigFilePath  = GetSIGFilePath(mailInfo.FileName);

            if (File.Exists(sigFilePath))
            {
                var sigFileDeletedSuccessfull = DeleteSignature(ownerForm);
                if (!sigFileDeletedSuccessfull)
                    return sigFileDeletedSuccessfull;
            }

            if (File.Exists(pdfFilePath))
            {
                var fileDeletedSuccessfull = DeleteFileOrShowError(pdfFilePath, ownerForm, "Произошла ошибка при удалении файла отправления.");
                if (!fileDeletedSuccessfull)
                    return fileDeletedSuccessfull;
            }

            try
            {
                // Keeps the index in range after removal. With 3 mails, deleting index 2 leaves
                // Count 2, so the index becomes 1. Deleting the only mail gives Count 0, so -1 is
                // raised to 0.
                _dataWorker.RemoveAt(_currentIndex);
                if (_currentIndex >= GetMailsCount())
                    _currentIndex = GetMailsCount() - 1;
                if (_currentIndex < 0)
                    _currentIndex = 0;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при удалении данных отправления.", ex);
                AlertHelper.Error(ownerForm, $"Произошла ошибка при удалении данных отправления.\r\n\r\n{ex.Message}");
                return false;
            }

            // Refreshes the cache from the new index, or clears it when the list is empty, so the
            // form never keeps showing the removed mail.
            if (GetMailsCount() > 0)
                _currentMailInfo = _dataWorker.GetByIndex(_currentIndex);
            else
                _currentMailInfo = null;

            return true;
        }

        /// <summary>
        /// Logs the error and shows it as a warning (not an error alert) with the exception message
        /// appended; returns false instead of throwing.
        /// </summary>
        private bool DeleteFileOrShowError(string filePath, IWin32Window ownerForm, string errorMessage)
        {
            try
            {
                File.Delete(filePath);
                return true;
            }
            catch (Exception ex)
            {
                _log.Error(errorMessage, ex);
                AlertHelper.Warning(ownerForm, $"{errorMessage}\r\n\r\n{ex.Message}");
                return false;
            }
        }

        /// <summary>
        /// Replaces the current mail's signature with a SIG file the user picks. The pick is
        /// rejected if its MD5 equals the existing SIG or if it fails validation against the PDF.
        /// Otherwise it is copied into place and the signer certificate is read to update and save
        /// the record.
        /// </summary>
        public bool LoadSignatureFromFile(IWin32Window ownerForm)
        {
            string newSigFile = null;
            OpenFileDialog dialog = new OpenFileDialog();
            using (dialog)
            {
                dialog.Title = "Выбор файла электронной подписи";
                dialog.Filter = "Файл SIG (*.sig)|*.sig|Все файлы (*.*)|*.*";
                dialog.CheckFileExists = true;
                dialog.CheckPathExists = true;
                dialog.AutoUpgradeEnabled = true;
                dialog.Multiselect = false;

                // The FileOk handler is removed in finally, so it is detached even if ShowDialog
                // throws.
                var controller = SelectFileController.GetController(".sig", ownerForm);
                dialog.FileOk += controller.OnSelectOneFile_FileOk;
                try
                {
                    if (dialog.ShowDialog(ownerForm) == DialogResult.OK)
                        newSigFile = dialog.FileName;
                }
                finally
                {
                    dialog.FileOk -= controller.OnSelectOneFile_FileOk;
                }
            }

            // Выбранный файл ЭЦП, который пользователь хочет загрузить
            if (newSigFile == null)
                return false;

            // Данные по текущему письму в форме.
            var mailInfo = _currentMailInfo;
            // A file may have been picked while no mail is current; nothing can be attached to it
            // then.
            if (mailInfo == null)
                return false;

            // MD5 выбранного файла ЭЦП.
            var sigSelectedFileHash = FileMD5.GetHashSum(newSigFile);

            // Путь до текущего sig-файла.
            var currentSigFilePath = GetSIGFilePath(mailInfo.FileName);
            // MD5 текущего sig-файла.
            string currentSigFileHash = null;
            if (File.Exists(currentSigFilePath))
                currentSigFileHash = FileMD5.GetHashSum(currentSigFilePath);
            // Если MD5 выбранного файла совпадает с MD5 текущего файла ЭЦП, менять ничего не нужно.
            if (currentSigFilePath != null && sigSelectedFileHash == currentSigFileHash)
                return false;

            // В зависимости от файла подписи выдаст ошибки либо MailInfo.SignatureValidationErrors, либо что-то другое.
            var pdfFilePath = GetPDFFilePath(mailInfo.FileName);
            // Validates the picked file before any file is touched, so a rejected signature leaves
            // the existing one in place.
            var sigSelectedFileErrors = ValidateService.ValidateSignature(pdfFilePath, newSigFile);
            if (sigSelectedFileErrors != SignatureValidationErrors.None)
            {
                // Построитель сообщения о том что файл подписи проходит валидацию.
                string sigSelectedFileErrorMessage = GetSignatureValidationErrors(sigSelectedFileErrors);
                AlertHelper.Warning(ownerForm, sigSelectedFileErrorMessage);
                return false;
            }

            // An existing SIG is replaced through ReplaceFile, which keeps a backup; otherwise the
            // picked file is copied with overwrite enabled.
            if (File.Exists(currentSigFilePath))
            {
                // Если нужно, то во временную папку утаскиваем текущий sig-файл.
                if (!ReplaceFile(currentSigFilePath, newSigFile, Settings.TempFolder))
                    return false;
            }
            else
            {
                try
                {
                    File.Copy(newSigFile, currentSigFilePath, true);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при копировании выбранного файла ЭЦП во временную папку.", ex);
                    AlertHelper.Error(ownerForm, "Произошла ошибка при копировании выбранного файла ЭЦП во временную папку.");
                    return false;
                }                
            }

            // When no signer certificate can be read from the copied file, the mail is marked
            // unsigned, but it is still saved and true is returned.
            var certificate = CertificatesWorker.TryGetSignerFirstCertificate(pdfFilePath, currentSigFilePath);
            if (certificate != null)
            {
                mailInfo.Certificate = CertificateInfoMapper.MapFromX509Certificate2(certificate);
                mailInfo.SigHash = FileMD5.GetHashSum(currentSigFilePath);
                mailInfo.SignatureValidationErrors = ValidateService.ValidateSignature(pdfFilePath, currentSigFilePath);
            }
            else
            {
                SetMailNotSigned(mailInfo);
            }

            _dataWorker.Update(_currentIndex, mailInfo);

            return true;
        }

        private void SetMailNotSigned(MailInfo mailInfo)
        {
            mailInfo.Certificate = null;
            mailInfo.SigHash = null;
            mailInfo.SignatureValidationErrors = SignatureValidationErrors.NotSigned;
        }

        /// <summary>
        /// Replaces a file in three steps: copy the existing file to backupDir, delete it, then
        /// copy the new file to its path. If the final copy fails, the backup is moved back. Every
        /// failure is only logged, and the method returns false.
        /// </summary>
        private bool ReplaceFile(string replacingFilePath, string replacingFromFilePath, string backupDir)
        {
            if (!Directory.Exists(backupDir))
                Directory.CreateDirectory(backupDir);

            var exists = File.Exists(replacingFilePath);
            string tempFilePath = null;

            if (exists)
            {
                tempFilePath = Path.Combine(backupDir, Path.GetFileName(replacingFilePath));
                try
                {
                    // Copies without overwrite, so a file with the same name already in backupDir
                    // makes this throw and the replacement is abandoned before anything is
                    // deleted.
                    File.Copy(replacingFilePath, tempFilePath);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при создании резервной копии файла.", ex);
                    return false;
                }                
            }

            if (exists)
            {
                try
                {
                    File.Delete(replacingFilePath);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении файла \"" + replacingFilePath + "\".", ex);
                    return false;
                }
            }

            try
            {
                File.Copy(replacingFromFilePath, replacingFilePath);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при копировании файла \"" + replacingFromFilePath + "\" по пути \"" + replacingFilePath + "\".", ex);

                if (exists)
                {
                    try
                    {
                        // Puts the original back by moving the backup; a failure here is logged
                        // and the method still returns false.
                        File.Move(tempFilePath, replacingFilePath);
                    }
                    catch (Exception ex2)
                    {
                        _log.Error("Произошла ошибка при переносе файла \"" + tempFilePath + "\" по пути \"" + replacingFilePath + "\".", ex2);
                    }
                }

                return false;
            }

            if (exists)
            {
                try
                {
                    // The replacement is already complete, so failing to remove the backup is only
                    // logged and true is still returned.
                    File.Delete(tempFilePath);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении резервной копии файла по пути \"" + tempFilePath + "\".", ex);
                }
            }

            return true;
        }

        /// <summary>
        /// Builds the warning text from signature error flags: a header line, then one indented
        /// item per known flag. Each item except the last ends with ";" and a line break, and the
        /// last ends with ".". For PDFMoreThan5MB plus NotSigned this gives the header, the size
        /// item with ";", and the not-signed item with ".". None gives an empty string; a value
        /// with none of the five listed flags gives only the header.
        /// </summary>
        private string GetSignatureValidationErrors(SignatureValidationErrors sigErrors)
        {
            if (sigErrors == SignatureValidationErrors.None)
                return string.Empty;

            var sigErrorsList = new List<string>();

            if (sigErrors.HasFlag(SignatureValidationErrors.PDFMoreThan5MB))
                sigErrorsList.Add("  - Размер подписанного документа превышает 5МБ");

            if (sigErrors.HasFlag(SignatureValidationErrors.SIGMoreThan1MB))
                sigErrorsList.Add("  - Размер файла ЭЦП превышает 1МБ");

            if (sigErrors.HasFlag(SignatureValidationErrors.MaliciousSigner))
                sigErrorsList.Add("  - Файл подписи не соответствует документу");

            if (sigErrors.HasFlag(SignatureValidationErrors.NotValidCertificateDate))
                sigErrorsList.Add("  - Срок действия одного или нескольких сертификатов из цепочки истёк");

            if (sigErrors.HasFlag(SignatureValidationErrors.NotSigned))
                sigErrorsList.Add("  - Документ не подписан");

            System.Text.StringBuilder sigErrorMessageBuilder = new System.Text.StringBuilder();
            sigErrorMessageBuilder.AppendLine("Выбранный файл подписи не проходит валидацию по причинам:");
            for (int i = 0; i < sigErrorsList.Count; i++)
            {
                if (i + 1 < sigErrorsList.Count)
                    sigErrorMessageBuilder.Append(sigErrorsList[i]).AppendLine(";");
                else
                    sigErrorMessageBuilder.Append(sigErrorsList[i]).Append(".");
            }
            return sigErrorMessageBuilder.ToString();
        }

        /// <summary>
        /// Swaps the current mail's PDF for a file the user picks. The old SIG and PDF are backed
        /// up to the temp folder and deleted, and the new PDF is copied in under its own name. The
        /// record is then renamed, marked unsigned, revalidated, given the new hash and saved. On
        /// any exception the new copy is removed and the backups are restored; the backups are
        /// deleted whatever the outcome.
        /// </summary>
        public bool LoadPDFFromFile(IWin32Window owner)
        {
            string newPdf = null;
            OpenFileDialog dialog = new OpenFileDialog();
            using (dialog)
            {
                dialog.Title = "Выбор файла документа";
                dialog.Filter = "Файл PDF (*.pdf)|*.pdf|Все файлы (*.*)|*.*";
                dialog.CheckFileExists = true;
                dialog.CheckPathExists = true;
                dialog.AutoUpgradeEnabled = true;
                dialog.Multiselect = false;

                var controller = SelectFileController.GetController(".pdf", owner);
                dialog.FileOk += controller.OnSelectOneFile_FileOk;
                try
                {
                    if (dialog.ShowDialog(owner) == DialogResult.OK)
                        newPdf = dialog.FileName;
                }
                finally
                {
                    dialog.FileOk -= controller.OnSelectOneFile_FileOk;
                }
            }

            // Выбранный файл PDF, который пользователь хочет загрузить.
            if (newPdf == null)
                return false;

            // Данные по текущему письму в форме.
            var mailInfo = _currentMailInfo;
            if (mailInfo == null)
                return false;

            // Проверка, что файл уже был добавлен в список писем.
            if (!_zipController.CanAddPdfFile(newPdf))
            {
                AlertHelper.Warning(owner, "Выбранный файл уже добавлен в пакет писем.");
                return false;
            }

            // MD5 выбранного файла PDF.
            var pdfSelectedFileHash = FileMD5.GetHashSum(newPdf);
            // Путь до текущего PDF-файла.
            var currentPdfFilePath = GetPDFFilePath(mailInfo.FileName);

            // Файлы, которые созданы и нужно будет удалить в случаи ошибки.
            var filesToDelete = new List<string>();

            string currentSigFileBackup = null;
            string currentPdfFileBackup = null;
            string newPdfFilePath = null;

            string currentSigFilePath = null;

            try
            {
                currentSigFilePath = GetSIGFilePath(mailInfo.FileName);
                if (File.Exists(currentSigFilePath))
                {
                    // The old signature belongs to the old document, so it is backed up and
                    // deleted here and not kept for the new PDF.
                    currentSigFileBackup = Path.Combine(Settings.TempFolder, Path.GetFileName(currentSigFilePath));
                    File.Copy(currentSigFilePath, currentSigFileBackup, true);
                    filesToDelete.Add(currentSigFileBackup);
                    File.Delete(currentSigFilePath);
                }

                if (File.Exists(currentPdfFilePath))
                {
                    currentPdfFileBackup = Path.Combine(Settings.TempFolder, Path.GetFileName(currentPdfFilePath));
                    File.Copy(currentPdfFilePath, currentPdfFileBackup, true);
                    filesToDelete.Add(currentPdfFileBackup);
                    File.Delete(currentPdfFilePath);
                }

                // Keeps the old PDF's folder but takes the new file's name: replacing
                // extract\a.pdf with C:\docs\b.pdf gives extract\b.pdf.
                newPdfFilePath = Path.Combine(Path.GetDirectoryName(currentPdfFilePath), Path.GetFileName(newPdf));
                File.Copy(newPdf, newPdfFilePath);

                // FileName is set before ValidateMail runs, and the mail is marked unsigned first,
                // so validation sees the new document without a signature.
                mailInfo.FileName = Path.GetFileName(newPdf);
                SetMailNotSigned(mailInfo);
                _zipController.ValidateMail(mailInfo);
                mailInfo.PdfHash = pdfSelectedFileHash;
                _dataWorker.Update(_currentIndex, mailInfo);
                return true;
            }
            catch (Exception ex)
            {
                // The restore runs in its own try so that a failure there is only logged and the
                // user still sees the original replacement error.
                try
                {
                    if (File.Exists(newPdfFilePath))
                        File.Delete(newPdfFilePath);

                    // Backups are copied back with overwrite; File.Exists returns false for a null
                    // path, so backups that were never made are skipped.
                    if (File.Exists(currentPdfFileBackup) && !string.IsNullOrEmpty(currentPdfFilePath))
                        File.Copy(currentPdfFileBackup, currentPdfFilePath, true);

                    if (File.Exists(currentSigFileBackup) && !string.IsNullOrEmpty(currentSigFilePath))
                        File.Copy(currentSigFileBackup, currentSigFilePath, true);
                }
                catch (Exception ex2)
                {
                    _log.Error($"Произошла ошибка при восстановлении старых файлов PDF и SIG", ex2);
                }

                _log.Error("Произошла ошибка при замене PDF документа в данных отправления.", ex);
                AlertHelper.Error(owner, "Произошла ошибка при замене PDF документа в данных отправления.");
                return false;
            }
            finally
            {
                // Runs after success and after a restore alike, so the backups exist only for the
                // length of this call.
                foreach (var filePathToDelete in filesToDelete)
                {
                    try
                    {
                        File.Delete(filePathToDelete);
                    }
                    catch (Exception ex)
                    {
                        _log.Error($"Произошла ошибка при удалении файла \"{filePathToDelete}\".", ex);
                    }
                }
            }
        }

        /// <summary>
        /// Adds a new mail from a PDF the user picks. It rejects files already in the package,
        /// copies the PDF into the extract folder, creates a MailInfo with the file name and MD5,
        /// validates it, appends it and makes it current.
        /// </summary>
        public bool CreateNewFromPdfFile(IWin32Window owner)
        {
            string newFilePath = null;
            OpenFileDialog dialog = new OpenFileDialog();
            using (dialog)
            {
                dialog.Title = "Выбор файла документа";
                dialog.Filter = "Файл PDF (*.pdf)|*.pdf|Все файлы (*.*)|*.*";
                dialog.CheckFileExists = true;
                dialog.CheckPathExists = true;
                dialog.AutoUpgradeEnabled = true;
                dialog.Multiselect = false;

                var controller = SelectFileController.GetController(".pdf", owner);
                dialog.FileOk += controller.OnSelectOneFile_FileOk;
                try
                {
                    if (dialog.ShowDialog(owner) == DialogResult.OK)
                        newFilePath = dialog.FileName;
                }
                finally
                {
                    dialog.FileOk -= controller.OnSelectOneFile_FileOk;
                }
            }

            // Выбранный файл PDF, который пользователь хочет загрузить.
            if (newFilePath == null)
                return false;

            var fileName = Path.GetFileName(newFilePath);

            // MD5 выбранного файла PDF.
            var pdfSelectedFileHash = FileMD5.GetHashSum(newFilePath);

            // Проверка, что файл уже был добавлен в список писем.
            if (!_zipController.CanAddPdfFile(newFilePath))
            {
                AlertHelper.Warning(owner, "Выбранный файл уже добавлен в пакет писем.");
                return false;
            }

            var filePath = Path.Combine(_archiveExtractDir, Path.GetFileName(newFilePath));
            try
            {
                // Copies without overwrite, so a file of the same name already in the extract
                // folder throws and is reported through the catch below.
                File.Copy(newFilePath, filePath);

                // Добавление нового файла в список таблицы.
                var mailInfo = new MailInfo();
                mailInfo.FileName = fileName;
                mailInfo.PdfHash = pdfSelectedFileHash;
                _zipController.ValidateMail(mailInfo);
                _dataWorker.Add(mailInfo);
                // The new mail is appended last: with 4 mails before the add, Count becomes 5 and
                // the index becomes 4.
                _currentIndex = _dataWorker.Count - 1;
                _currentMailInfo = _dataWorker.GetByIndex(_currentIndex);
                return true;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при добавлении документа PDF.", ex);
                AlertHelper.Error(owner, $"Произошла ошибка при добавлении документа PDF.\r\n\r\n{ex.Message}");
                return false;
            }
        }

        public bool GetValueUseGeneralAddressReturn()
        {
            return _zipController.UseGeneralAddressReturn;
        }

        /// <summary>
        /// Stores the new flag on ZipController first. The general return address is pushed to all
        /// mails only when the flag changes from false to true. On an exception the flag is not
        /// reverted and false is returned.
        /// </summary>
        public bool SetUseGeneralAddressReturn(bool newUseGeneralAddressReturn, string currentAddressReturn, IWin32Window owner)
        {
            // Запоминание старого значения UseGeneralAddressReturn.
            bool oldUseGeneralAddressReturn = _zipController.UseGeneralAddressReturn;

            // Установка нового значения UseGeneralAddressReturn (может быть не новое значение).
            _zipController.UseGeneralAddressReturn = newUseGeneralAddressReturn;

            try
            {
                // Расширение текущего значения AddressReturn для всех писем.
                if (oldUseGeneralAddressReturn == false)
                {
                    if (newUseGeneralAddressReturn == true)
                    {
                        _zipController.SetGeneralAddressReturn(currentAddressReturn);
                        // Reloads the cached mail from the worker so that it matches the stored
                        // record after the general address has been applied.
                        _currentMailInfo = GetCurrentItem();
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при установке общего значения адреса возврата во все отправления.", ex);
                AlertHelper.Error(owner, "Произошла ошибка при установке общего значения адреса возврата во все отправления.");
            }
            return false;
        }

        public void OpenMailItemValidationErrorsDialog(string mailItemJson, IWin32Window owner)
        {
            // Passes the zero-based current index together with the form's JSON to ZipController,
            // which shows the dialog.
            _zipController.ShowMailItemValidationError(_currentIndex, mailItemJson, owner);
        }
    }
}
