/*
 * Keeps one batch of outgoing mail items: records in a file-backed store, with their PDFs and
 * signatures in an extraction folder under the temp folder, and a ZipController that builds and
 * validates a temp archive from that folder. A batch is either started empty by Reset or loaded by
 * ExtractZip. ExtractZip checks the zip, extracts it, reads the single spreadsheet inside and
 * validates every row's PDF, signature and fields before it accepts the batch. Adding PDFs,
 * signing and deleting change the folder and the store, and the temp archive is then rebuilt or
 * revalidated so that IsValid stays current. Saving copies the temp archive to a path the user
 * picks, or overwrites the earlier target after making a backup it can roll back to. The store and
 * the controller are replaced together, and most public methods assume both are set, with mail
 * indexes from the UI arriving as JSON arrays of store positions.
 */
using log4net;
using Newtonsoft.Json;
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using MIRENOR.App.Core.Certificates;
using MIRENOR.App.Core.FileCache;
using MIRENOR.App.Core.RAMS;
using MIRENOR.App.Core.WinOpenFileDialog;
using MIRENOR.App.Core.ZIP;
using MIRENOR.App.Domain;
using MIRENOR.App.Forms.MailProps;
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
using MIRENOR.API.Service;

namespace MIRENOR.App.Forms.MailList
{
    /// <summary>
    /// Контроллер формы со списком документов к отправке
    /// </summary>
    internal class MailListController : IDisposable
    {
        /// <summary>
        /// One static logger is shared by all instances. Each error path here logs the exception to
        /// it before showing an alert.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(MailListController));

        /// <summary>
        /// The extraction folder lies inside Settings.TempFolder, so Reset's recursive delete of
        /// TempFolder also wipes any extracted PDFs, signatures and backups from an earlier batch.
        /// </summary>
        private readonly String _archiveExtractDir = Path.Combine(Settings.TempFolder, "extract");
        /// <summary>
        /// File-backed store of mail records for the current batch. It is disposed and replaced
        /// rather than cleared, and a record's position in it is the mail index the UI sends back
        /// in JSON arrays.
        /// </summary>
        private IFileCacheWorker<MailInfo> _mailInfoWorker;
        /// <summary>
        /// Validation flags for the last archive opened. ExtractZip sets them from the size check
        /// and then only ORs in more, so WriteError can list every reason found at any stage.
        /// </summary>
        private ZIPArchiveValidationErrors _currentZipValidationErrors;
        /// <summary>
        /// Controller of the batch's temp archive. ExtractZip sets it to null while it builds a new
        /// batch, and it also stays null if Reset throws before creating it.
        /// </summary>
        private ZipController _zipController = null;

        /// <summary>
        /// конструктор
        /// </summary>
        public MailListController()
        {
            // Starting with an empty batch means the zip-path constructor, which chains here,
            // already has a usable state to keep if opening the file fails.
            Reset();
        }

        /// <summary>
        /// конструктор с указанием архива zip для проверки
        /// </summary>
        /// <param name="startZipPath">архив для проверки</param>
        public MailListController(String startZipPath) : this()
        {
            // A missing path is skipped without a message, and the empty batch built by the
            // chained constructor remains.
            if (File.Exists(startZipPath))
            {
                //открываем переданный архив, для проверки
                try
                {
                    // The most recently opened form, if any, becomes the owner of any alert
                    // ExtractZip shows. With no open forms the owner stays null.
                    Form openWindow = null;
                    if (Application.OpenForms.Count > 0)
                        openWindow = Application.OpenForms[Application.OpenForms.Count - 1];

                    // ExtractZip reports its own errors and resets to an empty batch on failure.
                    // The catch below only resets again if an ApplicationException still escapes
                    // it.
                    ExtractZip(startZipPath, openWindow);
                }
                catch (ApplicationException)
                {
                    //архив не открылся, выдаём пустой
                    Reset();
                }
            }
        }

        /// <summary>
        /// Создание нового пакета отправлений
        /// </summary>
        public void Reset(IWin32Window owner = null)
        {
            //высобождаем ресурсы текущего пакета
            _mailInfoWorker?.Dispose();

            // The order matters: the old store is disposed above, then TempFolder is deleted with
            // the extraction folder and any temp archive in it, then a new store and controller
            // are built and an empty temp archive is created. Any failure is logged and shown but
            // not rethrown, so the fields may be left half-built.
            try
            {
                // очищение временной каталога 
                if (Directory.Exists(Settings.TempFolder))
                    Directory.Delete(Settings.TempFolder, true);

                //создаём новое хранилище данных об отправлениях
                _mailInfoWorker = new FileCacheWorker<MailInfo>();

                //новый контроллер
                _zipController = new ZipController(_archiveExtractDir, _mailInfoWorker, Settings.ArchiveEncoding);

                //создаём пустой архив с уникальным именем
                _zipController.CreateTempArchive();
                // Validating the new empty archive at once makes IsValid describe this batch
                // rather than the state left from the previous one.
                _zipController.ValidateCurrentZip();
            }
            catch (Exception ex)
            {
                // The exception is not rethrown. Callers such as ExtractZip's failure paths go on
                // with whatever state was built before it.
                _log.Error("Произошла ошибка при создании нового временного архива.", ex);
                // The owner may be null here, as when this runs from the constructors.
                AlertHelper.Error(owner,
                    "Произошла ошибка при создании нового временного архива.\r\n\r\n" + ex.Message);
            }
        }

        /// <summary>
        /// Проверка пакета
        /// </summary>
        public void ValidateZip()
        {
            // The controller is null when Reset failed before creating it. Validation is then
            // skipped.
            if (_zipController == null)
                return;

            _zipController.ValidateCurrentZip();
        }


        /// <summary>
        /// проверяет текущий пакет на валидность
        /// </summary>
        /// <returns></returns>
        public bool IsValid()
        {
            // A missing controller counts as invalid, so a batch whose Reset failed is never
            // reported ready to send.
            if (_zipController == null)
                return false;

            return _zipController.IsValid();
        }

        /// <summary>
        /// Выбор архива zip
        /// </summary>
        /// <param name="ownerWindow"></param>
        /// <returns></returns>
        public string SelectZipFile(IWin32Window ownerWindow)
        {
            // The dialog is disposed on every return path, including the early return of a chosen
            // file.
            using (var dialog = new OpenFileDialog())
            {
                dialog.Title = "Выбор архива";
                // The filter also offers all files. Screening the choice is left to the FileOk
                // handler attached below.
                dialog.Filter = "Файлы архивов (*.zip)|*.zip|Все файлы (*.*)|*.*";

                // The handler is obtained for the ".zip" extension. FileOk fires before the dialog
                // closes, which lets the handler cancel a selection.
                var processor = SelectFileController.GetController(".zip", ownerWindow);

                try
                {
                    dialog.FileOk += processor.OnSelectOneFile_FileOk;

                    // Only the chosen path is returned, or null on cancel. The archive is not
                    // opened here; callers pass the path to ExtractZip.
                    if (dialog.ShowDialog(ownerWindow) == DialogResult.OK)
                        return dialog.FileName;
                    else
                        return null;
                }
                finally
                {
                    // The handler is detached in finally, so it is removed even if ShowDialog
                    // throws.
                    dialog.FileOk -= processor.OnSelectOneFile_FileOk;
                }
            }
        }


        /// <summary>
        /// Replaces the current batch with the archive at filepath and returns true only when a
        /// ZipController was built over it. Every false result after the first two checks shows an
        /// alert and ends with an empty batch from Reset. The checks run in this order: path and
        /// extension, size and duplicate names on the zip itself, extraction, packed-file checks,
        /// exactly one spreadsheet, then at least one row that has a file name.
        /// </summary>
        public bool ExtractZip(String filepath, IWin32Window owner)
        {
            //Проверяем переданный файл

            if (!File.Exists(filepath))
            {
                _log.Error("Архив zip по указанному пути не существует (Путь до файла архива: "
                           + filepath + ").");
                AlertHelper.Error(owner, "Архив zip по указанному пути не существует");
                return false;
            }

            // The comparison uses the lower-cased path, so "BATCH.ZIP" is accepted and "batch.rar"
            // is rejected.
            if (!filepath.ToLower().EndsWith(".zip"))
            {
                _log.Error("Путь до файла должен содержать расширение .ZIP (Путь до файла архива: "
                           + filepath + ").");
                AlertHelper.Error(owner, "Путь до файла должен содержать расширение .ZIP");
                return false;
            }

            //Высвобождаем ресурсы
            if (_mailInfoWorker != null)
            {
                // The old batch is dropped before any check on the new archive. From here no
                // failure can return to the previous batch, so each failure path ends in Reset.
                _mailInfoWorker.Dispose();
                _mailInfoWorker = null;
            }

            // The old controller is only unreferenced here, not disposed.
            if (_zipController != null)
                _zipController = null;

            //флаг успешности результата
            bool isSuccess = false;

            // Everything from here to the end of the try is caught below. That includes the
            // ApplicationException from GetExcelPath and the one InitMailInfoFileWorker throws for
            // a file name outside the folder.
            try
            {
                //определяем кодировку
                var zipEncoding = ZipEncoding.Determine(filepath);

                //проверим размер и дубликаты файлов
                _currentZipValidationErrors = ValidateZIPService.ValidateZipFileSize(filepath);
                // The assignment above discards the flags of any earlier archive. From here each
                // check only adds flags with |=. If CanExtractZip then rejects the size or
                // duplicate flags, extraction is skipped, isSuccess stays false, and the error
                // path below lists the reasons.
                _currentZipValidationErrors |= ValidateZIPService.ValidateDuplicateFiles(filepath, zipEncoding);

                //Создаём пустую временную папку для распаковки из искомого архива
                if (Directory.Exists(_archiveExtractDir))
                    Directory.Delete(_archiveExtractDir, true);

                //если пакет не имеет таких ошибок, как ошибка в размере архива или дубликаты файлов, можно распаковать архив во временную папку
                if (CanExtractZip(_currentZipValidationErrors))
                {
                    // The folder was deleted just before, so extraction starts into an empty
                    // directory. Entry names are decoded with the detected encoding, which is also
                    // passed to the mail store and the controller.
                    ZipFile.ExtractToDirectory(filepath, _archiveExtractDir, zipEncoding);

                    //проверим файлы из архива на корректность
                    _currentZipValidationErrors |= ValidateZIPService.ValidateZipPackedFiles(_archiveExtractDir);

                    //если ошибок не было, можно попытаться работать с архивом, иными словами архив без ошибок, либо "отсутствует файл xlsx".
                    if (CanWorkWithZip(_currentZipValidationErrors))
                    {
                        //Ищем xlsx файл внутри папки с распакованным архивом (убеждаемся что xlsx всего один, если это не так или они отсутствуют - кидаем исключение)
                        var excelFilePath = GetExcelPath(_archiveExtractDir);

                        //инициализируем коллекцию данных об отправлениях, выгруженных из Excel
                        InitMailInfoFileWorker(excelFilePath, zipEncoding, _archiveExtractDir);

                        // This reads the store that InitMailInfoFileWorker has just filled, so the
                        // order of these two calls matters. A batch whose rows have no usable file
                        // name is rejected here.
                        if (!IsExcelIncorrectFormat(_currentZipValidationErrors))
                        {
                            //создаём контроллер пакета для распакованного архива
                            _zipController = new ZipController(_archiveExtractDir, _mailInfoWorker, zipEncoding, _currentZipValidationErrors, filepath);

                            // This is the only place that sets isSuccess to true, after the
                            // controller for the extracted folder exists.
                            isSuccess = true;
                        }
                        else
                        {
                            // Adding this flag makes WriteError name the spreadsheet problem even
                            // when the packed-file checks did not flag it.
                            _currentZipValidationErrors |= ZIPArchiveValidationErrors.ExcelIncorrectOrEmpty;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Reset runs first, so TempFolder is already gone and an empty batch exists before
                // the alert is shown. Only the exception message is shown on this path;
                // WriteError's list of flags is not.
                Reset(owner);

                _log.Error("Произошла ошибка при распаковке архива во временную папку.", ex);
                AlertHelper.Error(owner, "Произошла ошибка при распаковке архива во временную папку.\r\n\r\n" + ex.Message);

                try
                {
                    // A second attempt at removing the extraction folder, for when Reset's delete
                    // of TempFolder did not succeed. A failure here is only logged.
                    if (Directory.Exists(_archiveExtractDir))
                        Directory.Delete(_archiveExtractDir, true);
                }
                catch (Exception exc)
                {
                    _log.Error("Произошла ошибка при удалении временной папки, куда были распакованы файлы из архива.", exc);
                }

                // Exceptions end here with false and a plain error alert.
                return false;
            }

            //если ошибка открытия архива, то нам необходимо найти ошибку в архиве
            if (!isSuccess)
            {
                // The packed-file check runs again on the folder, which may have been deleted
                // before extraction was skipped. ORing the same flags twice changes nothing, and
                // any exception is only logged, so the warning below is still shown.
                try
                {
                    //проверим файлы из архива на корректность, и выберем ошибку из битого архива
                    _currentZipValidationErrors |= ValidateZIPService.ValidateZipPackedFiles(_archiveExtractDir);
                }
                catch (Exception ex)
                {
                    // The failure is logged only, so the warning with the flags already gathered
                    // still follows, then Reset restores an empty batch.
                    _log.Error("Произошла ошибка при поиске дополнительных ошибок во время открытия архива.", ex);
                }
                //пишем ошибку, которую нашли, в окно ошибки
                WriteError(owner, _currentZipValidationErrors);

                //архив не открылся, создаём пустой пакет
                Reset(owner);
            }

            return isSuccess;
        }

        /// <summary>
        /// Проверяет ошибки полученные при проверке zip архива, если имеется ошибка размера архива или дубликаты файлов, метод вернёт false
        /// </summary>
        /// <param name="zipValidationErrors"></param>
        /// <returns></returns>
        private bool CanExtractZip(ZIPArchiveValidationErrors zipValidationErrors)
        {
            // Only these two flags block extraction. Any other flag from the pre-extraction checks
            // lets the archive be unpacked.
            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ZIPSizeMore100MB))
                return false;

            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.DuplicateNameFiles))
                return false;

            return true;
        }

        /// <summary>
        /// Проверяет ошибки полученные при распаковке zip архива, на степень повреждённости (смотрим на флаги if (zipValidationErrors. * ), если во время распаковки была найдена ошибка из 'if (zipValidationErrors. *', метод вернёт false, иными словами - мы не можем работать с архивом
        /// </summary>
        /// <param name="zipValidationErrors">Переменная с ошибками, полученная при распаковке zip архива, вычислить её можно выполнив следующий код zipValidationErrors |= ValidateZIPService.ValidateZipPackedFiles(_archiveExtractDir);</param>
        /// <returns></returns>
        private bool CanWorkWithZip(ZIPArchiveValidationErrors zipValidationErrors)
        {
            // Repeats the two pre-extraction flags and adds the flags for a missing archive and
            // for no or several spreadsheets. ExcelIncorrectOrEmpty is not checked here: with only
            // that flag set this returns true, and the rows are read and judged by
            // IsExcelIncorrectFormat.
            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ZIPNotExist))
                return false;

            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ExcelNotExist))
                return false;

            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.MultipleExcelExist))
                return false;

            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ZIPSizeMore100MB))
                return false;

            if (zipValidationErrors.HasFlag(ZIPArchiveValidationErrors.DuplicateNameFiles))
                return false;

            return true;
        }


        /// <summary>
        /// Returns true, meaning reject, when there is no store; when the store is empty and
        /// ExcelIncorrectOrEmpty is set; or when it has records but none has a file name. For
        /// example, three rows that all have an empty FileName give true. An empty store without
        /// the flag gives false, so such an archive is accepted with zero mails.
        /// </summary>
        private bool IsExcelIncorrectFormat(ZIPArchiveValidationErrors zipValidationErrors)
        {
            if (_mailInfoWorker == null)
                return true;

            // This is true only when no rows were loaded and the flags already mark the
            // spreadsheet as incorrect or empty.
            var excelIncorrect =
                    _mailInfoWorker.Count == 0 &&
                    (_currentZipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ExcelIncorrectOrEmpty) ||
                    _currentZipValidationErrors.HasFlag(ZIPArchiveValidationErrors.ExcelIncorrectOrEmpty));

            if (!excelIncorrect && _mailInfoWorker.Count > 0)
            {
                var hasType1000Filename = false;

                // The scan stops at the first record with a non-empty file name, so one named row
                // is enough to accept the batch.
                foreach (var mailInfo in _mailInfoWorker.GetYieldItem())
                {
                    if (!string.IsNullOrEmpty(mailInfo.FileName))
                    {
                        hasType1000Filename = true;
                        break;
                    }
                }
                return hasType1000Filename == false;
            }
            return excelIncorrect;
        }

        //выводим ошибку
        private void WriteError(IWin32Window owner, ZIPArchiveValidationErrors zipErrors)
        {
            // Builds a header line plus one " - reason" line for each flag set, in a fixed order.
            // If no listed flag is set, only the header is shown.
            StringBuilder message = new StringBuilder();
            List<String> errors = new List<string>();

            message.AppendLine("Архив не будет открыт по одной или нескольким причинам:");

            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.ZIPNotExist))
                errors.Add("Файл архива по указанному пути не найден");
            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.ExcelNotExist))
                errors.Add("Файл Excel с данными об отправлениях отсутствует в архиве");
            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.MultipleExcelExist))
                errors.Add("В архиве найдено несколько файлов Excel, а для правильной работы программы, в архиве должен быть один файл Excel с данными об отправлениях в формате описанном на сайте Почты России");
            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.ZIPSizeMore100MB))
                errors.Add("Файл архива более 100мб не поддерживается сервисом \"Отправка\" Почты России");
            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.ExcelIncorrectOrEmpty))
                errors.Add("Файл Excel с данными об отправлениях либо пустой либо не соответствует формату Почты России");
            if (zipErrors.HasFlag(ZIPArchiveValidationErrors.DuplicateNameFiles))
                errors.Add("В архиве содержатся файлы с одинаковыми названиями");

            for (Int32 i = 0; i < errors.Count; i++)
            {
                // Each reason but the last ends with ';' and the last with '.'. For example, two
                // flags give " - A;" and " - B.".
                message.AppendFormat(" - {0}{1}", errors[i], i + 1 < errors.Count ? ';' : '.');
                message.AppendLine();
            }

            //показываем ошибку
            AlertHelper.Warning(owner, message.ToString());
        }
        /// <summary>
        /// Поиск пути excel-файла
        /// </summary>
        /// <param name="archiveDir"></param>
        /// <returns></returns>
        private String GetExcelPath(String archiveDir)
        {
            // Only the top level of the extraction folder is searched. The EndsWith filter is a
            // case-sensitive comparison, so a file named with an upper-case ".XLSX" is not
            // counted.
            var excelFileList = Directory.GetFiles(_archiveExtractDir, "*.xlsx").Where(f => !String.IsNullOrEmpty(f) && f.EndsWith(".xlsx"));

            // Count runs the deferred query once, and First below runs it again on the same
            // folder.
            var xlsxFileCount = excelFileList.Count();
            if (xlsxFileCount == 0)
                throw new ApplicationException("В архиве нет документов MS Excel.");
            if (xlsxFileCount > 1)
                throw new ApplicationException("В архиве несколько документов MS Excel.");

            return excelFileList.First();
        }

        /// <summary>
        /// Инициализация хранилища данных об отправлениях выгруженных из Excel
        /// </summary>
        /// <param name="excelFilePath"></param>
        /// <returns></returns>
        private void InitMailInfoFileWorker(String excelFilePath, Encoding zipEncoding, String extractedZipDir)
        {
            //Высвобождаем ресурсы
            if (_mailInfoWorker != null)
            {
                // In the ExtractZip flow the store is already null at this point. The check
                // disposes any store that is still set before it is replaced.
                _mailInfoWorker.Dispose();
                _mailInfoWorker = null;
            }

            //создаём новый worker
            _mailInfoWorker = new FileCacheWorker<MailInfo>();

            // The row counter matches the record's position in the store, because each row is
            // added in order with no row skipped.
            int index = 0;
            //парсим Excel
            foreach (var deliveryDetails in ExcelService.ReadDeliveryDetailsFromExcel(excelFilePath))
            {
                // Each spreadsheet row is mapped into a MailInfo before its file name is checked.
                var mailInfo = DeliveryDetailsMapper.MapToMailInfo(deliveryDetails);

                // The file name comes from the spreadsheet and must resolve inside the extraction
                // folder. A name such as "..\\x.pdf" or an absolute path elsewhere throws, and
                // that aborts the whole load through ExtractZip's catch. Empty names pass.
                if (!IsPathInsideDirectory(extractedZipDir, mailInfo.FileName))
                    throw new ApplicationException("Недопустимое имя файла отправления в документе MS Excel: \"" + mailInfo.FileName + "\".");

                // The name is adjusted for the archive encoding before validation, so that hashing
                // and the PDF check below look at the file as it is named on disk.
                FixMailInfoFileName(mailInfo, zipEncoding, extractedZipDir);

                // The record is validated before Add, so the status fields and hashes are already
                // on it when it is stored.
                ValidateAndFillStatus(index, mailInfo);

                // The record is added to the store only after its name check and validation have
                // both passed.
                _mailInfoWorker.Add(mailInfo);

                index++;
            }
        }

        private static bool IsPathInsideDirectory(string directory, string fileName)
        {
            // An empty name is accepted here. Such a record later fails IsExcelIncorrectFormat
            // only if no other row has a name.
            if (String.IsNullOrEmpty(fileName))
                return true;

            // A separator is added to the base so that a sibling folder with the same prefix fails
            // the test. For example, base "C:\\t\\extract\\" does not prefix
            // "C:\\t\\extract2\\a.pdf".
            var baseDir = Path.GetFullPath(directory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            // Path.Combine returns fileName itself when it is rooted, and GetFullPath collapses
            // any "..", so both cases are judged by their real location.
            var fullPath = Path.GetFullPath(Path.Combine(directory, fileName));
            // The prefix comparison ignores case.
            return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase);
        }

        private void FixMailInfoFileName(MailInfo m, Encoding zipEncoding, string extractedZipDir)
        {
            // Names are left untouched for a UTF-8 archive. Other encodings may decode entry names
            // differently from the spreadsheet text.
            if (zipEncoding != Encoding.UTF8)
            {
                //Проверка имени файла на соответствие кодировке архива
                var mailInfoFullFileName = ZipController.SGetPDFFilePath(extractedZipDir, m.FileName);

                if (!File.Exists(mailInfoFullFileName))
                {
                    // The full path goes through a round trip: UTF-8 bytes, decoded and re-encoded
                    // into the archive encoding, then decoded with that encoding. Characters the
                    // encoding can represent come back unchanged; others are replaced by its
                    // fallback.
                    var bytes1 = Encoding.UTF8.GetBytes(mailInfoFullFileName);
                    var bytes2 = Encoding.Convert(Encoding.UTF8, zipEncoding, bytes1);
                    String correctFileName = zipEncoding.GetString(bytes2);

                    // Only the name part of the converted path is stored, and only when such a
                    // file exists. Otherwise FileName keeps the spreadsheet value.
                    if (File.Exists(correctFileName))
                        m.FileName = Path.GetFileName(correctFileName);
                }
            }
        }

        /// <summary>
        /// валидация данных
        /// </summary>
        /// <param name="index"></param>
        /// <param name="mailInfo"></param>
        private void ValidateAndFillStatus(int index, MailInfo mailInfo)
        {
            //Пути до файлов
            var mailInfoPDFFilePath = Path.Combine(_archiveExtractDir, mailInfo.FileName);

            // The signature is expected next to the PDF with ".sig" appended, so "a.pdf" pairs
            // with "a.pdf.sig".
            var mailInfoSIGFilePath = mailInfoPDFFilePath + ".sig";

            //Хэши
            var oldHash = mailInfo.PdfHash;
            // Hashes stored on the record let an unchanged PDF skip another PDF check. An empty
            // hash always forces the check again.
            var newHash = FileMD5.GetHashSum(mailInfoPDFFilePath);

            //pdf
            if (String.IsNullOrEmpty(newHash) || oldHash != newHash)
            {
                // The PDF check runs again only when the file changed or could not be hashed.
                mailInfo.PDFValidationErrors =
                    ValidateService.ValidatePDF(
                        mailInfoPDFFilePath
                    );

                // The new hash is stored even when the PDF check found errors. An unchanged file
                // then keeps its earlier errors without being checked again.
                mailInfo.PdfHash = newHash;
            }

            //sig
            var oldSigHash = mailInfo.SigHash;
            // The signature file is hashed the same way, and its hash is compared below.
            var newSigHash = FileMD5.GetHashSum(mailInfoSIGFilePath);

            // When this branch runs, SigHash is updated only if the signature has no errors, so a
            // failing signature is checked again on later calls.
            if (String.IsNullOrEmpty(newSigHash) || oldHash != newSigHash)
            {
                //Проверяем подпись, в pdf файле
                mailInfo.SignatureValidationErrors = ValidateService.ValidateSignature(mailInfoPDFFilePath, mailInfoSIGFilePath);

                // Only an error-free result stores the hash.
                if (mailInfo.SignatureValidationErrors == SignatureValidationErrors.None)
                    mailInfo.SigHash = newSigHash;
            }

            //заполняем сертификат если он отсутствует
            if (mailInfo.SignatureValidationErrors ==
                SignatureValidationErrors.None)
            {
                //Сертификат мог на кэшироваться c кэша
                if (oldSigHash != newSigHash)
                {
                    //читаем certs из CMS
                    X509Certificate2 cert =
                        CertificatesWorker.TryGetSignerFirstCertificate(
                            mailInfoPDFFilePath, mailInfoSIGFilePath
                        );

                    // The certificate is read from the signature only when its hash differs from
                    // the one stored before this call. Otherwise the certificate kept on the
                    // record is left as is, and a null result also leaves it unchanged.
                    if (cert != null)
                        mailInfo.Certificate = CertificateInfoMapper.MapFromX509Certificate2(cert);
                }
            }
            else
            {
                // Any signature error clears the certificate, so the record never shows a
                // certificate next to a failed signature.
                mailInfo.Certificate = null;
            }

            //Содержимое в полях отправления
            var deliveryDetailsErrors = ValidateService.ValidateDeliveryDetails(DeliveryDetailsMapper.MapToDeliveryDetails(mailInfo));

            // Field errors are recomputed on every call, whatever the hashes say, by mapping the
            // record back to delivery details and validating those.
            mailInfo.DeliveryDetailsNoValidFields = deliveryDetailsErrors;
        }

        /// <summary>
        /// прочитать часть данных из списка
        /// </summary>
        /// <param name="index">позиция первого элемента</param>
        /// <param name="length">требуемая длинна</param>
        /// <returns>массив писем</returns>
        public PagingData<MailInfo> GetMailInfoList(Int32 index, Int32 length)
        {
            // A negative length becomes 10 and a negative index becomes 0.
            if (length < 0)
                length = 10;
            if (index < 0)
                index = 0;

            //если начало выборки за пределами коллекции, устанавливаем индекс в последнюю возможную страницу равную length
            if (index >= _mailInfoWorker.Count)
            {
                // A start past the end moves back to the last full page. With 25 records, a length
                // of 10 and index 30, the start becomes 15; with 5 records it becomes 0.
                if ((GetMailInfoCount() - length) > 0)
                    index = GetMailInfoCount() - length;
                else
                    index = 0;
            }

            // The page is taken from the store starting at the adjusted index.
            var list = _mailInfoWorker.GetRange(index, length);

            var i = 0;
            foreach (var mailInfo in list)
            {
                // Each item on the page is revalidated before it is returned, using its absolute
                // position index + i, so changed files on disk show up in the list.
                ValidateAndFillStatus(index + i, mailInfo);
                i++;
            }

            // The page data carries the adjusted start index, so the caller learns which page it
            // actually got.
            return new PagingData<MailInfo>(index, GetMailInfoCount(), list);
        }

        /// <summary>
        /// открыть свойства письма по индексу
        /// </summary>
        /// <param name="mailId"></param>
        /// <param name="ownerForm"></param>
        public void OpenMailProps(Int32 mailId, IWin32Window ownerForm)
        {
            // mailId is a store position. A lookup that returns null opens no form.
            var mailInfo = _mailInfoWorker.GetByIndex(mailId);

            if (mailInfo != null)
            {
                // The form gets the store and the controller to work on directly, and it is
                // disposed once its modal loop ends.
                using (var form = new FormMailProps(_mailInfoWorker, mailId, mailInfo, _zipController))
                {
                    form.ShowDialog(ownerForm);
                }
            }
        }

        /// <summary>
        /// показать ошибку валидации элемента из списка помеченных на подпись
        /// </summary>
        /// <param name="owner">окно вызова сообщения</param>
        /// <param name="index">индекс элемента</param>
        /// <param name="mailItemJson">json ошибки с адресами ошибок</param>
        public void ShowMailItemValidationError(Int32 index, String mailItemJson, IWin32Window owner)
        {
            // Nothing is shown when there is no controller.
            _zipController?.ShowMailItemValidationError(index, mailItemJson, owner);
        }

        /// <summary>
        /// На пакет отправлений нажали "ОТПРАВИТЬ"
        /// </summary>
        /// <param name="owner"></param>
        public void ShowZipStatusDialog(IWin32Window owner)
        {
            //проверяем, есть ли в коллекции отправления
            if (GetMailInfoCount() > 0 && _zipController != null)
            {
                // IsValid reflects the last ValidateCurrentZip call. This method does not validate
                // again before it reports.
                if (_zipController.IsValid())
                {
                    AlertHelper.Info(owner, "Архив с отправлениями готов к отправке на сайт Почты России.");
                }
                else
                {
                    // The controller writes the text that lists why the batch is not ready.
                    string errorText = _zipController.GetZipValidationErrorText();
                    AlertHelper.Warning(owner, errorText);
                }
            }
            else
            {
                // This warning is also shown when the controller is null, even if the store holds
                // records.
                AlertHelper.Warning(owner, "Для отправки пакета писем на сайт Почты России, добавьте хотя бы одно отправление.");
            }
        }

        //////////////////////////////////Работа с пакетом отправлений//////////////////////////////////

        /// <summary>
        /// Сохранение пакета отправлений в новый архив zip
        /// </summary>
        public string SaveAndValidateArchive(IWin32Window owner)
        {
            // An empty batch, or one missing its store or controller, is refused with a warning
            // and returns null.
            if (_mailInfoWorker == null || GetMailInfoCount() == 0 || _zipController == null)
            {
                AlertHelper.Warning(owner, "Для сохранения архива с пакетом писем, для отправки на сайт Почты России, добавьте хотя бы одно отправление.");
                return null;
            }

            //создаём временный архив, чтобы нельзя было сохраниться без создания временного архива, если вдруг его нет
            _zipController.CreateTempArchive();

            //валидируем пакет, чтобы сообщить пользователю об ошибках, в случае проблем с архивом
            _zipController.ValidateCurrentZip();

            if (!_zipController.IsValid())
            {
                // An invalid batch can still be saved if the user agrees. Declining returns null
                // and writes nothing.
                var choice = AlertHelper.YesNo(owner, "Текущий пакет писем не готов к отправке на сайт Почты России, продолжить сохранение архива с файлами?");
                if (!choice)
                    return null;
            }

            //если файл еще не был сохранен - новый архив
            if (_zipController.ResultArchiveFilePath == null)
                return SaveNewArchive(owner);
            else //если файл был создан, то пробуем его перезаписать, и создать резервную копию, чтобы иметь возможность восстановить при ошибке
                return SaveWithOverwriteArchive(owner);
        }

        /// <summary>
        /// Пользователь закрывает приложение, с несохраненным текущим архивом формы, пробуем спросить, не хочет ли он его сохранить
        /// </summary>
        /// <param name="owner"></param>
        /// <returns></returns>
        public Boolean ShowConfirmSaveWithoutValidation(IWin32Window owner)
        {
            // Asks only when the controller reports unsaved changes. The question names the target
            // file if there is one, else it says "the current archive".
            if (_zipController != null && _zipController.IsNeedToSave())
            {
                var archiveName = "текущем архиве";

                if (_zipController.ResultArchiveFilePath != null)
                    archiveName = string.Format("файле [{0}]", Path.GetFileName(_zipController.ResultArchiveFilePath));

                // True means the user answered yes, so the caller should go on to save.
                return
                    AlertHelper.YesNo(owner,
                                      "Вы хотите сохранить внесённые изменения в " + archiveName + "?"
                                      );
            }

            // False is also returned when there is nothing to save.
            return false;
        }

        /// <summary>
        /// Сохранение пакета отправлений в имеющийся или новый архив zip
        /// </summary>
        public string SaveArchive(IWin32Window owner)
        {
            // Unlike SaveAndValidateArchive, there is no empty-batch check and no validation or
            // prompt before writing.
            if (_zipController == null)
                return null;

            //создаём временный архив, чтобы нельзя было сохраниться без создания временного архива, если вдруг его нет
            _zipController.CreateTempArchive();

            //если файл еще не был сохранен - новый архив
            if (_zipController.ResultArchiveFilePath == null)
                return SaveNewArchive(owner);
            else //если файл был создан, то пробуем его перезаписать, и создать резервную копию, чтобы иметь возможность восстановить при ошибке
                return SaveWithOverwriteArchive(owner);
        }

        /// <summary>
        /// Сохранение пакета отправлений в новый архив zip
        /// </summary>
        private String SaveNewArchive(IWin32Window owner)
        {
            if (_zipController == null)
                return null;

            // The dialog is disposed when the method leaves the using block.
            using (var dialog = new SaveFileDialog())
            {
                dialog.Title = "Сохранение архива документов";
                dialog.Filter = "Файл архива документов .ZIP | *.zip";
                dialog.DefaultExt = "zip";
                dialog.CheckFileExists = false;
                dialog.CheckPathExists = true;
                // OverwritePrompt asks before replacing an existing file. With CheckFileExists
                // off, a new name is accepted.
                dialog.OverwritePrompt = true;
                dialog.ValidateNames = true;

                DialogResult result = dialog.ShowDialog(owner);

                if (result == DialogResult.OK)
                {
                    var resultFilePath = dialog.FileName;
                    try
                    {
                        // The copy overwrites the chosen file. Only after it succeeds are the
                        // target path and the open-state hash updated, so a failed copy leaves the
                        // batch without a target and the next save asks again.
                        File.Copy(_zipController.TempArchiveFilePath, resultFilePath, true);
                        _zipController.ResultArchiveFilePath = resultFilePath;
                        _zipController.RefreshOpenedMD5();

                        return resultFilePath;
                    }
                    catch (Exception exc)
                    {
                        _log.Error("Произошла ошибка при сохранении файла архива документов по заданному пути.", exc);
                        AlertHelper.Error(owner, "Произошла ошибка при сохранении файла архива документов по заданному пути.\r\n\r\n"
                            + "Причина ошибки: \"" + exc.Message + "\"."
                            );
                    }
                }
            }

            // Null is returned both when the user cancels and when the copy fails.
            return null;
        }

        /// <summary>
        /// Сохранение пакета отправлений в имеющийся zip файл с созданием резервной копии
        /// </summary>
        private String SaveWithOverwriteArchive(IWin32Window owner)
        {
            if (_zipController == null)
                return null;

            String backupFilePath = null;
            try
            {
                // The backup sits in TempFolder under the target's name plus ".bak", so
                // "batch.zip" becomes "batch.zip.bak".
                backupFilePath = Path.Combine(Settings.TempFolder, Path.GetFileName(_zipController.ResultArchiveFilePath) + ".bak");
                // This copy does not overwrite, so an existing backup with that name makes it
                // throw. The catch below then deletes that file, which lets the next attempt
                // create it.
                File.Copy(_zipController.ResultArchiveFilePath, backupFilePath);
            }
            catch (Exception exc)
            {
                try
                {
                    if (backupFilePath != null && File.Exists(backupFilePath))
                        File.Delete(backupFilePath);
                }
                catch {/*Игнор*/ }

                _log.Error("Произошла ошибка при создании резервной копии исходного архива с пакетом писем.", exc);
                AlertHelper.Error(owner, "Произошла ошибка при создании резервной копии исходного архива с пакетом писем.\r\n\r\n"
                    + "Причина ошибки: \"" + exc.Message + "\"."
                    );
                // The target file is not touched when the backup cannot be made.
                return null;
            }

            try
            {
                // The temp archive overwrites the target only after the backup exists.
                File.Copy(_zipController.TempArchiveFilePath, _zipController.ResultArchiveFilePath, true);

                try
                {
                    // A failed delete of the backup is shown, but the save still counts as done
                    // and returns the path.
                    File.Delete(backupFilePath);
                }
                catch (Exception exc)
                {
                    var errorMessage = new StringBuilder();
                    errorMessage.AppendLine("Произошла ошибка при удалении резервной копии исходного файла архива.").AppendLine();
                    errorMessage.AppendLine("Путь до файла: \"" + backupFilePath + "\"").AppendLine();
                    errorMessage.Append("Причина ошибки: \"" + exc.Message + "\".");
                    _log.Error(errorMessage.ToString(), exc);

                    AlertHelper.Error(owner, errorMessage.ToString());
                }

                //Обновляем шиалон архива, открытого из файла
                _zipController.RefreshOpenedMD5();
                // The open-state hash is refreshed only after a successful write, so IsNeedToSave
                // compares against what is now on disk.
                return _zipController.ResultArchiveFilePath;
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при сохранении файла архива документов по заданному пути.", exc);
                AlertHelper.Error(owner, "Произошла ошибка при сохранении файла архива документов по заданному пути.\r\n\r\n"
                    + "Причина ошибки: \"" + exc.Message + "\"."
                    );
                try
                {
                    // The rollback copies the backup back over the target and then removes it. If
                    // that fails, the user is told where the original copy still is.
                    File.Copy(backupFilePath, _zipController.ResultArchiveFilePath, true);
                    // Once the original is restored, the backup is removed.
                    File.Delete(backupFilePath);
                }
                catch (Exception excThrow)
                {
                    // The backup path is given so the user can recover the file by hand. It lies
                    // in TempFolder, which the next Reset deletes.
                    _log.Error("Произошла ошибка при восстановлении из резервной копии исходного архива писем. "
                               + "Исходный архив писем расположен в файле: " + backupFilePath + ".",
                               excThrow);
                    AlertHelper.Error(owner, "Произошла ошибка при восстановлении из резервной копии исходного архива писем.\r\n\r\n"
                                             + "Исходный архив писем расположен в файле: " + backupFilePath + ".");
                }
            }

            // A failed write returns null, whether or not the rollback succeeded.
            return null;
        }

        ///////////////////////////Работа с отправлениями/////////////////////////////////

        /// <summary>
        /// Добавление новых отправлений
        /// </summary>
        public int AddNewMailInfoFromPDFList(IWin32Window ownerWindow)
        {
            // Returns how many mails were added. Cancel, an empty selection or any exception gives
            // 0, and exceptions are also logged and shown.
            try
            {
                var list = SelectPdf(ownerWindow);

                if (list != null && list.Any())
                {
                    // The owner window is passed on so the per-file error list is shown over it.
                    return CreateNewMailInfoFromPdfPath(ownerWindow, list);
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при добавлении отправлений.", ex);
                AlertHelper.Error(ownerWindow, "Произошла непредвиденная ошибка при добавлении отправлений.\r\nПричина:" + ex.Message);
            }

            return 0;
        }

        /// <summary>
        /// Выбор файлов отправлений, нажатием кнопки в строке ввода, или кнопкой "Добавить" во вкладке Почты.
        /// </summary>
        /// <param name="ownerWindow"></param>
        /// <returns>Выбранные файлы по списку</returns>
        public String[] SelectPdf(IWin32Window ownerWindow)
        {
            // On cancel an empty array is returned rather than null.
            using (var dialog = new OpenFileDialog())
            {
                dialog.Title = "Выбор документа PDF";
                dialog.Filter = "Файл PDF (*.pdf)|*.pdf|Все файлы (*.*)|*.*";

                dialog.CheckFileExists = true;
                dialog.CheckPathExists = true;
                dialog.AutoUpgradeEnabled = true;

                // Several PDFs can be picked at once. The FileOk handler for ".pdf" screens them
                // before the dialog closes.
                dialog.Multiselect = true;

                SelectFileController processor = null;
                try
                {
                    //register checkers
                    processor = SelectFileController.GetController(".pdf", ownerWindow);
                    dialog.FileOk += processor.OnSelectMultipleFile_FileOk;

                    //chose files
                    if (dialog.ShowDialog(ownerWindow) == DialogResult.OK)
                    {
                        // Only the files the handler accepts are returned, which may be fewer than
                        // were selected.
                        var validSelectedFiles =
                        processor.GetValidSelectedFiles(dialog.FileNames);

                        return validSelectedFiles;
                    }
                    else
                        return new string[]{};
                }
                finally
                {
                    // The handler is detached in finally, so it does not stay attached after an
                    // exception.
                    dialog.FileOk -= processor.OnSelectMultipleFile_FileOk;
                }
            }
        }

        /// <summary>
        /// Принимает пути до файлов, проверяет, сохраняет, если путь валиден
        /// </summary>
        /// <param name="pdfFilePathList">список путей до файлов pdf</param>
        /// <returns>Количество добавленных отправлений</returns>
        public Int32 CreateNewMailInfoFromPdfPath(IWin32Window owner, IEnumerable<String> pdfFilePathList)
        {
            // A null list throws at once, before any file is copied.
            if (pdfFilePathList == null)
                throw new ArgumentNullException("pdfFilePathList");

            var newMailList = new List<MailInfo>();
            var notAddedFiles = new Dictionary<String, String>();

            // Each file is handled on its own. Failures are collected with their reason, so one
            // bad file does not stop the others.
            foreach (var pdfFilePath in pdfFilePathList)
            {
                String fileName = null;
                try
                {
                    // The controller decides whether the file may be added. A refusal is reported
                    // as a file that was already added.
                    if (_zipController.CanAddPdfFile(pdfFilePath))
                    {
                        // The file is copied under its bare name, overwriting any file of that
                        // name in the extraction folder.
                        fileName = Path.GetFileName(pdfFilePath);

                        //копируем присоединённый файл в папку по имени коллекции (тлько тут)
                        File.Copy(pdfFilePath, Path.Combine(_archiveExtractDir, fileName), true);

                        // The new record starts with only its file name. ValidateMail is run on it
                        // before it joins the list.
                        var mailInfo = new MailInfo();
                        mailInfo.FileName = fileName;

                        //валидируем 
                        _zipController.ValidateMail(mailInfo);

                        newMailList.Add(mailInfo);
                    }
                    else
                    {
                        notAddedFiles.Add(pdfFilePath, "Файл уже был добавлен ранее в список писем.");
                    }
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при добавлении отправления " + fileName + ".", ex);
                    notAddedFiles.Add(pdfFilePath, ex.Message);
                }
            }

            // Files that could not be added are reported before the accepted ones are stored.
            if (notAddedFiles.Any())
            {
                ShowErrorWhenAddPdf(owner, notAddedFiles);
            }

            try
            {
                // The accepted records are added to the store in one call after the loop.
                if (newMailList.Any())
                {
                    //добавляем новые отправления в список
                    _mailInfoWorker.AddRange(newMailList);
                }

                //чтобы под сетке сразу получилась отметка, что добавлена новая отметка необходимо валидироваь общий пакет, пере открытием формы
                _zipController.ValidateCurrentZip();

                return newMailList.Count;
            }
            catch (Exception ex)
            {
                var fileNames = newMailList.Select(m => m.FileName);

                _log.Error("Произошла ошибка при добавлении новых отправлений. (" + String.Join(", ", fileNames) + ")", ex);
                ShowErrorWhenAddMails(owner, newMailList);

                // If storing or validating fails, the names of the affected files are shown and 0
                // is returned.
                return 0;
            }
        }

        /// <summary>
        /// Показать окно с ошибкой добавления Pdf
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="notAddedFiles"></param>
        private void ShowErrorWhenAddPdf(IWin32Window owner, Dictionary<String, String> notAddedFiles)
        {
            // Builds a numbered list. For two entries it reads "1) a.pdf - reason;", a blank line,
            // then "2) b.pdf - reason.".
            StringBuilder message = new StringBuilder();
            message.AppendLine("Не удалось добавить один или несколько документов в список отправлений:");

            var index = 0;
            foreach (var key in notAddedFiles.Keys)
            {
                // Trailing dots are trimmed from each reason so the list's own ';' or '.' is not
                // doubled.
                message.AppendFormat("  {0}) {1} - {2}", index + 1, Path.GetFileName(key), notAddedFiles[key]?.TrimEnd('.'));
                if (index + 1 < notAddedFiles.Count)
                {
                    message.Append(';');
                    message.AppendLine().AppendLine();
                }
                else
                {
                    message.Append('.');
                }
                index++;
            }
            AlertHelper.Warning(owner, message.ToString());
        }

        /// <summary>
        /// Показать окно с ошибкой добавления Mails
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="newMailList"></param>
        private void ShowErrorWhenAddMails(IWin32Window owner, List<MailInfo> newMailList)
        {
            StringBuilder message = new StringBuilder();

            // The word endings follow the count: 1 gives the singular forms and 0, 2 or more give
            // the plural.
            message.AppendFormat(
                "Произошла ошибка при добавлении нов{0} отправлен{1}:",
                GetOneManyWordEnding(newMailList.Count, "ого", "ых"),
                GetOneManyWordEnding(newMailList.Count, "ия", "ий")
            );
            message.AppendLine();

            // No alert is shown for an empty list.
            if (newMailList.Count > 0)
            {
                foreach (var mailInfo in newMailList)
                {
                    message.AppendFormat("- {0}", mailInfo.FileName).AppendLine();
                }
                AlertHelper.Error(owner, message.ToString());
            }
        }

        /// <summary>
        /// Устанавливает тип пометки о пересылке
        /// </summary>
        /// <param name="selectedMailsJson"></param>
        public bool SetMailCategory(String selectedMailsJson, Int32 mailCategory)
        {
            var mailIds = new Int32[] { };
            try
            {
                // The JSON must be an array of store positions, such as "[0,3]". Bad JSON is
                // rethrown as ArgumentException with the parse error inside.
                mailIds = JsonConvert.DeserializeObject<Int32[]>(selectedMailsJson);
            }
            catch (Exception ex)
            {
                throw new ArgumentException("Не удалось десериализовать список отмеченных на редактирование писем.", ex);
            }
            // A number outside MailCategory returns false and changes nothing.
            if (Enum.IsDefined(typeof(MailCategory), mailCategory))
            {
                var mailInfoIndexByMail = new List<KeyValuePair<Int32, MailInfo>>();

                var i = 0;
                // Positions are matched by counting records in store order. Positions that match
                // no record are ignored.
                foreach (var mailInfo in _mailInfoWorker.GetYieldItem())
                {
                    if (mailIds.Contains(i))
                    {
                        //сбрасываем свойства, которые зависят от категории
                        mailInfo.MailCategory = (MailCategory)mailCategory;
                        // Changing the category resets the properties that depend on it: no
                        // notification type, with NoReturn and MailWithoutRank set to true.
                        mailInfo.NotificationType = "";
                        mailInfo.NoReturn = true;
                        mailInfo.MailWithoutRank = true;
                        mailInfoIndexByMail.Add(new KeyValuePair<Int32, MailInfo>(i, mailInfo));
                    }
                    i++;
                }

                // Only the changed records are written back, each with its position.
                _mailInfoWorker.UpdateRange(mailInfoIndexByMail);

                return true;
            }
            return false;
        }

        /// <summary>
        /// Получает режим пересылки выделенных отправлений
        /// </summary>
        /// <returns></returns>
        public int? GetMassMailCategory()
        {
            // An empty batch has no common category.
            if (GetMailInfoCount() == 0)
                return null;

            MailCategory? massMailCategory = null;
            foreach (var mailInfo in _mailInfoWorker.GetYieldItem())
            {
                // Returns the first record's category if every record shares it. Categories A, A,
                // B stop the scan at the third record and return null.
                if (!massMailCategory.HasValue)
                    massMailCategory = mailInfo.MailCategory;
                else if (mailInfo.MailCategory != massMailCategory.Value)
                {
                    massMailCategory = null;
                    break;
                }
            }

            if (massMailCategory.HasValue)
            {
                return (Int32)massMailCategory.Value;
            }

            return null;
        }

        /// <summary>
        /// Получить количество отправлений
        /// </summary>
        /// <returns></returns>
        public Int32 GetMailInfoCount()
        {
            // Zero is returned while no store exists, so callers can check the count before
            // touching the store.
            if (_mailInfoWorker == null)
                return 0;
            return _mailInfoWorker.Count;
        }

        /// <summary>
        /// Удаляет список отправлений по массиву индексов в формате JSON
        /// </summary>
        /// <param name="jsonIndexes"></param>
        public void DeleteMails(IWin32Window owner, String jsonIndexes)
        {
            // The JSON must be an array of store positions, such as "[1,4]".
            var indexes = JsonConvert.DeserializeObject<IEnumerable<Int32>>(jsonIndexes);
            DeleteMails(owner, indexes);
        }

        /// <summary>
        /// Удаляет список отправлений по перечню индексов
        /// </summary>
        public void DeleteMails(IWin32Window owner, IEnumerable<Int32> indexes)
        {
            // Without a store there is nothing to delete, and the temp archive is left alone.
            if (_mailInfoWorker == null)
                return;

            var notDeletedMailInfoByIndex = new Dictionary<Int32, MailInfo>();
            var deletedMailInfoByIndex = new Dictionary<Int32, MailInfo>();

            foreach (var index in indexes)
            {
                //условия чтобы не было ошибок при удалении
                if (index >= 0 && index < _mailInfoWorker.Count && !deletedMailInfoByIndex.ContainsKey(index))
                {
                    var mailInfo = _mailInfoWorker.GetByIndex(index);

                    // Both file paths come from the controller, and the signature file is removed
                    // with the PDF.
                    var filePath = GetPDFFilePath(mailInfo.FileName);
                    var filePathSig = GetSIGFilePath(mailInfo.FileName);
                    try
                    {
                        //removing original
                        if (File.Exists(filePath))
                            File.Delete(filePath);

                        if (File.Exists(filePathSig))
                            File.Delete(filePathSig);

                        // A record is marked for removal only when all its file deletions
                        // succeeded. If a delete fails, the record stays in the batch and is
                        // reported.
                        deletedMailInfoByIndex.Add(index, mailInfo);
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Произошла ошибка при удалении файла письма.", ex);

                        notDeletedMailInfoByIndex.Add(index, mailInfo);
                    }
                }
            }

            // All removals happen after the loop, so every collected position still refers to the
            // order before deletion.
            _mailInfoWorker.RemoveRange(deletedMailInfoByIndex.Keys);

            //удаляем временный архив, чтобы мы могли валидировать заново
            if (File.Exists(_zipController.TempArchiveFilePath))
                File.Delete(_zipController.TempArchiveFilePath);

            //создаём его заново
            _zipController.CreateTempArchive();
            _zipController.ValidateCurrentZip();

            //показываем ошибки
            if (notDeletedMailInfoByIndex.Any())
                ShowDeleteMailsErrorAlert(owner, notDeletedMailInfoByIndex);
        }

        /// <summary>
        /// Вывод предупреждения о неудачном удалении.
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="notDeletedMails"></param>
        private void ShowDeleteMailsErrorAlert(IWin32Window owner, Dictionary<Int32, MailInfo> notDeletedMails)
        {
            // One line per record that could not be deleted. Each line ends with ';' except the
            // last, which ends with '.'.
            var msg = new StringBuilder();
            msg.AppendLine("Не удалось удалить одно или несколько отправлений:");

            var i = 0;
            foreach (var mailId in notDeletedMails.Values)
            {
                msg.AppendFormat(" - {0}", mailId.FileName);

                if (i + 1 < notDeletedMails.Count)
                    msg.AppendLine(";");
                else
                    msg.AppendLine(".");
                i++;
            }
            AlertHelper.Warning(owner, msg.ToString());
        }

        /// <summary>
        /// Подписывает отмеченные отправления
        /// </summary>
        /// <param name="mailIndexesJSON"></param>
        /// <returns>Был ли подписан хоть один документ</returns>
        public Boolean SignMails(String mailIndexesJSON, IWin32Window owner)
        {
            IEnumerable<Int32> mailIndexes = null;

            try
            {
                // A parse failure is logged and shown, and false is returned before any
                // certificate is asked for.
                mailIndexes = JsonConvert.DeserializeObject<IEnumerable<Int32>>(mailIndexesJSON);
            }
            catch (Exception e)
            {
                _log.Error("Произошла ошибка при десериализации списка отмеченных отправлений, для подписания.", e);
                AlertHelper.Error(owner, "Произошла ошибка при десериализации списка отмеченных отправлений, для подписания.");
                return false;
            }
            return SignMails(mailIndexes, owner);
        }

        /// <summary>
        /// Подписывает отмеченные отправления
        /// </summary>
        /// <param name="mailIndexes"></param>
        /// <returns>Был ли подписан хоть один документ</returns>
        public Boolean SignMails(IEnumerable<Int32> mailIndexes, IWin32Window owner)
        {
            // The certificate is chosen once for the whole run. Null, for example when the user
            // cancels, returns false and signs nothing.
            var cert = _zipController.OpenDigitalSignature(owner);
            if (cert == null)
                return false;

            var notSignedMailIndexes = new Dictionary<Int32, String>();
            var signedMailIndexesByMail = new List<KeyValuePair<Int32, MailInfo>>();

            foreach (var mailIndex in mailIndexes)
            {
                // Each index is a store position. The record's PDF and signature paths come from
                // the controller.
                var mailInfo = _mailInfoWorker.GetByIndex(mailIndex);

                var pdfFilePath = GetPDFFilePath(mailInfo.FileName);
                var sigFilePath = GetSIGFilePath(mailInfo.FileName);
                ///////////////////////////
                ///Подписание документа///
                //////////////////////////
                if (!File.Exists(pdfFilePath))
                {
                    // A missing PDF is recorded as a failure with its path, and signing goes on
                    // with the next mail.
                    notSignedMailIndexes.Add(mailIndex, "Файл документа по указанному пути \"" + pdfFilePath + "\" не найден.");
                }
                else
                {
                    try
                    {
                        // Sign writes the signature to sigFilePath and returns the certificate it
                        // used. A null result is counted neither as signed nor as failed.
                        var mailCert = _zipController.Sign(cert, pdfFilePath, sigFilePath);
                        if (mailCert != null)
                        {
                            mailInfo.Certificate = CertificateInfoMapper.MapFromX509Certificate2(mailCert);
                            // The record gets the signer's certificate and is validated again
                            // before it is stored.
                            _zipController.ValidateMail(mailInfo);
                            signedMailIndexesByMail.Add(new KeyValuePair<Int32, MailInfo>(mailIndex, mailInfo));
                        }
                    }
                    catch (Exception e)
                    {
                        // Exceptions are logged and recorded with their message, so one failure
                        // does not stop the rest.
                        _log.Error(String.Format("Произошла ошибка при подписании документа №{0}.", mailIndex), e);
                        notSignedMailIndexes.Add(mailIndex, e.Message);
                    }
                }
            }

            // Updated records are written back together, then the whole batch is revalidated.
            _mailInfoWorker.UpdateRange(signedMailIndexesByMail);

            //валидируем

            ValidateZip();

            // The success message needs at least one signed mail and no failures. Any other mix
            // shows the summary as a warning.
            if (notSignedMailIndexes.Count == 0 && signedMailIndexesByMail.Count > 0)
                AlertHelper.Info(owner, "Все отмеченные отправления успешно подписаны.");
            else
            {
                //формируем строку что и как
                var resultMessage = GetSignResultMessage(notSignedMailIndexes, signedMailIndexesByMail);
                AlertHelper.Warning(owner, resultMessage);
            }

            // True when at least one mail was signed.
            return signedMailIndexesByMail.Count > 0;
        }

        private string GetSignResultMessage(Dictionary<Int32, String> notSigned, List<KeyValuePair<Int32, MailInfo>> signed)
        {
            StringBuilder rslt = new StringBuilder();
            // Signed mails are listed by their store position, joined with commas.
            if (signed.Any())
                rslt.AppendFormat("Подписаны отправления с номерами: {0}", string.Join(", ", signed.Select(s => s.Key)));

            //Для не подписанных выводим кроме номера примчину
            if (notSigned.Any())
            {
                if (rslt.Length > 0)
                    rslt.AppendLine().AppendLine();
                rslt.AppendLine("Не подписаны отправления с номерами:");
                foreach (var mailIndexJSON in notSigned.Keys)
                {
                    // Each unsigned mail is listed as its store position plus one, with the
                    // reason.
                    rslt.AppendFormat(" {0}) Причина: \"{1}\";", mailIndexJSON + 1, notSigned[mailIndexJSON]).AppendLine();
                }

                // Removes the last character added by the final AppendLine.
                rslt.Remove(rslt.Length - 1, 1);
            }

            return rslt.ToString();
        }

        /// <summary>
        /// Если передано число 1 или -1 - вернёт первую форму слова, иначе вторую
        /// </summary>
        /// <param name="number"></param>
        /// <param name="one"></param>
        /// <param name="many"></param>
        /// <returns></returns>
        private String GetOneManyWordEnding(Int32 number, String one, String many)
        {
            // Only 1 and -1 pick the first form. For example, 21 and 0 both return the second
            // form.
            if (number == 1 || number == -1)
                return one;

            return many;
        }

        private string GetPDFFilePath(string fileName)
        {
            // This calls the controller directly, so it needs a controller to exist.
            return _zipController.GetPDFFilePath(fileName);
        }

        private string GetSIGFilePath(string fileName)
        {
            // Returns null when there is no controller.
            return _zipController?.GetSIGFilePath(fileName);
        }

        public void SendStatisticsToRams(RAMSStatisticsSections sectionId)
        {
            // Only the section id is passed, with the three text arguments left empty.
            RAMSStatisticSender.Instance.SendStatistic("", "", "", sectionId);
        }

        public void Dispose()
        {
            // Only the store is disposed here. The folders on disk are left in place.
            if (_mailInfoWorker != null)
                _mailInfoWorker.Dispose();
        }
    }
}
