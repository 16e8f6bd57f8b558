/*
 * Serves the special-account application workflow as a Tested_over_ama_db subclass. Its overrides
 * find, ask about and store scan files for the manager passport, debtor passport, court act and
 * application document, edit manager, debtor and procedure details, and send the finished
 * application by email through newUPDController. Resolved paths are kept in three Guid-keyed
 * dictionaries, so later lookups skip the scan stores and file system. Several edit and add
 * methods overwrite entries, and Добавить_Копию_Суд_Акта removes one, so the cache holds the
 * latest choice. Files moved into storage get unique names from generateNewFilePath, and reuse
 * prompts go through ShowQuestion, where null means the user cancelled.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using log4net;
using GARTARO.Domain;
using OBVEVO.Domain.DocumentScans;
using OBVEVO.Domain.Manager;
using OBVEVO.Domain.Mails;
using qualavik.obledor.seed;
using valvinia.mod.obledor.bind_ama;
using Interop.Instruction;
using Accounts;
using Addresses;
using AmaCore;
using App.Browsing;
using App.Calendar2;
using App.Mail.Tracking;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reporting2;
using GALRIRIX.DataTransfer.Forms.DocumentForms.OpeningSpecialAccounts;
using GALRIRIX.DataTransfer.Forms.Utils;

namespace Efrsb.Messages
{
    public class DocumentRequestBridge : Tested_over_ama_db
    {
        private readonly ILog log;
        private const string tLogHeader = "Заявки на открытие спецсчетов";
        private IEntityGateway newUPDController;
        private IWin32Window owner;
        /// <summary>
        /// Manager passport paths keyed by manager id; entries may hold null when no scan was
        /// found.
        /// </summary>
        private IDictionary<Guid, string> паспортАУСканPaths;
        /// <summary>
        /// Court act paths keyed by request id; filled only by Получить_путь_до_судебного_акта.
        /// </summary>
        private IDictionary<Guid, string> судАктPaths;
        /// <summary>
        /// Application document paths keyed by the Guid passed to Путь_до_ПДН_СКБ_АУ or
        /// Записать_ПДН_в_СКБ_в_ФХ.
        /// </summary>
        private IDictionary<Guid, string> личныйЩетPaths;

        protected override string Добавить_Копию_Паспорта_АУ(Guid МенеджерId)
        {
            var dsList = new DocumentScanService(newUPDController.FetchCurrent(), МенеджерId);

            var pathDocumentScan = GetDocumentScanPathByType(dsList, ScanFormsConstants.AU_Passport_Type);
            // The user is asked only when a stored scan of this type exists on disk; otherwise the
            // scan dialog opens directly.
            if (!string.IsNullOrEmpty(pathDocumentScan) && File.Exists(pathDocumentScan))
            {
                var result = ShowQuestion(ScanFormsConstants.CopyScan + Environment.NewLine +
                                  ScanFormsConstants.TheFile + Path.GetFileName(pathDocumentScan) +
                                  ScanFormsConstants.ScanExists + Environment.NewLine +
                                  ScanFormsConstants.Rewrite_MessageQuestion);
                // null means the question was closed without an answer, which cancels the whole
                // operation.
                if (result == null)
                    return null;

                // false falls through to the scan dialog so a new scan can replace the existing
                // one.
                if (result == true)
                {
                    if (паспортАУСканPaths.ContainsKey(МенеджерId))
                        паспортАУСканPaths[МенеджерId] = pathDocumentScan;
                    else паспортАУСканPaths.Add(МенеджерId, pathDocumentScan);

                    return pathDocumentScan;
                }
            }

            // The scan path from the dialog is cached and returned even if it is null; Cancel
            // returns null and leaves the cache as it was.
            using (var form = new WebViewScanDialog(dsList, ScanFormsConstants.AU_Passport_Type))
                if (form.ShowDialog(owner) == DialogResult.OK)
                {
                    var interadted = form.DocumentScans();
                    pathDocumentScan = GetDocumentScanPathByType(interadted, ScanFormsConstants.AU_Passport_Type);
                    if (паспортАУСканPaths.ContainsKey(МенеджерId))
                        паспортАУСканPaths[МенеджерId] = pathDocumentScan;
                    else паспортАУСканPaths.Add(МенеджерId, pathDocumentScan);

                    return pathDocumentScan;
                }

            return null;
        }

        protected override string Добавить_Копию_Паспорта_Должника(Guid ДолжникId, Guid МенеджерId)
        {
            var dsList = new DocumentScanStore(newUPDController.FetchSummary(), МенеджерId, ДолжникId);

            var pathDocumentScan = GetDocumentScanPathByType(dsList, ScanFormsConstants.AU_Passport_Type);
            // Same prompt flow as the manager passport, but nothing here is cached, so each call
            // reads the store again.
            if (!string.IsNullOrEmpty(pathDocumentScan) && File.Exists(pathDocumentScan))
            {
                var result = ShowQuestion(ScanFormsConstants.DebtorScanExists + Environment.NewLine +
                                  ScanFormsConstants.TheFile + Path.GetFileName(pathDocumentScan) +
                                  ScanFormsConstants.ScanExists + Environment.NewLine +
                                  ScanFormsConstants.Rewrite_MessageQuestion);
                if (result == null)
                    return null;

                if (result == true)
                {
                    return pathDocumentScan;
                }
            }

            using (var form = new WebViewScanDialog(dsList, ScanFormsConstants.AU_Passport_Type))
                if (form.ShowDialog(owner) == DialogResult.OK)
                    return form.DocumentScans()
                        .DocumentsList.FirstOrDefault(x => x.Type == ScanFormsConstants.AU_Passport_Type && File.Exists(x.FilePath))?.FilePath;

            return null;
        }

        /// <summary>
        /// Returns the court act path; if the user declines reuse, Link is called, the cached entry in
        /// судАктPaths is dropped and the path is resolved again.
        /// </summary>
        protected override string Добавить_Копию_Суд_Акта(Guid заявка_в_ЕФРСБid, Guid ДолжникId,
        Guid? ДелоId = null, DateTime? Дата = null)
        {
            var path = Получить_путь_до_судебного_акта(заявка_в_ЕФРСБid, ДелоId, Дата);
            if (!string.IsNullOrEmpty(path) && File.Exists(path))
            {
                var result = ShowQuestion(ScanFormsConstants.CourtActDoc_CourtActScanExists + Environment.NewLine +
                  Path.GetFileName(path) +
                  ScanFormsConstants.ScanExists + Environment.NewLine +
                  ScanFormsConstants.Rewrite_MessageQuestion);
                if (result == null)
                    return null;

                if (result == true)
                    return path;
            }
            // Without removing the cache entry, the second lookup would return the path the user
            // just declined.
            newUPDController.Link(заявка_в_ЕФРСБid, ДолжникId);
            судАктPaths.Remove(заявка_в_ЕФРСБid);
            return Получить_путь_до_судебного_акта(заявка_в_ЕФРСБid, ДелоId, Дата);
        }

        protected override string Получить_путь_до_судебного_акта(Guid заявка_в_ЕФРСБid,
            Guid? ДелоId = null, DateTime? Дата = null)
        {
            // A cached entry wins even if its file has since been deleted; callers that need a
            // fresh lookup remove the key first.
            if (судАктPaths.ContainsKey(заявка_в_ЕФРСБid))
            {
                return судАктPaths[заявка_в_ЕФРСБid];
            }

            CourtDocInfo courtDocInfo = null;
            // The case id lookup comes first; the date lookup runs only when there is no case id
            // or it found nothing.
            if (ДелоId.HasValue)
                courtDocInfo = CourtDocRepository.GetDocumentById(ДелоId.Value);

            if (courtDocInfo == null && Дата.HasValue)
                courtDocInfo = CourtDocRepository.FindDocumentByDateAndCase(Дата.Value, заявка_в_ЕФРСБid);

            // A miss is not cached, so the next call queries the repository again.
            if (courtDocInfo == null)
                return null;

            var result = CourtDocRepository.ResolveFullPath(courtDocInfo);
            // Add cannot meet a duplicate key here, because the ContainsKey check above returned
            // early for any cached id.
            судАктPaths.Add(заявка_в_ЕФРСБid, result);

            return result;
        }

        public override string Записать_заявку_в_СКБ_в_ФХ(string path)
        {
            var newPath = Path.Combine(AppConfig.GetInstance().ActiveFolder(), "ВНЕСЕНИЕ ПЕРВОНАЧАЛЬНЫХ СВЕДЕНИЙ О СКБ");
            Directory.CreateDirectory(newPath);

            // The file is named from the current date; if that name is taken, generateNewFilePath
            // adds a counter.
            newPath = Path.Combine(newPath, ApplicationText.FormatDate(GetNow()));

            newPath = generateNewFilePath(newPath);
            try
            {
                // Copy followed by Delete moves the file; any failure is rethrown with a storage
                // message and the original exception inside.
                File.Copy(path, newPath);
                File.Delete(path);
                return newPath;
            }
            catch (Exception ex)
            {
                throw new Exception("Не удалось записать заявку на открытие СКБ в хранилище сканированных документов", ex);
            }
        }

        protected override string Записать_ПДН_в_СКБ_в_ФХ(Guid заявка_в_ЕФРСБid, string path)
        {
            var newPath = DocumentPaths.GetFullFilePathById(заявка_в_ЕФРСБid, null);
            Directory.CreateDirectory(newPath);

            // The file name is the prefixed form of the source extension, so every document for
            // one request starts with the same prefix that Путь_до_ПДН_СКБ_АУ searches for.
            newPath = Path.Combine(newPath, ApplicationText.AddPrefix(Path.GetExtension(path)));

            newPath = generateNewFilePath(newPath);
            try
            {
                File.Copy(path, newPath);
                File.Delete(path);

                // Caching the new location makes later calls to Путь_до_ПДН_СКБ_АУ return this
                // file without scanning the folder.
                if (личныйЩетPaths.ContainsKey(заявка_в_ЕФРСБid))
                    личныйЩетPaths[заявка_в_ЕФРСБid] = newPath;
                else личныйЩетPaths.Add(заявка_в_ЕФРСБid, newPath);

                return newPath;
            }
            catch (Exception ex)
            {
                throw new Exception("Не удалось записать ПДН о СКБ в хранилище сканированных документов", ex);
            }
        }

        protected override УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(bool ЕстьЛК, string email, string телефон)
        {
            var result = new ManagerELKInfo
            {
                HasData = ЕстьЛК,
                Email = email,
                Phone = телефон
            };

            var form = new ElkInfoDialogLauncher();
            // The dialog returns the object to use from here on; its fields are mapped back into
            // the base-class type.
            result = form.ShowElkInfoDialog(result, owner);

            return new УчетныеДанныеЕЛК()
            {
                ЕстьЛК = result.HasData,
                Email = result.Email,
                Телефон = result.Phone
            };
        }

        protected override РеквизитыАУ Редактировать_Реквизиты_АУ(Guid МенеджерId)
        {
            var manager = newUPDController.FindRecord(МенеджерId);
            // An unknown manager id yields null and writes no log line.
            if (manager == null)
                return null;

            log.Info(tLogHeader + " " + TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03) + " в юсрцод по өзекті етеді" + " " + manager.Column30 + StringTable.LogSuffix());

            var result = ManagerSeedMapper.ToSeedManager(manager);
            var dsList = new DocumentScanService(newUPDController.FetchCurrent(), МенеджерId);
            result.ПутьСканПаспорта = GetDocumentScanPathByType(dsList, ScanFormsConstants.AU_Passport_Type);
            result.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(МенеджерId);

            // Refreshes the cache with the current scan path, which may be null, so
            // Путь_до_паспорта_АУ sees the same value.
            if (паспортАУСканPaths.ContainsKey(МенеджерId))
                паспортАУСканPaths[МенеджерId] = result.ПутьСканПаспорта;
            else паспортАУСканPaths.Add(МенеджерId, result.ПутьСканПаспорта);

            return result;
        }

        protected override РеквизитыДолжника Редактировать_Реквизиты_Должника(Guid ДолжникId, Guid МенеджерId)
        {
            var debtor = newUPDController.FindRecordByCode(ДолжникId, null);
            if (debtor == null)
                return null;

            log.Info(tLogHeader + " " + TextUtils.FormatNameInitials(debtor.Name, debtor.LastName, debtor.SecondName) + " в юсрцод по өзекті етеді" + " " + debtor.BirthDateStr + StringTable.LogSuffix());

            var result = DebtorSeedMapper.ToSeedDebtor(debtor);
            var dsList = new DocumentScanStore(newUPDController.FetchSummary(), МенеджерId, debtor.Id);
            // Unlike the manager path, this path is not cached.
            result.ПутьСканПаспорта = GetDocumentScanPathByType(dsList, ScanFormsConstants.AU_Passport_Type);

            return result;
        }

        protected override РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(Guid заявка_в_ЕФРСБid)
        {
            var bankruptcyOrder = newUPDController.GetRecordDetails(заявка_в_ЕФРСБid);
            if (bankruptcyOrder == null)
                return null;

            log.Info(tLogHeader + " " + bankruptcyOrder.DebtorName + " в юсрцод по определению дела № " + bankruptcyOrder.CaseNumber);

            var result = ProcedureSeedMapper.ToSeedProcedure(bankruptcyOrder);

            Guid? делоId = null;
            // The case id is used only when the column holds a value; otherwise the court act
            // lookup falls back to the recognition date.
            if (!bankruptcyOrder.IsColumn43Null())
            {
                делоId = bankruptcyOrder.CaseId;
            }

            // Dropping the cached path forces a new lookup with the case id and date just read.
            if (судАктPaths.ContainsKey(заявка_в_ЕФРСБid))
                судАктPaths.Remove(заявка_в_ЕФРСБid);
            result.ПутьСудебныйАкт = Получить_путь_до_судебного_акта(заявка_в_ЕФРСБid, делоId,
                ProcedureSeedMapper.GetRecognitionDate(bankruptcyOrder));

            // Only the first debtor of the loaded set is used; if none loads, the debtor details
            // stay unset.
            var DebtorInfo = DebtorRepository.LoadDebtorDefault(bankruptcyOrder.DebtorId)?.Debtors.FirstOrDefault();

            if (DebtorInfo != null)
            {
                result.РеквизитыДолжника = DebtorSeedMapper.ToSeedDebtor(DebtorInfo);

                var pathDocumentScanDebtor = new DocumentScanStore(newUPDController.FetchSummary(), bankruptcyOrder.ManagerId, bankruptcyOrder.DebtorId);
                result.РеквизитыДолжника.ПутьСканПаспорта = GetDocumentScanPathByType(pathDocumentScanDebtor, ScanFormsConstants.AU_Passport_Type);
            }

            // Only the first manager record for the order's manager id is used.
            var АУInfo = DebtorRepository2.LoadManagerData(bankruptcyOrder.ManagerId)?.Managers.FirstOrDefault();

            if (DebtorInfo != null)
            {
                result.РеквизитыАУ = ManagerSeedMapper.ToSeedManager(АУInfo);
                var pathDocumentScanAU = new DocumentScanService(newUPDController.FetchCurrent(), bankruptcyOrder.ManagerId);
                result.РеквизитыАУ.ПутьСканПаспорта = GetDocumentScanPathByType(pathDocumentScanAU, ScanFormsConstants.AU_Passport_Type);
                result.РеквизитыАУ.ПутьЗаявление = Путь_до_ПДН_СКБ_АУ(bankruptcyOrder.ManagerId);
                // The passport cache is refreshed here just as Редактировать_Реквизиты_АУ does.
                if (паспортАУСканPaths.ContainsKey(bankruptcyOrder.ManagerId))
                    паспортАУСканPaths[bankruptcyOrder.ManagerId] = result.РеквизитыАУ.ПутьСканПаспорта;
                else паспортАУСканPaths.Add(bankruptcyOrder.ManagerId, result.РеквизитыАУ.ПутьСканПаспорта);
            }


            return result;
        }

        protected override string Путь_до_паспорта_АУ(Guid МенеджерId)
        {
            // After the first call the answer stays cached, including a null one, until another
            // method overwrites the entry.
            if (паспортАУСканPaths.ContainsKey(МенеджерId))
                return паспортАУСканPaths[МенеджерId];

            var dsList = new DocumentScanService(newUPDController.FetchCurrent(), МенеджерId);
            var result = GetDocumentScanPathByType(dsList, ScanFormsConstants.AU_Passport_Type);

            паспортАУСканPaths.Add(МенеджерId, result);
            return result;
        }

        protected override string Путь_до_паспорта_должник(Guid ДолжникId, Guid МенеджерId)
        {
            var provider = new DocumentScanStore(newUPDController.FetchSummary(), МенеджерId, ДолжникId);
            return GetDocumentScanPathByType(provider, ScanFormsConstants.AU_Passport_Type);
        }

        protected override string Путь_до_ПДН_СКБ_АУ(Guid заявка_в_ЕФРСБid)
        {
            if (личныйЩетPaths.ContainsKey(заявка_в_ЕФРСБid))
                return личныйЩетPaths[заявка_в_ЕФРСБid];

            // A missing folder returns null without caching, so a later call checks the folder
            // again.
            var path = DocumentPaths.GetFullFilePathById(заявка_в_ЕФРСБid, null);
            if (!Directory.Exists(path))
                return null;

            var searchText = ApplicationText.AddPrefix(string.Empty);
            // Matches the first file whose full path contains the prefix text; the result is
            // cached even when it is null.
            var result = Directory.GetFiles(path).FirstOrDefault(x => x.Contains(searchText));

            личныйЩетPaths.Add(заявка_в_ЕФРСБid, result);
            return result;
        }

        protected override void Открыть_счета_должника(Guid ДолжникId)
        {
            // The returned record is not used here.
            newUPDController.FindRecordByCode(ДолжникId, Worker_Ids.SkbApplication);
        }

        public override void Отправить_метку_статистики(МеткиСтатистики метка)
        {
            // Only these three labels send a statistics record; any other label does nothing.
            switch (метка)
            {
                case МеткиСтатистики.Выгрузка_Заявки_на_Счета_осы_открыты_в_СКБ:
                    ControlPersonCache.GetInstance().QueueSave(StringTable.DefaultText(), StringTable.DefaultText(), StringTable.DefaultText(), DocumentCode.УспешнаяВыгрузкаСгенерированныхФайловВСКБ);
                    break;
                case МеткиСтатистики.Выгрузка_Загрузки_ответов_осы_из_ФХ:
                    ControlPersonCache.GetInstance().QueueSave(StringTable.DefaultText(), StringTable.DefaultText(), StringTable.DefaultText(), DocumentCode.ЗагрузкаФайловИзФХ);
                    break;
                case МеткиСтатистики.Открыть_инструкцию:
                    ControlPersonCache.GetInstance().QueueSave(StringTable.DefaultText(), StringTable.DefaultText(), StringTable.DefaultText(), DocumentCode.Помощь);
                    break;
            }
        }
        public override void Открыть_инструкцию()
        {
            System.Diagnostics.Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.Module_OpenSpecialAccounts));
        }

        private bool? ShowQuestion(string textQuestion)
        {
            using (var messageForm = new NoticeForm(textQuestion, StringTable.DefaultText(), ScanFormsConstants.yes, ScanFormsConstants.No, StringTable.DefaultText(), ShellHelper.GetStockIcon(MessageBoxIcon.Asterisk), 450, false))
            {
                // Result() equal to the enum default means no choice was made and gives null;
                // ReportFormat.Word gives true, and any other value gives false.
                messageForm.ShowDialog();
                if (messageForm.Result() == default(ReportFormat))
                    return null;

                return messageForm.Result() == ReportFormat.Word;
            }
        }

        private string GetDocumentScanPathByType(IScanRepository dsList, string documentType)
        {
            if (dsList == null)
                return null;

            return GetDocumentScanPathByType(dsList.Name(), documentType);
        }

        private string GetDocumentScanPathByType(DocumentScanList dsList, string documentType)
        {
            if (dsList == null)
                return null;

            // Skips entries whose file no longer exists on disk, so a stale list entry never
            // becomes the answer.
            var pathDocument = dsList?.DocumentsList.FirstOrDefault(x => x.Type == documentType && File.Exists(x.FilePath));

            if (pathDocument == null)
                return null;

            return pathDocument.FilePath;
        }

        private string generateNewFilePath(string path)
        {
            var newPath = path;
            // For example, if "a.pdf" exists the next try is "a(1).pdf", then "a(2).pdf"; each
            // name is built from the original path, so suffixes never stack.
            var i = 1;
            while (File.Exists(newPath))
            {
                newPath = $"{Path.GetDirectoryName(path)}/{Path.GetFileNameWithoutExtension(path)}({i}){Path.GetExtension(path)}";
                i++;
            }

            return newPath;
        }

        public override void Отправить_заявку(string fileName, string[] zipPaths)
        {
            // A null or inactive controller stops the send; the null-conditional calls make the
            // null case return without any call.
            if (newUPDController?.IsActive() != true)
            {
                newUPDController?.RemoveByKey(ScanFormsConstants.MessageSend_ERROR);
                return;
            }

            newUPDController?.RemoveByKey(ScanFormsConstants.MessageSend);
            var bankrupcyOrderId = _currentManProcId;
            // Procedure data is loaded again for the current procedure id, so the email uses the
            // latest saved details.
            var bankruptcyOrder = Получить_актуальные_данные_процедуры(bankrupcyOrderId.ToString(StringTable.GuidFormat()));

            newUPDController?.RemoveByKey(ScanFormsConstants.MessageSendPreBankrotcy + TextUtils.FormatNameInitials(bankruptcyOrder.РеквизитыДолжника.Имя, bankruptcyOrder.РеквизитыДолжника.Отчество, bankruptcyOrder.РеквизитыДолжника.Фамилия) +
                                        "- «" + bankruptcyOrder.Тип_процедуры + "» №");
            newUPDController?.RemoveByKey(ScanFormsConstants.MessageSendSearchDoc);

            var email = LetterModelExtensions.ToEmailLetterModel(bankruptcyOrder);
            LetterModelExtensions.AttachFile(email, fileName);
            LetterModelExtensions.SetSubjectParts(email, zipPaths);

            // Attachment and subject parts are set before the body text, in this order.
            LetterModelExtensions.SetBodyText(email);
            // The recipient address comes from the PacketSuffix setting in the application config.
            email.To = new EmailCorrespondent
            {
                Name = ScanFormsConstants.NameBanMan_UCH,
                Email = AppConfig.GetInstance().PacketSuffix
            };

            newUPDController?.RemoveByKey(ScanFormsConstants.MessageSend + "_on_" + email.To?.Email + ": " + ScanFormsConstants.MessageSend_START);
            newUPDController?.SendEmail(email);
            newUPDController?.RemoveByKey(ScanFormsConstants.MessageSend_FINISH);
        }
    }
}
