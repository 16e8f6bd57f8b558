/*
 * Loads incoming exchange packages into the host. Each directory under the In folder is searched
 * for an XML cover letter that passes CheckOwnFiles.Check and parses into an EVRONO_Item, and the
 * whole package is then copied into the inbox folder of every procedure the IMethod link finds for
 * it and registered there as incoming mail. Packages that load are copied to the done folder and
 * the others to the error folder; the source directory is deleted only after its copy succeeded,
 * and sign-request packages found by ManagerPackageScanner are left in place. Progress lines go to
 * an instance list, the MessageAdded callback and the log. StartProcess wraps the run in the
 * static IsRunning flag, and a run finishes by purging directories older than 30 days from the in
 * and out folders.
 */
using System;
using System.IO;
using System.Xml;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using valvinia.mod.evrono;
using evrono.Classes.Helpers;
using valvinia.evrono.Classes;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Serialization;
using valvinia.evrono.Models;
using log4net;
using System.Collections.Generic;
using System.Linq;
using valvinia.evrono.Classes.Services;
using valvinia.evrono;

namespace valvinia.evrono.Classes
{
    public class EVRONOFileProcess 
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(EVRONO));

        /// <summary>
        /// Host link used for the storage root, the procedure lookup in UploadEVRONOToPAU and the
        /// registration of incoming mail.
        /// </summary>
        private IMethod Связь_с_LORDATEC;

        /// <summary>
        /// Keeps every "msg:" and "err:" line for the life of this instance; GetMessages and
        /// Process hand out this same list, so earlier runs' lines stay in it and callers see later
        /// additions.
        /// </summary>
        private List<string> Messages = new List<string>();

        public EVRONOFileProcess(IMethod Связь_с_LORDATEC)
        {
            this.Связь_с_LORDATEC = Связь_с_LORDATEC;

            // The root is set at construction so that GetPendingSignRequests and the Folder
            // getters resolve against this link's storage before any run.
            Folder.SetRootDirectory(Связь_с_LORDATEC.GetFileStorage());
        }

        /// <summary>
        /// The "msg:" prefix, like "err:" in SendError, is the only thing that tells list or
        /// callback consumers which kind of line they got.
        /// </summary>
        private void SendMessage(string msg)
        {
            Messages.Add("msg:" + msg);
            MessageAdded?.Invoke("msg:" + msg);
            _log.Debug("Msg: " + msg);
        }

        private void SendError(string err)
        {
            Messages.Add("err:" + err);
            MessageAdded?.Invoke("err:" + err);
            _log.Debug("Err: " + err);
        }

        public List<string> GetMessages()
        {
            return Messages;
        }

        //Процесс обработки входящей почты
        public List<string> StartProcess()
        {
            // The flag is static, so it is shared by every instance. It is reset in finally, so an
            // exception escaping Process still clears it.
            IsRunning = true;
            try { return Process(); }
            finally { IsRunning = false; }
        }

        /// <summary>
        /// A run is going on (the page's mail process and the host's data process share the
        /// exchange folders, so one runs at a time).
        /// </summary>
        public static bool IsRunning { get; private set; }

        /// <summary>
        /// Called with each message line as it is added (from the worker thread of the run).
        /// </summary>
        public Action<string> MessageAdded { get; set; }

        /// <summary>
        /// Sign requests for this practitioner's letters waiting in the incoming folder.
        /// </summary>
        public List<SignRequestItem> GetPendingSignRequests()
        {
            // Scans the sign requests and narrows the result with
            // ManagerPackageScanner.ТолькоЭтогоПау for this instance's link.
            return ManagerPackageScanner.ТолькоЭтогоПау(Связь_с_LORDATEC, ManagerPackageScanner.ScanForSign());
        }

        private List<string> Process()
        {
            SendMessage("ABCS проверка входящих документов");

            // sign requests are scanned first: the scan sets the exchange root of its own
            var signRequests = ManagerPackageScanner.ScanForSign();

            // Without restoring this link's root here, the In, Done and Err paths below would
            // resolve against whatever root ScanForSign left set.
            Folder.SetRootDirectory(Связь_с_LORDATEC.GetFileStorage());

            //Проверка наличия каталогов
            Folder.CheckFolders();

            //Выбор всех каталогов входящих пакетов
            var PackageList = Folder.GetAllDirectories(Folder.GetInDirectory(), false);

            //Счетчик пакетов на обработку
            int PackageCount = 0;

            //Счетчик обработанных пакетов
            int PackageProcessed = 0;

            // Only directories directly under In are packages (non-recursive). A package whose
            // folder name equals Folder.SignRequestPackage(guid_ticket) for any scanned request,
            // compared case-insensitively, is skipped before it is counted.
            foreach (string package in PackageList)
            {
                // a sign request waits in the folder for signing; it is no letter to load
                if (signRequests.Any(r => string.Equals(Folder.SignRequestPackage(r.guid_ticket), new DirectoryInfo(package).Name, StringComparison.OrdinalIgnoreCase)))
                    continue;

                // Counts only the packages that are actually tried, so sign requests are excluded
                // from the "X из Y" total.
                PackageCount++;
                
                string task = new DirectoryInfo(package).Name;

                SendMessage("Проверяем пакет данных: '" + task + "'");

                bool ToDelete = false;

                // True means that one cover letter in the package was loaded into every procedure
                // matched for it; any other outcome sends the package to Err.
                if (ProcessEVRONO(package, task))
                {
                    //Конец обработки, перемещение файлов в обработанные
                    try
                    {
                        // The package is copied and not moved. If the copy throws, ToDelete stays
                        // false, the package remains in In for the next run and PackageProcessed
                        // is not incremented.
                        Folder.SafeCopyFolder(package, Path.Combine(Folder.GetInDoneDirectory(), task));
                        PackageProcessed++;
                        ToDelete = true;

                    }
                    catch (Exception e)
                    {
                        _log.Error("Ошибка перемещения файлов! " + e.Message);
                    }
                }
                else
                {
                    // This one message covers every false result of ProcessEVRONO, including a
                    // letter that parsed but matched no procedure.
                    SendError(" ..пропускаем пакет, ошибка формата");
                    
                    //Конец обработки, перемещение файлов в Err
                    try
                    {
                        Folder.SafeCopyFolder(package, Path.Combine(Folder.GetInErrDirectory(), task));
                        ToDelete = true;

                    }
                    catch (Exception e)
                    {
                        _log.Error("Ошибка перемещения файлов! " + e.Message);
                    }
                }

                if (ToDelete)
                {
                    // This delete is outside any try, so an exception here ends the run before the
                    // summary and the cleanup; StartProcess still resets IsRunning.
                    Directory.Delete(package, true);
                }
            }

            // Example: three folders in In, one of them a sign request, one loaded and one failed
            // gives "Загружено файлов: 1 из 2".
            SendMessage(string.Format("Загружено файлов: {0} из {1}", PackageProcessed, PackageCount));

            try
            {
                // DeleteOldDirectory throws on the first directory it cannot delete, which also
                // skips the folders after it in DeleteOldFiles; catching here lets the run still
                // report completion.
                DeleteOldFiles();
            }
            catch (Exception e)
            {
                SendError("Ошибка удаления старого каталога: '" + e.Message + "'");
            }

            SendMessage("ABCS работа завершена");

            return Messages;
        }

        /// <summary>
        /// Reads the cover letter forward-only and copies the attributes of known elements into a
        /// new EVRONO_Item. flag counts occurrences of отправитель, получатель, должник and
        /// формализованное_содержимое (процедура is read but not counted), and only exactly 4 is
        /// accepted. One of each gives 4 and returns the item; a missing должник gives 3 and two
        /// отправитель elements give 5, and both return null. A repeated element overwrites the
        /// fields set by the earlier one. A missing file or any read or parse exception also
        /// returns null.
        /// </summary>
        public static EVRONO_Item EDO_XML_Main(string fullFilePath)
        {
            int flag = 0;

            EVRONO_Item item = new EVRONO_Item();
            try
            {
                if (!File.Exists(fullFilePath))
                    return null;

                // Нормализовать путь
                fullFilePath = Utils.NormalizePath(fullFilePath);

                // FileShare.Read lets other readers open the letter at the same time but refuses
                // writers while it is parsed.
                using (var fs = new FileStream(fullFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                using (XmlReader reader = XmlReader.Create(fs))
                {
                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "отправитель":
                                    item.SenderType = reader.GetAttribute("тип");
                                    item.SenderINN = reader.GetAttribute("ИНН");
                                    item.SenderName = reader.GetAttribute("наименование");
                                    item.SenderLastName = reader.GetAttribute("фамилия");
                                    item.SenderFirstName = reader.GetAttribute("имя");
                                    item.SenderMiddleName = reader.GetAttribute("отчество");
                                    item.SenderDate = reader.GetAttribute("дата");
                                    flag++;
                                    break;
                                case "получатель":
                                    item.ReceiverType = reader.GetAttribute("тип");
                                    item.ReceiverINN = reader.GetAttribute("ИНН");
                                    item.ReceiverName = reader.GetAttribute("наименование");
                                    item.ReceiverLastName = reader.GetAttribute("фамилия");
                                    item.ReceiverFirstName = reader.GetAttribute("имя");
                                    item.ReceiverMiddleName = reader.GetAttribute("отчество");
                                    item.ReceiverReplyId = reader.GetAttribute("replyid");
                                    flag++;
                                    break;
                                case "должник":
                                    item.DebtorType = reader.GetAttribute("тип");
                                    item.DebtorINN = reader.GetAttribute("ИНН");
                                    item.DebtorName = reader.GetAttribute("наименование");
                                    item.DebtorLastName = reader.GetAttribute("фамилия");
                                    item.DebtorFirstName = reader.GetAttribute("имя");
                                    item.DebtorMiddleName = reader.GetAttribute("отчество");
                                    flag++;
                                    break;
                                case "процедура":
                                    item.Procedure = reader.GetAttribute("номер_дела");
                                    item.FRSB = reader.GetAttribute("номер_сообщения_в_ефрсб");
                                    break;
                                case "формализованное_содержимое":
                                    item.FormType = reader.GetAttribute("форма");
                                    flag++;
                                    break;
                            }
                        }
                    }
                }
            }
            catch
            {
                return null;
            }

            if (flag != 4)
                return null;

            return item;
        }

        //'*************************
        //' Модуль обработки ответа
        //'*************************
        private bool UploadEVRONOToPAU(string fullFilePath, string coverletter)
        {
            // fullFilePath is the package folder and coverletter an XML file inside it. It returns
            // false when the letter does not parse, when no procedure matches, or when any copy or
            // registration throws.
            fullFilePath = Utils.NormalizePath(fullFilePath);

            EVRONO_Item item = EDO_XML_Main(coverletter);
            if (item == null)
                return false;

            // Procedures are looked up by receiver INN, debtor INN and case number; both a null
            // and an empty result send the package to Err.
            List<EVRONOManagerProcedure> procedureItem = Связь_с_LORDATEC.ПоискПроцедуры(item.ReceiverINN, item.DebtorINN, item.Procedure);
            if (procedureItem == null)
                return false;

            if (procedureItem.Count == 0)
                return false;

            // Every matching procedure gets its own copy of the package. A failure on one returns
            // false at once, and the procedures handled before it keep their copies and mail
            // records.
            foreach (EVRONOManagerProcedure proc in procedureItem)
            {
                if (!Directory.Exists(proc.FileStorageInBox))
                {
                    Directory.CreateDirectory(Utils.NormalizePath(proc.FileStorageInBox));
                }

                try
                {
                    // One GUID names the destination folder and is also passed to
                    // ДобавитьВходящуюПочту, which ties the mail record to its files.
                    Guid fileName = Guid.NewGuid();

                    string destFolder = Path.Combine(proc.FileStorageInBox, fileName.ToString());

                    destFolder = Utils.NormalizePath(destFolder);

                    if (!Directory.Exists(destFolder))
                    {
                        Directory.CreateDirectory(destFolder);
                    }
                    
                    // Copies the entire package folder, so the cover letter and every other file
                    // in it arrive in the procedure's inbox.
                    Folder.SafeCopyFolder(fullFilePath, destFolder);

                    Связь_с_LORDATEC.ДобавитьВходящуюПочту(fileName, proc.manproc_id, item.SenderName, item.SenderDate, "Данные из системы АБЭДО", item.ReceiverReplyId);

                    SendMessage("По процедуре: " + proc.Name + ", " + proc.ProcedureShortName + ".");
                }
                catch (Exception ex)
                {
                    _log.Error("Запись в базу, каталог: " + ex.Message);
                    return false;
                }
            }

            return true;
        }

        //'*************************
        //' Модуль обработки файла
        //'*************************
        private static string UnzipProcessFile(string file)
        {
            file = Utils.NormalizePath(file);

            // A random name gives each extraction its own folder under In/Tmp, and DeleteOldFiles
            // clears that folder after 30 days. On failure only the log records it and null is
            // returned.
            string extractFolder = Path.Combine(Folder.GetInTmpDirectory(), Path.GetRandomFileName());

            //Распакуем файл ZIP во временный каталог
            extractFolder = Utils.NormalizePath(extractFolder);

            try
            {
                ZipHelper.ExtractZipToDirectory(file, extractFolder, true);
                return extractFolder;

            }
            catch (Exception)
            {
                _log.Error($"Error unzip file: '{file}' to '{extractFolder}'");
                return null;
            }
        }
            
        /// <summary>
        /// Looks only at files directly in the package folder. The first XML that passes
        /// CheckOwnFiles.Check and uploads ends the scan with true. A checked XML whose upload
        /// returns false lets the scan go on to the next file, an exception ends it with false, and
        /// a package with no such XML returns false.
        /// </summary>
        private bool ProcessEVRONO(string path, string package)
        {
            path = Utils.NormalizePath(path);

            foreach (var file in Folder.GetAllFiles(path, false))
            {
                _log.Debug($"File in InBox: '{file}'");

                // The upper-cased extension lets .xml, .Xml and .XML all match.
                if (".XML" != Path.GetExtension(file).ToUpper())
                    continue;

                if (!File.Exists(file))
                    continue;

                _log.Debug($"Found xml file: '{file}'");

                if (CheckOwnFiles.Check(file))
                {

                    try
                    {
                        if (UploadEVRONOToPAU(path, file))
                            return true;
                    }
                    catch (Exception e)
                    {
                        SendError("Ошибка обработки файла "+file+ " пакета " +package + ". " + e.Message);
                        return false;
                    }
                }                    
            }

            return false;

        }

        //'*************************
        //' Обслуживание
        //'*************************
        public static void DeleteOldFiles()
        {
            // The same 30-day age applies to all eight folders. Because In is included, a package
            // left there after a failed copy is removed once its folder is 30 days old.
            DeleteOldDirectory(Folder.GetInDirectory(), 30);
            DeleteOldDirectory(Folder.GetInDoneDirectory(), 30);
            DeleteOldDirectory(Folder.GetInErrDirectory(), 30);
            DeleteOldDirectory(Folder.GetInTmpDirectory(), 30);
            DeleteOldDirectory(Folder.GetOutDirectory(), 30);
            DeleteOldDirectory(Folder.GetOutErrDirectory(), 30);
            DeleteOldDirectory(Folder.GetOutDoneDirectory(), 30);
            DeleteOldDirectory(Folder.GetOutTmpDirectory(), 30);

        }

        /// <summary>
        /// Only direct subdirectories of path are judged, by their local CreationTime, and files
        /// lying directly in path are untouched. With days = 30, a folder created 31 days ago is
        /// deleted and one created 29 days ago stays.
        /// </summary>
        public static void DeleteOldDirectory(string path, int days)
        {
            // 1. Нормализуем путь
            path = Utils.NormalizePath(path);

            // 2. Перебираем все каталоги
            foreach (var dir in Folder.GetAllDirectories(path, false))
            {
                var info = new DirectoryInfo(dir);
                var created = info.CreationTime;

                // 3. Если каталог старше заданного числа дней — удаляем
                if (created < DateTime.Now.AddDays(-days))
                {
                    try
                    {
                        Directory.Delete(dir, recursive: true);
                    }
                    catch (Exception ex)
                    {
                        string fstr = created.ToString("dd.MM.yyyy HH:mm:ss");

                        // Wraps the failure with the folder and its creation time and keeps the
                        // original as the inner exception; the loop stops at this first failure.
                        throw new IOException(
                            $"Ошибка при удалении каталога '{dir}' (создан {fstr})",
                            ex);
                    }
                }
            }
        }
    }
}
