/*
 * Manages one mail-batch archive that has been unpacked into a working folder, with its per-mail
 * data held in a file-backed cache of MailInfo items. Rebuilding writes the cache out as an Excel
 * sheet in the folder, then zips the whole folder into a temp archive and records that archive's
 * MD5. Validation checks the temp archive's size and contents, and also builds two lists of
 * 1-based mail positions: rows with missing required data and rows with any invalid data. Hashes
 * of the cache file, the opened archive and the temp archive decide when to rebuild and whether
 * saving is needed. Signing backs up an existing signature file and restores it if signing fails.
 */
using log4net;
using Newtonsoft.Json;
using MIRENOR.API.Enums;
using MIRENOR.API.Interfaces.DigitalSignature;
using MIRENOR.API.Models;
using MIRENOR.API.Service;
using MIRENOR.API.Service.DigitalSignature;
using MIRENOR.API.Service.DigitalSignature.Forms;
using MIRENOR.App.Core.FileCache;
using MIRENOR.App.Domain;
using MIRENOR.App.Helpers;
using MIRENOR.App.Mappers;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using static System.Windows.Forms.LinkLabel;
using MIRENOR.App;

namespace MIRENOR.App.Core.ZIP
{
    public class ZipController
    {
        private ILog _log = LogManager.GetLogger(typeof(ZipController));
        /// <summary>
        /// Working folder holding the unpacked archive contents; CreateTempArchive zips it and path
        /// helpers resolve file names against it.
        /// </summary>
        private string _extractedArchiveDir;
        private string _tempZipFileDir;
        /// <summary>
        /// Source of the MailInfo items, read lazily through GetYieldItem in cache order; that
        /// order defines the 1-based mail positions.
        /// </summary>
        private IFileCacheWorker<MailInfo> _mailInfoWorker;
        /// <summary>
        /// 1-based positions of mails that lack a required field or, when filled from the cache,
        /// have any signature error.
        /// </summary>
        private IEnumerable<int> _requiredFieldErrorsIndexes = Enumerable.Empty<int>();
        private IEnumerable<int> _validationErrorIndexes = Enumerable.Empty<int>();
        private string _excelPath;
        /// <summary>
        /// MD5 of the cache file at the last check; RecreateArchiveIfChanged rebuilds only when it
        /// changes.
        /// </summary>
        private string _mailInfoHash;
        private string _tempZipFilePath;
        private ZIPArchiveValidationErrors _currentZipValidationState;
        private string _resultArchiveFilePath;
        /// <summary>
        /// Hash of the saved result archive; IsNeedToSave compares it with _tempZipMD5, the hash of
        /// the last rebuilt temp archive.
        /// </summary>
        private string _openedArchiveMD5;
        private string _tempZipMD5;

        public string TempArchiveFilePath { get => _tempZipFilePath; }

        public string ResultArchiveFilePath
        {
            get => _resultArchiveFilePath;
            set
            {
                _resultArchiveFilePath = value;
                // The file is hashed only if it exists; otherwise the previous hash stays in
                // place.
                if (File.Exists(value))
                {
                    _openedArchiveMD5 = FileMD5.GetHashSum(value);
                }
            }
        }

        public ZIPArchiveValidationErrors ZipValidationResult => _currentZipValidationState;
        public IEnumerable<int> RequiredFieldsValidationErrorIndexes => _requiredFieldErrorsIndexes;
        public IEnumerable<int> ValidationErrorIndexes => _validationErrorIndexes;
        public bool UseGeneralAddressReturn { get; set; }
        public string GeneralAddressReturn { get; private set; }

        public ZipController(string tempArchiveDir, IFileCacheWorker<MailInfo> mailInfoWorker, Encoding sourceZipEncoding, 
            ZIPArchiveValidationErrors currentZipValidationResult = 0, string resultArchiveFilePath = null)
        {
            _extractedArchiveDir = tempArchiveDir;
            if (!Directory.Exists(tempArchiveDir))
            {
                Directory.CreateDirectory(tempArchiveDir);
            }
            _tempZipFileDir = Settings.TempFolder;
            // Takes the first 8 characters of a new GUID to get a unique name, for example
            // "archive3f2a9c1b.zip".
            var tempZipFileName = $"archive{Guid.NewGuid().ToString().Substring(0, 8)}.zip";
            _tempZipFilePath = Path.Combine(_tempZipFileDir, tempZipFileName);
            _mailInfoWorker = mailInfoWorker;
            // Only the top level of the folder is searched, and the extension is lowercased first,
            // so "Data.XLSX" also matches; the sheet is recreated at this path on every rebuild.
            _excelPath = Directory.GetFiles(_extractedArchiveDir).FirstOrDefault(f => Path.GetExtension(f).ToLower() == ".xlsx");
            // With no sheet in the folder, the path still points at "Postal.xlsx" so
            // CreateTempArchive has somewhere to write one.
            if (_excelPath == null) _excelPath = Path.Combine(_extractedArchiveDir, "Postal.xlsx");
            // This first cache hash is the baseline RecreateArchiveIfChanged compares against.
            _mailInfoHash = FileMD5.GetHashSum(mailInfoWorker.CacheFilePath);
            _currentZipValidationState = currentZipValidationResult;
            // An existing sheet seeds the per-mail error lists before the first validation; any
            // exception from reading it propagates out of the constructor.
            if (File.Exists(_excelPath))
            {
                FillMailValidationErrorsListFromExcel(_excelPath);
            }
            _resultArchiveFilePath = resultArchiveFilePath;
            if(_resultArchiveFilePath != null)
            {
                // Unlike the property setter, the file's existence is not checked before hashing.
                _openedArchiveMD5 = FileMD5.GetHashSum(resultArchiveFilePath);
            }
        }

        public void CreateTempArchive()
        {
            try
            {
                // ZipFile.CreateFromDirectory throws if the destination file already exists, so
                // the old temp archive must go first.
                if (File.Exists(_tempZipFilePath))
                {
                    File.Delete(_tempZipFilePath);
                }

                if (File.Exists(_excelPath))
                {
                    // The sheet is deleted and regenerated from the cache, so the archive always
                    // carries the current mail data rather than the originally unpacked sheet.
                    File.Delete(_excelPath);
                }

                ExcelService.ExportDeliveryDetailsToExcelSafe(GetDeliveryDetails(), _excelPath);
                // With includeBaseDirectory false, entries are relative to the working folder, and
                // entry names are written in Settings.ArchiveEncoding.
                ZipFile.CreateFromDirectory(_extractedArchiveDir, _tempZipFilePath, CompressionLevel.Optimal, false, Settings.ArchiveEncoding);

                // Recorded so IsNeedToSave can tell whether this rebuild differs from the saved
                // archive.
                _tempZipMD5 = FileMD5.GetHashSum(_tempZipFilePath);
            }
            catch (Exception ex)
            {
                // Any failure in deleting, exporting or zipping surfaces as one
                // ApplicationException, with the original exception as the inner one.
                throw new ApplicationException("Произошла ошибка при подготовке архива.", ex);
            }
        }

        public void RecreateArchiveIfChanged()
        {
            var prevHash = _mailInfoHash;
            _mailInfoHash = FileMD5.GetHashSum(_mailInfoWorker.CacheFilePath);
            // Rebuilding happens only when a hash is obtained and it differs from the previous
            // one; an unchanged cache leaves both the temp archive and the validation state alone.
            if (!string.IsNullOrEmpty(_mailInfoHash) && _mailInfoHash != prevHash)
            {
                // Validation must follow the rebuild because it measures the new temp archive's
                // size.
                CreateTempArchive();
                ValidateCurrentZip();
            }
        }

        public void ValidateCurrentZip()
        {
            if (!File.Exists(_tempZipFilePath))
            {
                CreateTempArchive();
            }
            var validationResult = ZIPArchiveValidationErrors.None;
            validationResult |= ValidateZIPService.ValidateZipFileSize(TempArchiveFilePath);
            // The packed-files check runs only when the size check passes, so an oversized archive
            // reports the size flag alone.
            if (validationResult == ZIPArchiveValidationErrors.None)
            {
                validationResult |= ValidateZIPService.ValidateZipPackedFiles(_extractedArchiveDir);
            }

            // The per-mail lists are recomputed from the cache, replacing any lists seeded from
            // the Excel sheet in the constructor.
            FillMailValidationErrorsListFromCache();

            // This overwrites the state passed to the constructor.
            _currentZipValidationState = validationResult;
        }

        public string GetZipValidationErrorText()
        {
            // Each archive-level flag set in the state adds one bullet line, in the order below.
            var result = _currentZipValidationState;
            var text = new StringBuilder();
            if (result.HasFlag(ZIPArchiveValidationErrors.ZIPSizeMore100MB))
                text.AppendLine("· Размер архива превышает 100 МБ");
            if (result.HasFlag(ZIPArchiveValidationErrors.PDFCountMoreThan5000))
                text.AppendLine("· Количество файлов PDF больше 5000");
            if (result.HasFlag(ZIPArchiveValidationErrors.SIGCountMoreThan5000))
                text.AppendLine("· Количество файлов откреплённой подписи больше 5000");
            if(result.HasFlag(ZIPArchiveValidationErrors.ExcelNotExist))
                text.AppendLine("· Файл Excel с данными об отправлениях отсутствует в архиве");
            if (result.HasFlag(ZIPArchiveValidationErrors.MultipleExcelExist))
                text.AppendLine("· В архиве должен быть только один файл Excel с данными об отправлениях");
            if (result.HasFlag(ZIPArchiveValidationErrors.HasFilesThatNotInExcel))
                text.AppendLine("· В архиве содержатся документы, которые не указаны в файле Excel");
            if (result.HasFlag(ZIPArchiveValidationErrors.HasFilesInExcelButNotInArchive))
                text.AppendLine("· В документе Excel упоминаются имена файлов, которые отсутствуют в архиве");
            if (result.HasFlag(ZIPArchiveValidationErrors.MailsCountMoreThan5000))
                text.AppendLine("· В документе Excel более 5000 отправлений");

            if(_requiredFieldErrorsIndexes == null)
            {
                _requiredFieldErrorsIndexes = Enumerable.Empty<int>();
            }
            if(_validationErrorIndexes == null)
            {
                _validationErrorIndexes = Enumerable.Empty<int>();
            }

            // The per-mail position lines are left out when the sheet is missing or duplicated,
            // since those positions come from sheet or cache rows.
            if (!result.HasFlag(ZIPArchiveValidationErrors.ExcelNotExist) &&
                !result.HasFlag(ZIPArchiveValidationErrors.MultipleExcelExist))
            {
                if (_requiredFieldErrorsIndexes.Any())
                {
                    // Positions are joined with commas, so lists {2, 5} produce "... 2, 5".
                    text.AppendFormat("· Не заполнены обязательные поля в отправлениях {0}", string.Join(", ", _requiredFieldErrorsIndexes)).AppendLine();
                }
                if (_validationErrorIndexes.Any())
                {
                    text.AppendFormat("· Есть некорректно заполненные данные в отправлениях {0}", string.Join(", ", _validationErrorIndexes)).AppendLine();
                }
            }

            return text.ToString();
        }

        public bool IsValid()
        {
            // An empty or absent cache is never valid, even when no error flags or positions are
            // recorded.
            if (_mailInfoWorker == null || _mailInfoWorker.Count == 0) return false;
            return _currentZipValidationState == ZIPArchiveValidationErrors.None &&
                   !_requiredFieldErrorsIndexes.Any() && !_validationErrorIndexes.Any();
        }

        /// <summary>
        /// Lazy, so each MailInfo is mapped only as the Excel export enumerates it.
        /// </summary>
        private IEnumerable<DeliveryDetails> GetDeliveryDetails()
        {
            var enumerator = _mailInfoWorker.GetYieldItem();
            foreach (var mailInfo in enumerator)
            {
                var details = DeliveryDetailsMapper.MapToDeliveryDetails(mailInfo);
                yield return details;
            }
        }

        

        private void FillMailValidationErrorsListFromExcel(string excelFilePath)
        {
            List<int> requiredFieldErrorList = new List<int>();
            List<int> validationErrorList = new List<int>();
            try
            {
                var parsedPosts = ExcelService.ReadDeliveryDetailsFromExcel(excelFilePath);
                var currentIndex = 0;
                foreach (var post in parsedPosts)
                {
                    // Positions start at 1: the first row is 1 and the third is 3.
                    currentIndex++;
                    var validationResult = ValidateService.ValidateDeliveryDetails(post);
                    if (!IsFilledRequiredFields(validationResult))
                    {
                        requiredFieldErrorList.Add(currentIndex);
                    }
                    // A row with a missing required field also has non-None flags, so it lands in
                    // both lists.
                    if (validationResult != DeliveryDetailsNoValidFields.None)
                    {
                        validationErrorList.Add(currentIndex);
                    }
                }
            }
            finally
            {
                // Assigned in finally so that even if reading fails partway, the lists cover the
                // rows processed so far; the exception still propagates.
                _requiredFieldErrorsIndexes = requiredFieldErrorList;
                _validationErrorIndexes = validationErrorList;
            }
        }

        private void FillMailValidationErrorsListFromCache()
        {
            List<int> requiredFieldErrorList = new List<int>();
            List<int> validationErrorList = new List<int>();
            try
            {
                var mailInfoList = _mailInfoWorker.GetYieldItem();
                var currentIndex = 0;
                var defaultSignError = SignatureValidationErrors.None;
                foreach (var mailInfo in mailInfoList)
                {
                    currentIndex++;
                    var currentPost = DeliveryDetailsMapper.MapToDeliveryDetails(mailInfo);
                    var validationResult = ValidateService.ValidateDeliveryDetails(currentPost);
                    // Unlike the Excel path, any signature error also counts here, so an unsigned
                    // mail appears under the missing-required-fields message.
                    if (!IsFilledRequiredFields(validationResult) || mailInfo.SignatureValidationErrors != defaultSignError)
                    {
                        requiredFieldErrorList.Add(currentIndex);
                    }
                    if (validationResult != DeliveryDetailsNoValidFields.None)
                    {
                        validationErrorList.Add(currentIndex);
                    }
                }
            }
            finally
            {
                _requiredFieldErrorsIndexes = requiredFieldErrorList;
                _validationErrorIndexes = validationErrorList;
            }
        }

        /// <summary>
        /// Returns false if any of the seven required-field flags is set, and true when only
        /// optional-field flags or none are set.
        /// </summary>
        private bool IsFilledRequiredFields(DeliveryDetailsNoValidFields ddv)
        {
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.FILE_NAME)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.RECIPIENT_TYPE)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_TO)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.RECIPIENT)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.LETTER_REG_NUMBER)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.MAILCATEGORY)) return false;
            if (ddv.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_RETURN)) return false;
            return true;
        }

        public void SetGeneralAddressReturn(string newGeneralAddressReturn)
        {
            // The flag is set before the cached items are rewritten, and every item receives the
            // same return address.
            UseGeneralAddressReturn = true;
            this.GeneralAddressReturn = newGeneralAddressReturn;
            // The lambda reads the property at run time, and by then the property already holds
            // the new value.
            Action<MailInfo> updateAction = (m) => m.AddressForReturn = GeneralAddressReturn;
            // The temp archive is not rebuilt here; RecreateArchiveIfChanged notices only if the
            // cache file's content changes.
            _mailInfoWorker.UpdateAll(updateAction);
        }

        public void ShowMailItemValidationError(int index, string mailItemJson, IWin32Window owner)
        {
            // The item comes from the caller as JSON, so the report reflects that snapshot, not
            // necessarily the cached copy.
            var mailItem = JsonConvert.DeserializeObject<MailInfo>(mailItemJson);
            // Only the delivery-detail flags are recomputed; the signature and PDF flags are used
            // exactly as they appear in the JSON.
            var unvalidProps = ValidateService.ValidateDeliveryDetails(DeliveryDetailsMapper.MapToDeliveryDetails(mailItem));
            mailItem.DeliveryDetailsNoValidFields = unvalidProps;
            var signUnvalidProps = mailItem.SignatureValidationErrors;
            var pdfUnvalidProps = mailItem.PDFValidationErrors;
            if (unvalidProps == 0 && signUnvalidProps == 0 && pdfUnvalidProps == 0)
            {
                // The index is zero-based, so index 0 is shown to the user as mail №1.
                AlertHelper.Info(owner, $"Отправление №{index + 1} готово к подаче на сервис \"Отправка\" Почты России");
            }
            else
            {
                var errorText = GetMailInfoValidationErrorText(index, mailItem);
                AlertHelper.Warning(owner, errorText);
            }
        }

        /// <summary>
        /// Builds one indented bullet line per problem under a "mail №N" header, with N = index +
        /// 1.
        /// </summary>
        private string GetMailInfoValidationErrorText(int index, MailInfo mailInfo)
        {
            var errorText = new StringBuilder();
            errorText.AppendFormat("Отправление №{0}:", index + 1).AppendLine();
            var unvalidProps = mailInfo.DeliveryDetailsNoValidFields;
            var signUnvalidProps = mailInfo.SignatureValidationErrors;
            var pdfUnvalidProps = mailInfo.PDFValidationErrors;
            if (signUnvalidProps.HasFlag(SignatureValidationErrors.NotSigned))
            {
                errorText.AppendLine("  · Документ не подписан");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.FILE_NAME))
            {
                errorText.AppendLine("  · Название файла более 50 символов");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.RECIPIENT_TYPE))
            {
                errorText.AppendLine("  · Не указан получатель");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_TO))
            {
                errorText.AppendLine("  · Не указан адрес получателя");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.MAILCATEGORY))
            {
                errorText.AppendLine("  · Не указана категория письма");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_RETURN))
            {
                errorText.AppendLine("  · Не указан адрес отправителя");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.LETTER_REG_NUMBER))
            {
                errorText.AppendLine("  · Не указан номер письма");
            }
            if (pdfUnvalidProps.HasFlag(PDFValidationErrors.PDFNotExist))
            {
                errorText.AppendLine("  · PDF не найден");
            }
            if (pdfUnvalidProps.HasFlag(PDFValidationErrors.PDFSizeMoreFiveMB))
            {
                errorText.AppendLine("  · Файл PDF превышает допустимый размер (5МБ)");
            }
            if (pdfUnvalidProps.HasFlag(PDFValidationErrors.PDFPagesNumMoreFive))
            {
                errorText.AppendLine("  · Файл PDF содержит больше 5 страниц");
            }
            if (signUnvalidProps.HasFlag(SignatureValidationErrors.SIGMoreThan1MB))
            {
                // The signature file's real extension goes into the message when the file exists,
                // for example ".P7S"; otherwise the default ".SIG" is shown.
                var sigFilePath = GetSIGFilePath(mailInfo.FileName);
                var sigFileExtension = ".SIG";
                if (File.Exists(sigFilePath))
                {
                    sigFileExtension = Path.GetExtension(sigFilePath).ToUpper();
                }
                errorText.AppendFormat("  · Файл откреплённой подписи ({0}) превышает допустимый размер (1МБ)", sigFileExtension).AppendLine();
            }
            // For registered mail to a non-person recipient with an empty INN, a missing-INN
            // message replaces the invalid-INN message.
            if (mailInfo.MailCategory == MailCategory.Registered && !mailInfo.RecepientIsPerson && string.IsNullOrEmpty(mailInfo.INN))
            {
                errorText.AppendLine("  · ИНН должен быть указан, если получатель - юридическое лицо");
            }
            else if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.INN))
            {
                errorText.AppendLine("  · ИНН получателя введён некорректно");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.KPP))
            {
                errorText.AppendLine("  · КПП получателя введён некорректно");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.SNILS))
            {
                errorText.AppendLine("  · СНИЛС получателя введён некорректно");
            }
            // Title length is checked directly here rather than through a validation flag: any
            // title longer than 200 characters is reported.
            if (!string.IsNullOrWhiteSpace(mailInfo.LetterTitle) && mailInfo.LetterTitle.Length > 200)
            {
                errorText.AppendLine("  · Название письма превышает допустимый размер");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.SENDERCOMMENT))
            {
                errorText.AppendLine("  · Комментарий для бланка о вручении превышает допустимый размер");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.ADDITIONAL_INFO))
            {
                errorText.AppendLine("  · Дополнительная информация адресного блока превышает допустимый размер");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.LETTER_COMMENT))
            {
                errorText.AppendLine("  · Комментарий в ф. 103 для отправлений с типом заказное превышает допустимый размер");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.M4D_REFERENCE))
            {
                errorText.AppendLine("  · Место хранения машиночитаемой доверенности превышает допустимый размер");
            }
            if (unvalidProps.HasFlag(DeliveryDetailsNoValidFields.M4D_INFO))
            {
                errorText.AppendLine("  · Информация о машиночитаемой доверенности превышает допустимый размер");
            }
            return errorText.ToString();
        }

        /// <summary>
        /// Example: "doc" becomes "doc.pdf" in the working folder, and this returns "doc.pdf.p7s"
        /// if that file exists, else "doc.pdf.sig".
        /// </summary>
        internal string GetSIGFilePath(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("Имя файла не должно быть пустым.");
            }
            if (!Path.HasExtension(fileName))
            {
                fileName += ".pdf";
            }
            var pdfPath = GetPDFFilePath(fileName);
            if (File.Exists(pdfPath + ".p7s"))
            {
                return pdfPath + ".p7s";
            }
            return pdfPath + ".sig";
        }

        internal string GetPDFFilePath(string fileName)
        {
            // Resolves against this instance's working folder; the static variant lets callers
            // supply any folder.
            return SGetPDFFilePath(_extractedArchiveDir, fileName);
        }

        internal static string SGetPDFFilePath(string extractedZipDir, string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("Имя файла не должно быть пустым.");
            }
            // A name with no extension, such as "letter", gets ".pdf" appended, so it becomes
            // "letter.pdf".
            if (!Path.HasExtension(fileName))
            {
                fileName += ".pdf";
            }
            return Path.Combine(extractedZipDir, fileName);
        }

        internal string OpenDigitalSignature(IWin32Window ownerForm)
        {
            // A relative page path with a single element, so Path.Combine returns it unchanged.
            string htmlFolder = Path.Combine(new string[] { "html\\mirenor.app\\index.html" });
            string pageQueryParam = "?page=digital_signature";

            using (var digitalForm = new DigitalServiceForm(htmlFolder, ResultArchiveFilePath, pageQueryParam))
            {
                digitalForm.ShowDialog();
                // The selected certificate's serial is returned only on OK; any other way of
                // closing the dialog yields null.
                if(digitalForm.DialogResult == DialogResult.OK)
                {
                    return digitalForm.SelectedCertificate.SerialNumber;
                }
            }
            return null;
        }

        internal X509Certificate2 Sign(string serialNumber, string pdfFilePath, string sigFilePath)
        {
            var certStore = new CertificateStore();
            var certificate = certStore.FindBySerialNum(serialNumber);
            string sigBackupFilePath = null;
            // An existing signature file is copied to the temp folder, overwriting a same-named
            // copy, and then deleted, so signing writes a fresh file.
            if (File.Exists(sigFilePath))
            {
                sigBackupFilePath = Path.Combine(Settings.TempFolder, Path.GetFileName(sigFilePath));
                File.Copy(sigFilePath, sigBackupFilePath, true);
                File.Delete(sigFilePath);
            }
            try
            {
                certificate.Sign(pdfFilePath, sigFilePath);
                return certificate.X509Certificate2;
            }
            catch (Exception)
            {
                if (!string.IsNullOrEmpty(sigBackupFilePath))
                {
                    try
                    {
                        // A partially written signature is removed before the backup is moved back
                        // into place.
                        if (File.Exists(sigFilePath)) File.Delete(sigFilePath);
                        File.Move(sigBackupFilePath, sigFilePath);
                    }
                    catch (Exception e)
                    {
                        // A restore failure is only logged, so the signing exception that follows
                        // is the one callers see.
                        _log.Error("Произошла ошибка при восстановлении старого файла подписи из резервной копии.", e);
                    }
                }
                // Rethrowing with a bare throw keeps the original stack trace.
                throw;
            }
            finally
            {
                // After a successful restore the backup has been moved away, so this deletes it
                // only on success or when the restore failed.
                if(!string.IsNullOrEmpty(sigBackupFilePath) && File.Exists(sigBackupFilePath))
                {
                    File.Delete(sigBackupFilePath);
                }
            }
        }

        /// <summary>
        /// Rejects a missing path, a file whose MD5 matches an item's PdfHash, a name already used
        /// by an item, or a name already present in the working folder.
        /// </summary>
        public bool CanAddPdfFile(string newPdfFilePath)
        {
            if (string.IsNullOrEmpty(newPdfFilePath) || !File.Exists(newPdfFilePath)) return false;
            var fileName = Path.GetFileName(newPdfFilePath);
            var pdfFileHash = FileMD5.GetHashSum(newPdfFilePath);
            var checkPdfPath = Path.Combine(_extractedArchiveDir, fileName);
            var items = _mailInfoWorker.GetYieldItem();
            foreach(var item in items)
            {
                if(item.PdfHash == pdfFileHash) return false;
                if(item.FileName == fileName) return false;
                // This folder check runs inside the loop, so it is reached only when the cache
                // yields at least one item.
                if (File.Exists(checkPdfPath)) return false;
            }
            return true;
        }

        /// <summary>
        /// Call after writing the result archive, so IsNeedToSave compares against what was just
        /// saved.
        /// </summary>
        public void RefreshOpenedMD5()
        {
            if (File.Exists(_resultArchiveFilePath))
            {
                _openedArchiveMD5 = FileMD5.GetHashSum(_resultArchiveFilePath);
            }
        }

        internal bool IsNeedToSave()
        {
            // With no opened archive hash, nothing has been saved yet, so saving is needed.
            if (_openedArchiveMD5 == null) return true;
            if (_openedArchiveMD5 != null && _tempZipMD5 == null) return false; //не было изменений
            if (_tempZipMD5 == null) return true;
            // Example: opened hash A with temp hash B needs saving, while A with A does not.
            return _openedArchiveMD5 != _tempZipMD5;
        }

        internal void ValidateMail(MailInfo mailInfo)
        {
            var dds = DeliveryDetailsMapper.MapToDeliveryDetails(mailInfo);
            // Delivery-detail flags are recomputed every time, but the PDF and signature checks
            // below run only when the file's content has changed.
            mailInfo.DeliveryDetailsNoValidFields = ValidateService.ValidateDeliveryDetails(dds);

            var savedPdfHash = mailInfo.PdfHash;
            var pdfPath = !string.IsNullOrEmpty(mailInfo.FileName) ? GetPDFFilePath(mailInfo.FileName) : null;
            var currentPdfHash = FileMD5.GetHashSum(pdfPath);
            // The PDF is revalidated only when a hash was obtained and it differs from the stored
            // PdfHash.
            if (currentPdfHash != null && savedPdfHash != currentPdfHash)
            {
                mailInfo.PDFValidationErrors = ValidateService.ValidatePDF(pdfPath);
            }
            var savedSigHash = mailInfo.SigHash;
            var sigPath = !string.IsNullOrEmpty(mailInfo.FileName) ? GetSIGFilePath(mailInfo.FileName) : null;
            var currentSigHash = FileMD5.GetHashSum(sigPath);
            if (currentSigHash != null && savedSigHash != currentSigHash)
            {
                // The signature is checked against the current PDF path, and only when the
                // signature file's hash differs from the stored SigHash.
                mailInfo.SignatureValidationErrors = ValidateService.ValidateSignature(pdfPath, sigPath);
            }
        }
    }
}
