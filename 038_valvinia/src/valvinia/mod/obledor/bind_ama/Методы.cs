/*
 * Backs the host side of a special-account application workflow. It finds passport scans, court
 * act files and consent files for managers and debtors, asks the user whether to reuse a found
 * file or pick another, and moves finished files into file storage. Three per-instance
 * dictionaries cache paths by manager or procedure id. The edit methods refresh these caches after
 * the host editing forms close, and the court act method drops the procedure entry before looking
 * again. The bridge opens host forms and sends mail, while scan controllers load document lists
 * that are filtered for an existing file of a given type.
 */
using GARTARO.Data.CS;
using GARTARO.Data.CS.CustomMessageBox;
using GARTARO.Data.CS.Managers.ELKProps.Controller;
using GARTARO.Domain;
using GARTARO.FileStore.Core.Controllers;
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms;
using qualavik.obledor.seed;
using Interop.Datamart;
using Interop.Instruction;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using OBVEVO.Domain.DocumentScans;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.Manager;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace valvinia.mod.obledor.bind_ama
{
    /// <summary>
    /// Overrides the base workflow hooks with calls into host forms, business objects and the local
    /// file system.
    /// </summary>
    public class Методы : valvinia.mod.obledor.bind_gartaro.Tested_over_gartaro_db
    {
        private readonly ILog _log;
        /// <summary>
        /// Subfolder under the connected file storage root that receives the application archives.
        /// </summary>
        private const string SKB_APPLICATION_FOLDER_NAME = "Заявки на открытие спецсчетов";

        /// <summary>
        /// Used for all host interaction; Отправить_заявку tolerates null here, the other methods
        /// do not check it.
        /// </summary>
        private IModuleRosaBridge _bridge;
        /// <summary>
        /// Parent window for the forms; may be null, and the dialog in ShowPathYesNoDialog is shown
        /// without it.
        /// </summary>
        private IWin32Window _owner;

        // кэш путей к судебным актам
        private IDictionary<Guid, string> _procedurePathCache;
        // кэш путей к паспортам АУ
        private IDictionary<Guid, string> _managerPassportPathCache;
        // кэш путей к ПДН для отчета в СКБ для АУ
        private IDictionary<Guid, string> _managerPDNPathCache;

        /// <summary>
        /// A null owner passes a null handle to the base constructor.
        /// </summary>
        public Методы(valvinia.db.IConnection connection, IModuleRosaBridge bridge, Guid currentManProcId, bool isProEdition, IWin32Window owner = null)
            : base(connection, currentManProcId, isProEdition, owner?.Handle)
        {
            _log = LogManager.GetLogger(typeof(Методы));
            _bridge = bridge;
            _owner = owner;
            // The caches are never cleared as a whole and live as long as this instance; entries
            // change only through the methods below.
            _procedurePathCache = new Dictionary<Guid, string>();
            _managerPassportPathCache = new Dictionary<Guid, string>();
            _managerPDNPathCache = new Dictionary<Guid, string>();
        }

        /// <summary>
        /// Returns the manager's passport path. An existing file can be reused after asking the
        /// user; otherwise the add-document form opens. Returns null when the question is closed or
        /// the form is cancelled.
        /// </summary>
        protected override string Добавить_Копию_Паспорта_АУ(Guid managerId)
        {
            var controller = new ManagerDocScanController(_bridge.GetManagerDocScanBridge(), managerId);

            var cached = GetPassportPath(controller, "паспорт");
            if (!string.IsNullOrEmpty(cached) && File.Exists(cached))
            {
                var result = ShowPathYesNoDialog(
                    $"Для управляющего уже добавлена копия документа,{Environment.NewLine}" +
                    $"удостоверяющего личность: {Path.GetFileName(cached)}. Приложить данный{Environment.NewLine}" +
                    "файл к заявке или заменить на другой?");

                // The add-document form is not offered in this case.
                if (result == null) // Закрыли диалог крестиком.
                    return null;
                if (result == true)
                {
                    // Indexer assignment on an existing key avoids the exception that Add would
                    // throw for a duplicate.
                    if (_managerPassportPathCache.ContainsKey(managerId))
                        _managerPassportPathCache[managerId] = cached;
                    else
                        _managerPassportPathCache.Add(managerId, cached);

                    return cached;
                }
            }

            using (var form = new AddSimpleDocumentForm(controller, "паспорт"))
            {
                if (form.ShowDialog(_owner) == DialogResult.OK)
                {
                    var savedDoc = form.SavedDocs;
                    // Null when the form saved no existing file of this type; that null is cached
                    // too, so Путь_до_паспорта_АУ returns it without loading the documents again.
                    var result = GetPassportPath(savedDoc, "паспорт");

                    if (_managerPassportPathCache.ContainsKey(managerId))
                        _managerPassportPathCache[managerId] = result;
                    else
                        _managerPassportPathCache.Add(managerId, result);

                    return result;
                }
            }
            return null;
        }

        /// <summary>
        /// Same flow as the manager variant, but nothing is cached, so every lookup reloads the
        /// debtor's documents.
        /// </summary>
        protected override string Добавить_Копию_Паспорта_Должника(Guid debtorId, Guid managerId)
        {
            var controller = new DebtorDocScanController(_bridge.GetDebtorPassportScanBridge(), managerId, debtorId);

            var cached = GetPassportPath(controller, "паспорт");
            if (!string.IsNullOrEmpty(cached) && File.Exists(cached))
            {
                var result = ShowPathYesNoDialog(
                    $"Для должника уже добавлена копия документа,{Environment.NewLine}" +
                    $"удостоверяющего личность: {Path.GetFileName(cached)}. Приложить данный{Environment.NewLine}" +
                    "файл к заявке или заменить на другой?");

                if (result == null) // Закрыли диалог крестиком.
                    return null;
                if (result == true)
                    return cached;
            }
            using (var form = new AddSimpleDocumentForm(controller, "паспорт"))
            {
                if (form.ShowDialog(_owner) == DialogResult.OK)
                {
                    // The null-conditional gives null when no saved passport file exists on disk.
                    var result = form.SavedDocs.DocumentsList
                        .FirstOrDefault(d => d.Type == "паспорт" && File.Exists(d.FilePath))?.FilePath;
                    return result;
                }
            }
            return null;
        }

        /// <summary>
        /// If the user does not reuse the court act, the host's court documents form opens, and the
        /// path is looked up again once it closes. The cached path for this procedure is dropped
        /// before that lookup, so a newly added document is found.
        /// </summary>
        protected override string Добавить_Копию_Суд_Акта(Guid manprocId, Guid managerId, Guid? manprocDocId = null, DateTime? startProcedureDate = null)
        {
            var cached = Получить_путь_до_судебного_акта(manprocId, manprocDocId, startProcedureDate);
            if (!string.IsNullOrEmpty(cached) && File.Exists(cached))
            {
                var result = ShowPathYesNoDialog(
                    $"Для должника уже добавлена копия судебного акта:{Environment.NewLine}" +
                    $"{Path.GetFileName(cached)}. Приложить данный{Environment.NewLine}" +
                    "файл к заявке или заменить на другой?");
                if (result == null)
                    return null;
                if (result == true)
                    return cached;
            }
            // Открываем для подгрузки судебного акта стандартную форму "Судебные документы по процедуре"
            _bridge.OpenCourtDocumentForm(manprocId, managerId);
            _procedurePathCache.Remove(manprocId);
            // If nothing was added in the form, this finds the same document as before or returns
            // null.
            return Получить_путь_до_судебного_акта(manprocId, manprocDocId, startProcedureDate);
        }

        /// <summary>
        /// Looks the court document up by its id first and falls back to the procedure start date.
        /// Once found, the path is served from the cache until an edit or add removes the entry.
        /// </summary>
        protected override string Получить_путь_до_судебного_акта(Guid manprocId, Guid? manprocDocId = null, DateTime? startProcedureDate = null)
        {
            if (_procedurePathCache.ContainsKey(manprocId))
                return _procedurePathCache[manprocId];

            CourtDocInfo courtDoc = null;
            if (manprocDocId != null)
                courtDoc = CourtDocumentsBO.GetCourtDocumentsInfoById(manprocDocId.Value);

            if (courtDoc == null && startProcedureDate != null)
                courtDoc = CourtDocumentsBO.GetCourtDocByDateAndManProcId(startProcedureDate.Value, manprocId);

            // Null is not cached, so the next call queries the database again.
            if (courtDoc == null)
                return null;

            var result = CourtDocumentsBO.GetCourtDocFullPath(courtDoc);
            _procedurePathCache.Add(manprocId, result); // Чтобы не открывать этот файл повторно для проверок в будущем.
            return result;
        }

        /// <summary>
        /// Moves the archive into the applications folder under a timestamp-based name. Any failure
        /// is rethrown wrapped with a message.
        /// </summary>
        public override string Записать_заявку_в_СКБ_в_ФХ(string filePath)
        {
            var docsFolder = Path.Combine(Settings.Instance.AConnectedFMRoot, SKB_APPLICATION_FOLDER_NAME);
            // Does nothing if the folder already exists.
            Directory.CreateDirectory(docsFolder);

            var savedFile = Path.Combine(docsFolder, FileNameHelper.GetApplicationZipName(GetNow()));

            // Needed because File.Copy without the overwrite flag throws when the target exists.
            savedFile = PrepareSafePathFileName(savedFile);

            try
            {
                File.Copy(filePath, savedFile);
                File.Delete(filePath);
                return savedFile;
            }
            catch (Exception ex)
            {
                throw new Exception("При попытке записать архив с заявкой в ФХ пользователя. ", ex);
            }
        }

        /// <summary>
        /// Moves the consent file into the manager's folder and caches the new path, so
        /// Путь_до_ПДН_СКБ_АУ returns it without searching the folder.
        /// </summary>
        protected override string Записать_ПДН_в_СКБ_в_ФХ(Guid managerId, string filePath)
        {
            var managerFolder = FileStorageBO.GetManagerFolderPath(managerId, null);
            Directory.CreateDirectory(managerFolder);

            // The same helper called with an empty extension yields the name fragment that
            // Путь_до_ПДН_СКБ_АУ searches for.
            var filename = FileNameHelper.GetAppDocSKBName(Path.GetExtension(filePath));
            var savedFilePath = Path.Combine(managerFolder, filename);

            savedFilePath = PrepareSafePathFileName(savedFilePath);

            try
            {
                File.Copy(filePath, savedFilePath);
                File.Delete(filePath);

                if (_managerPDNPathCache.ContainsKey(managerId))
                    _managerPDNPathCache[managerId] = savedFilePath;
                else
                    _managerPDNPathCache.Add(managerId, savedFilePath);

                return savedFilePath;
            }
            catch (Exception ex)
            {
                throw new Exception("При попытке записать Согласие на обработку персональных данных возникла ошибка. ", ex);
            }
        }

        /// <summary>
        /// Wraps the account data in the host type, lets the user edit it in the host dialog and
        /// maps the returned values back.
        /// </summary>
        protected override УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(bool hasELK, string email, string phone)
        {
            var manELKInfo = new ManagerELKInfo
            {
                HasData = hasELK,
                Email = email,
                Phone = phone
            };

            var result = new ELKController().EditManagerELKInfo(manELKInfo, _owner);

            return new УчетныеДанныеЕЛК
            {
                ЕстьЛК = result.HasData,
                Email = result.Email,
                Телефон = result.Phone
            };
        }

        /// <summary>
        /// A null return from the bridge, or a row of another type, means the edit was cancelled.
        /// Otherwise the saved row is mapped and the scan and consent paths are attached.
        /// </summary>
        protected override РеквизитыАУ Редактировать_Реквизиты_АУ(Guid managerId)
        {
            var row = _bridge.EditManager(managerId) as ManagerDS.ManagerRow;
            if (row == null)
                return null;  // Отменили

            _log.Info($"Модуль ROSA: Отредактировали свойства АУ (ФИО: {OBVEVO.Common.StringUtils.ShortName(row.firstname, row.middlename, row.lastname)}, ИНН: {row.inn})");

            var result = ManagerRowMapper.MapToРеквизитыАУ(row);

            var docsController = new ManagerDocScanController(_bridge.GetManagerDocScanBridge(), managerId);
            result.ПутьСканПаспорта = GetPassportPath(docsController, "паспорт");
            result.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(managerId);

            // The freshly loaded passport path replaces any cached one, including with null.
            if (_managerPassportPathCache.ContainsKey(managerId))
                _managerPassportPathCache[managerId] = result.ПутьСканПаспорта;
            else
                _managerPassportPathCache.Add(managerId, result.ПутьСканПаспорта);

            return result;
        }

        /// <summary>
        /// The scan controller takes the debtor id from the edited row; the procedure id only
        /// selects which debtor to edit.
        /// </summary>
        protected override РеквизитыДолжника Редактировать_Реквизиты_Должника(Guid manprocId, Guid managerId)
        {
            var row = _bridge.EditDeptor(manprocId) as DeptorDS.DeptorRow;
            if (row == null)
                return null; // Отменили

            _log.Info($"Модуль ROSA: Отредактировали свойства Должника (ФИО: {OBVEVO.Common.StringUtils.ShortName(row.first_name, row.middle_name, row.last_name)}, ИНН: {row.inn})");

            var result = DeptorRowMapper.MapToРеквизитыДолжника(row);

            var docsController = new DebtorDocScanController(_bridge.GetDebtorPassportScanBridge(), managerId, row.deptor_id);
            result.ПутьСканПаспорта = GetPassportPath(docsController, "паспорт");

            return result;
        }

        /// <summary>
        /// After the edit, rebuilds the procedure details together with the debtor's and manager's
        /// details read from the database, each with its file paths.
        /// </summary>
        protected override РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(Guid manprocId)
        {
            var result = _bridge.EditProcedure(manprocId) as ManagerProcedureDS.ManagerProcedureRow;
            if (result == null)
                return null; // Отменили

            _log.Info($"Модуль ROSA: Отредактировали свойства Процедуры: {result.d_name}, {result.p_shortname}");
            var row = ManagerProcedureRowMapper.MapToРеквизитыПроцедуры(result);

            // When the row has no court document id, the lookup falls back to the procedure start
            // date.
            Guid? courtDocId = null;
            if (!result.Isopen_proc_court_doc_idNull())
                courtDocId = result.open_proc_court_doc_id;

            // Dropping the entry makes the edited document id or date take effect instead of a
            // stale cached path.
            if (_procedurePathCache.ContainsKey(manprocId))
                _procedurePathCache.Remove(manprocId);

            row.ПутьСудебныйАкт = Получить_путь_до_судебного_акта(manprocId, courtDocId, ManagerProcedureRowMapper.GetProcStartDate(result));

            // If the debtor or manager cannot be loaded, that block is skipped and the mapped
            // details keep whatever the procedure mapper set.
            var deptor = DeptorBO.GetById(result.deptor_id)?.Deptor.FirstOrDefault();
            if (deptor != null)
            {
                row.РеквизитыДолжника = DeptorRowMapper.MapToРеквизитыДолжника(deptor);

                var debtorDocsController = new DebtorDocScanController(_bridge.GetDebtorPassportScanBridge(), result.manager_id, result.deptor_id);
                row.РеквизитыДолжника.ПутьСканПаспорта = GetPassportPath(debtorDocsController, "паспорт");
            }
            var manager = ManagerBO.GetById(result.manager_id)?.Manager.FirstOrDefault();
            if (manager != null)
            {
                row.РеквизитыАУ = ManagerRowMapper.MapToРеквизитыАУ(manager);

                var managerDocsController = new ManagerDocScanController(_bridge.GetManagerDocScanBridge(), result.manager_id);
                row.РеквизитыАУ.ПутьСканПаспорта = GetPassportPath(managerDocsController, "паспорт");
                row.РеквизитыАУ.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(result.manager_id);

                if (_managerPassportPathCache.ContainsKey(result.manager_id))
                    _managerPassportPathCache[result.manager_id] = row.РеквизитыАУ.ПутьСканПаспорта;
                else
                    _managerPassportPathCache.Add(result.manager_id, row.РеквизитыАУ.ПутьСканПаспорта);
            }

            return row;
        }

        /// <summary>
        /// Cache-first. A null result is cached as well, so a later lookup does not search again
        /// until an edit replaces the entry.
        /// </summary>
        protected override string Путь_до_паспорта_АУ(Guid managerId)
        {
            if (_managerPassportPathCache.ContainsKey(managerId))
                return _managerPassportPathCache[managerId];

            var controller = new ManagerDocScanController(_bridge.GetManagerDocScanBridge(), managerId);
            var result = GetPassportPath(controller, "паспорт");

            _managerPassportPathCache.Add(managerId, result);
            return result;
        }

        protected override string Путь_до_паспорта_должник(Guid debtorId, Guid managerId)
        {
            var controller = new DebtorDocScanController(_bridge.GetDebtorPassportScanBridge(), managerId, debtorId);
            return GetPassportPath(controller, "паспорт");
        }

        /// <summary>
        /// Returns the first file in the manager's folder whose full path contains the consent name
        /// fragment. A missing folder returns null without caching; no match caches null.
        /// </summary>
        protected override string Путь_до_ПДН_СКБ_АУ(Guid managerId)
        {
            if (_managerPDNPathCache.ContainsKey(managerId))
                return _managerPDNPathCache[managerId];

            var path = FileStorageBO.GetManagerFolderPath(managerId, null);
            if (!Directory.Exists(path))
                return null;

            var fileNamePart = FileNameHelper.GetAppDocSKBName(String.Empty);
            var result = Directory.GetFiles(path).FirstOrDefault(f => f.Contains(fileNamePart));

            _managerPDNPathCache.Add(managerId, result);
            return result;
        }

        /// <summary>
        /// Opens the debtor editor on its accounts tab; the editor's result is ignored.
        /// </summary>
        protected override void Открыть_счета_должника(Guid manprocId)
        {
            _bridge.EditDeptor(manprocId, "DebtorAccountTab");
        }

        /// <summary>
        /// Only the three listed marks send statistics; any other value does nothing.
        /// </summary>
        public override void Отправить_метку_статистики(МеткиСтатистики mark)
        {
            switch (mark)
            {
                case МеткиСтатистики.СчетСогласован:
                    DMStatisticSender.Instance.SendStatistic("", "", "", Interop.Datamart.DMStatisticSections.ManagerAppRMAgreed);
                    break;
                case МеткиСтатистики.СчетПополнен:
                    DMStatisticSender.Instance.SendStatistic("", "", "", Interop.Datamart.DMStatisticSections.ManagerAppRSFilled);
                    break;
                case МеткиСтатистики.СчетОткрыт:
                    DMStatisticSender.Instance.SendStatistic("", "", "", Interop.Datamart.DMStatisticSections.ManagerAppRMRSOpened);
                    break;
            }
        }

        public override void Открыть_инструкцию()
        {
            // Process.Start on a URL hands it to the system's default handler.
            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.AccountRecognitionAndOpeningInstruction));
        }

        /// <summary>
        /// Returns null when the dialog closes with no button pressed, true for Button2 and false
        /// for any other button. Callers treat true as reusing the existing file.
        /// </summary>
        private bool? ShowPathYesNoDialog(string question)
        {
            using (var frm = new FormMessageCustomButtons(question, "", "Заменить файл", "Приложить существующий файл",
                "", WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Asterisk), 450))
            {
                frm.ShowDialog();
                if (frm.CustomButtonResult == CustomButtonResult.None)
                    return null;

                return frm.CustomButtonResult == CustomButtonResult.Button2;
            }
        }

        /// <summary>
        /// Loads the documents on every call; caching is left to the callers.
        /// </summary>
        private string GetPassportPath(IDocumentScanController controller, string type)
        {
            if (controller == null)
                return null;

            var docs = controller.LoadDocuments();
            return GetPassportPath(docs, type);
        }
        private string GetPassportPath(DocumentScanList docs, string type)
        {
            if (docs == null)
                return null;

            // Picks the first document of the type whose file still exists on disk, so records
            // pointing at deleted files are skipped.
            var existDoc = docs?.DocumentsList.FirstOrDefault(d => d.Type == type && File.Exists(d.FilePath));
            if (existDoc == null)
                return null;

            return existDoc.FilePath;
        }

        /// <summary>
        /// Appends a counter until the name is free. For example, if app.zip and app_1.zip exist,
        /// the result is app_2.zip. The counter always builds on the original name, so suffixes
        /// never stack.
        /// </summary>
        private string PrepareSafePathFileName(string filePath)
        {
            int i = 1;
            string result = filePath;
            while (File.Exists(result))
                result = $"{Path.GetDirectoryName(filePath)}\\{Path.GetFileNameWithoutExtension(filePath)}_{i++}{Path.GetExtension(filePath)}";

            return result;
        }

        /// <summary>
        /// Works only when the bridge reports active support; a null bridge counts as inactive.
        /// Builds an email from the current procedure data with the archive attached and sends it
        /// through the bridge, reporting progress through messages.
        /// </summary>
        public override void Отправить_заявку(string path, string[] managersLastNames)
        {
            if (_bridge?.SupportIsActive != true)
            {
                _bridge?.ShowMessage("Данная функция недоступна без действующей техподдержки!");
                return;
            }
            _bridge?.ShowMessage("Прочитали архив заявки... Подготовка данных для отправки через email");

            // Format B gives the procedure id in braces.
            var rch = Получить_актуальные_данные_процедуры($"{_currentManProcId:B}");
            _bridge?.ShowMessage($"Данные по процедуре {OBVEVO.Common.StringUtils.ShortName(rch.РеквизитыДолжника.Имя, rch.РеквизитыДолжника.Отчество, rch.РеквизитыДолжника.Фамилия)} {rch.Тип_процедуры} получены!");

            _bridge?.ShowMessage($"Начинаем формировать эл. письмо");
            EmailLetterModel emailModel = gartaro.mod.modules.rosa.EmailLetterMapper.MapToEmailLetterModel(rch);
            gartaro.mod.modules.rosa.EmailLetterMapper.AddAttachment(emailModel, path);
            gartaro.mod.modules.rosa.EmailLetterMapper.SetSubject(emailModel, managersLastNames);
            gartaro.mod.modules.rosa.EmailLetterMapper.SetBodyTxt(emailModel);

            // Set after the mapper calls, so it replaces any recipient they may have filled.
            emailModel.To = new EmailCorrespondent
            {
                Name = "ПАО Совкомбанк",
                Email = Settings.Instance.SKBEmail
            };

            _bridge?.ShowMessage($"Эл. письмо в адрес {emailModel.To?.Email} сформировано. Начинаем отправку...");
            _bridge?.SendByService(emailModel);
            _bridge?.ShowMessage("Завершаем процессы...");
        }

    }
}
