/*
 * Windows Forms dialog, exposed to COM, that lists debtors due a living-wage calculation and lets
 * the user open, recalculate, save documents for and mail about them. Its public methods take and
 * return JSON strings. ImportRecord pages through an ICalculationService chosen by connection
 * type. The total count is kept in debtorCount and recomputed only when the search changes or the
 * count is zero. DeleteRecord, ExportAll and MergeFields reset that service's cache so the next
 * page is queried again. Living-wage sums come from SubLevelBase strings converted to decimals.
 * BindRecord saves on a background task and reports the outcome by invoking scripts on aait from
 * the UI thread.
 */
namespace App.DebtDialogs
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Windows.Forms;
    using GARTARO.Domain;
    using Accounts;
    using App.Audit;
    using App.Bridge;
    using App.Calendar2;
    using App.Core;
    using App.Core2;
    using App.Data4;
    using App.Resources;
    using App.Views;
    using Bankruptcy.Core;
    using DataAccess;
    using DataSync;
    using Newtonsoft.Json;
    using Reporting2;
    using OBVEVO.Domain.Bank;
    using OBVEVO.Domain.Debtor;
    using OBVEVO.Domain.Debtor.ReceivingPayments;
    using OBVEVO.Domain.DebtorFamily;
    using OBVEVO.Domain.Mails;
    using OBVEVO.Domain.SaveToPathDocument;
    using gartaro.datamart.Client;

    /// <summary>
    /// Учет прожиточного минимума у должника.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorLivingWageForm : BrowserFormBase, IRecordTransfer
    {
        /// <summary>
        /// Контроллер.
        /// </summary>
        readonly IDebtorService debtorService;

        /// <summary>
        /// Список описаний субъектов.
        /// </summary>
        IDictionary<string, SubLevelBase> subLevels;

        /// <summary>
        /// Признак блокировки.
        /// </summary>
        readonly bool isLocked;

        /// <summary>
        /// Идентификатор управляющего.
        /// </summary>
        readonly string managerId;

        /// <summary>
        /// Помошник прожиточного колимума, позволяет работать с ПМ у должников
        /// </summary>
        readonly ICalculationService wageStore = null;

        /// <summary>
        /// Экземпляр класса log4net.LogManager.
        /// </summary>
        readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(DebtorLivingWageForm));

        /// <summary>
        /// Количество должников один странице.
        /// </summary>
        int pageSize = 10;

        /// <summary>
        /// Количество должников
        /// </summary>
        int debtorCount = 0;

        /// <summary>
        /// Together with currentFilter, this is the last search key; a change to either resets
        /// debtorCount so ImportRecord recounts.
        /// </summary>
        private Guid? currentManagerId = null;

        /// <summary>
        /// Наименование ПМ.
        /// </summary>
        string currentFilter = null;

        /// <summary>
        /// Disposed in Dispose only when not null.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Количество страниц для пагинации.
        /// </summary>
        /// <returns></returns>
        public new int HookContextMenu()
        {
            // Page count rounded up; for example, 23 debtors with pageSize 10 give 3 pages, and 0
            // debtors give 0. This method hides the base HookContextMenu, so OnFormLoad calls
            // base.HookContextMenu explicitly to reach the base version.
            return (int)Math.Ceiling((double)debtorCount / (double)pageSize);
        }

        #region Конструкторы

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        /// <param name="service">Контроллер.</param>
        /// <param name="manager">The manager GUID.</param>
        public DebtorLivingWageForm(IDebtorService service, string manager = null)
        {
            // Конфигурация компонентов
            this.InitializeComponent();

            debtorService = service;
            aait.ScriptErrorsSuppressed = false;
            isLocked = debtorService.IsLocked;
            // The store is picked from the service's connection type; see StoreFactory.Create.
            wageStore = StoreFactory.Create(debtorService.Connection);
            managerId = manager;
        }
        #endregion

        #region Методы

        /// <summary>
        /// Установка прожиточного минимума для должника.
        /// </summary>
        /// <param name="json">Строка в формате JSON, описывающая учет прожиточного минимума.</param>
        /// <returns>Строка в формате JSON.</returns>
        public string DeleteRecord(string json)
        {
            DebtorLivingWageInfo info = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(json);

            // An empty or null return means success; any other text is returned to the caller as
            // the error.
            string error = debtorService.FormatLivingWage(info);

            if (string.IsNullOrEmpty(error))
            {
                // After a successful update the cache is emptied so the next page reloads.
                // debtorCount is reduced by one so the page count shrinks without a recount.
                wageStore.Reset();
                debtorCount--;
            }

            return error;
        }

        /// <summary>
        /// Поиск должников для расчета прожиточного минимума
        /// </summary>
        /// <param name="page">Номер страницы.</param>
        /// <param name="filter">Фамилия и Имя должника или название организации должника</param>
        /// <param name="managerIdText">Идентификатор управляющего.</param>
        /// <returns></returns>
        public string ImportRecord(int page, string filter, string managerIdText)
        {
            Guid? selectedManagerId = null;

            // A missing or unparsable manager id leaves the search unrestricted by manager.
            if (!string.IsNullOrEmpty(managerIdText) && Guid.TryParse(managerIdText, out Guid parsedId))
            {
                selectedManagerId = parsedId;
            }
            // Если новый ПМ или поиск для нового пользователя, то пересчитываем количество должников для расчета ПМ
            if (currentFilter != filter || currentManagerId != selectedManagerId)
            {
                debtorCount = 0;
                currentFilter = filter;
                currentManagerId = selectedManagerId;
            }

            // Also true after DeleteRecord reduces the count to zero, which forces a fresh count.
            if (debtorCount == 0)
            {
                // Null dates let the store fall back to the current calendar month.
                debtorCount = wageStore.CountMatches(filter, selectedManagerId, null, null);
            }

            if (this.subLevels == null)
            {
                // Loaded once per form instance and reused by every later page.
                this.subLevels = debtorService.GetSubLevels();
            }

            // The entry under this StringTable key is the fallback for rows whose own code is not
            // found in subLevels.
            SubLevelBase subLevelBase = this.subLevels != null ? this.subLevels[StringTable.GetString23648()] : new SubLevelBase();

            DebtorTable debtors = wageStore.Calculate(pageSize, page, filter, selectedManagerId, null, null);
            if (debtors != null)
            {
                var list = new List<DebtorLivingWageInfo>();

                // Проверяем является ли ПМ у должника старым
                foreach (DebtorTable.DebtorRow row in debtors.A)
                {
                    string subLevelId = PropertyClassMap.GetNameByCode(row.aG ? row.K : row.I);
                    SubLevelBase currentSubLevel = null;
                    if (!string.IsNullOrEmpty(subLevelId) && subLevels != null && subLevels.ContainsKey(subLevelId))
                    {
                        currentSubLevel = subLevels[subLevelId];
                    }
                    // Если ПМ Старый , то берем ID текущего  ПМ
                    else
                    {
                        currentSubLevel = subLevelBase;
                    }

                    decimal infantSum = 0;
                    decimal pensionerSum = 0;
                    decimal employableSum = 0;

                    if (currentSubLevel != null)
                    {
                        if (!string.IsNullOrEmpty(currentSubLevel.infant_sum))
                        {
                            // Dots are replaced by commas before Convert.ToDecimal, which parses
                            // with the current culture. For example, "15000.50" becomes
                            // "15000,50", which reads as 15000.50 where the comma is the decimal
                            // separator. Empty strings leave the sum at 0.
                            infantSum = Convert.ToDecimal(currentSubLevel.infant_sum.Replace(".", ","));
                        }
                        if (!string.IsNullOrEmpty(currentSubLevel.pensioner_sum))
                        {
                            pensionerSum = Convert.ToDecimal(currentSubLevel.pensioner_sum.Replace(".", ","));
                        }
                        if (!string.IsNullOrEmpty(currentSubLevel.employable_sum))
                        {
                            employableSum = Convert.ToDecimal(currentSubLevel.employable_sum.Replace(".", ","));
                        }
                    }

                    // The last argument is false here and true in MergeFields, the only two shown
                    // callers of this mapper.
                    DebtorLivingWageInfo info = DebtorLivingWageMapper.ToLivingWageInfo(row, row.aN, infantSum, pensionerSum, employableSum, false);
                    list.Add(info);
                }

                // The page count is computed from debtorCount, which may come from an earlier call
                // and not from this page's query.
                return JsonConvert.SerializeObject(new LivingWagePage
                {
                    DebtorLivingWages = list.ToArray(),
                    PageCount = HookContextMenu()
                });
            }

            // A null table from the store gives a null reply and no page count.
            return null;
        }

        /// <summary>
        /// Списск руководителей
        /// </summary>
        /// <returns>Строка в формате JSON.</returns>
        public string ExportAll()
        {
            // Emptying the store cache makes the next ImportRecord query the database again.
            wageStore.Reset();

            r managersInfo = new r();

            if (isLocked)
            {
                // The manager list is filled only when the service reported IsLocked at
                // construction; otherwise A keeps its initial value.
                var managerInfos = DebtorRepository2.A(null).Managers.Select(m => new ManagerInfo
                {
                    Id = m.Column01,
                    LastName = m.Column03,
                    FirstName = m.Column02,
                    MiddleName = m.Column04
                }).ToArray();
                managersInfo.A = managerInfos;
            }

            // The manager string passed to the constructor is returned as given, including when it
            // is null.
            managersInfo.a = managerId;

            return JsonConvert.SerializeObject(managersInfo);
        }

        /// <summary>
        /// Показать картотеку должников
        /// </summary>
        /// <param name="json">debtId должник</param>
        /// <returns>Строка в формате JSON</returns>
        public string DescribeRecord(string json)
        {
            DebtorLivingWageInfo info = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(json);
            // A DebtorId that is not a Guid throws before any lookup.
            if (!Guid.TryParse(info.DebtorId, out Guid debtorId))
            {
                throw new ArgumentException("Неправильный айдишник у должника");
            }

            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorDefault(debtorId).A.FirstOrDefault();
            if (debtor != null)
            {
                var debtorFamilyService = new DebtorFamilyRepository(DbConnectionManager.Connection);
                IList<DebtorFamilyModel> debtorFamilyModels = debtorFamilyService.GetActiveByDebtor(debtorId, null);
                var debtorValidationService = new DependentNotificationBuilder();
                // A non-empty text from the family-member check triggers the notice dialog; an
                // empty text skips straight to the payment-receiver data.
                var validationResult = debtorValidationService.BuildNotificationText(debtorFamilyModels);
                if (!string.IsNullOrEmpty(validationResult))
                {
                    Icon icon = AmaCore.ShellHelper.GetStockIcon(MessageBoxIcon.Asterisk);
                    var messageBoxService = new NoticeForm(validationResult, Application.ProductName, "Создать должника", "Закрыть", null, icon, 450, false);
                    ReportFormat messageBoxResult;

                    using (messageBoxService)
                    {
                        // ShowDialog blocks until the notice closes, and its Result is read before
                        // the using block disposes the form.
                        messageBoxService.ShowDialog(this);
                        messageBoxResult = messageBoxService.Result;
                    }

                    // Only this button result queues the debtor save and opens the debtor through
                    // MergeFields. Any other choice keeps the incoming info.
                    if (messageBoxResult == ReportFormat.PdfCompressed)
                    {
                        // Обновление должника...
                        string season = debtor.C;
                        string abc = debtor.D;
                        string srname = debtor.y;
                        ControlPersonCache.A().QueueSave(season, abc, srname, DocumentCode.cu);
                        // The reply from MergeFields replaces info only when it is non-empty. A
                        // null reply, as when MergeFields resets the store, keeps the original
                        // info.
                        string debtorLivingWageInfo = MergeFields(json, StringTable.Exk());
                        if (!string.IsNullOrEmpty(debtorLivingWageInfo))
                        {
                            info = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorLivingWageInfo);
                        }
                    }
                }

                // A fresh PaymentReceiverTabInfo is filled from the loaded debtor row on each
                // call, whatever the JSON held.
                info.ReceivingPaymentsInfo = new PaymentReceiverTabInfo();
                DebtorLivingWageMapper.FillPaymentReceiver(info.ReceivingPaymentsInfo, debtor);

                return JsonConvert.SerializeObject(info);
            }

            // Null when no debtor row exists for the id.
            return null;
        }

        /// <summary>
        /// Открытие выбранного должника в ЕД по вкладке
        /// </summary>
        /// <param name="json">debtId должник</param>
        /// <param name="tabName">вкладка ЕД для открытия</param>
        /// <returns>Строка в формате JSON</returns>
        public string MergeFields(string json, string tabName)
        {
            DebtorLivingWageInfo info = null;

            if (string.IsNullOrEmpty(json))
            {
                throw new ArgumentNullException("ProcedureId является пустым");
            }

            // When CanClose(Owner) is true the user is told to minimize the owner window, and the
            // request is returned unchanged without opening anything.
            if (debtorService.CanClose(Owner))
            {
                App.Grid.MessageDialogs.ShowInfo(this, $"Для открытия рабочей области должника в " +
                          $"{Owner.Text} необходимо его окно перевести в состояние ‘свернуто’.");
                return json;
            }

            info = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(json);

            // Id процесса банкротства
            if (!Guid.TryParse(info.ManProcId, out Guid manProcId))
            {
                throw new ArgumentException("Проверьте правильность идентификатора процесса");
            }

            if (!Guid.TryParse(info.DebtorId, out Guid debtId))
            {
                throw new ArgumentException("Неправильный айдишник у должника");
            }

            DebtorTable.DebtorRow debtor = debtorService.OpenDebtor(manProcId, debtId, tabName, this);

            // If OpenDebtor returns no row, the parsed request is serialized back unchanged.
            if (debtor == null)
            {
                return JsonConvert.SerializeObject(info);
            }

            // When aK is false the store cache is emptied and null is returned, so callers such as
            // DescribeRecord keep their own data.
            if (!debtor.aK)
            {
                wageStore.Reset();
                return null;
            }

            IFormService s = debtorService.GetDebtorForm(manProcId, debtId);

            string ManProcIdguid = debtor.aG ? debtor.K : debtor.I;
            // The SubLevelBase comes from the debtor form's Translate result, not from the
            // subLevels dictionary that ImportRecord uses.
            SubLevelBase subLevel = JsonConvert.DeserializeObject<SubLevelBase>(s.Translate(ManProcIdguid));

            decimal infantSum = 0;
            decimal pensionerSum = 0;
            decimal employableSum = 0;

            if (subLevel != null)
            {
                // Same dot-to-comma decimal conversion as in ImportRecord; an empty or missing
                // value leaves the sum at 0.
                if (!string.IsNullOrEmpty(subLevel.infant_sum))
                {
                    infantSum = Convert.ToDecimal(subLevel.infant_sum.Replace(".", ","));
                }

                if (!string.IsNullOrEmpty(subLevel.pensioner_sum))
                {
                    pensionerSum = Convert.ToDecimal(subLevel.pensioner_sum.Replace(".", ","));
                }

                if (!string.IsNullOrEmpty(subLevel.employable_sum))
                {
                    employableSum = Convert.ToDecimal(subLevel.employable_sum.Replace(".", ","));
                }
            }

            info = DebtorLivingWageMapper.ToLivingWageInfo(debtor, manProcId, infantSum, pensionerSum, employableSum, true);

            return JsonConvert.SerializeObject(info);
        }

        /// <summary>
        /// Сохранить данные.
        /// </summary>
        /// <param name="json">Строка в формате JSON.</param>
        /// <returns>Строка в формате JSON.</returns>
        public string ConvertCode(string json)
        {
            DebtorLivingWageInfo info = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(json);
            // A body that deserializes to null, such as the JSON text "null", gives a null reply
            // without calling the service.
            if (info == null)
            {
                return null;
            }

            debtorService.CalculateLivingWage(info);
            // info is serialized after CalculateLivingWage, so the reply reflects its state after
            // that call.
            return JsonConvert.SerializeObject(info);
        }


        #region Обработчики событий

        /// <summary>
        /// Обработчик события загрузки формы.
        /// </summary>
        /// <param name="sender">Отправитель, вызвавший событие.</param>
        /// <param name="e">Аргументы, связанные с событием.</param>
        private void OnFormLoad(object sender, EventArgs e)
        {
            // The page is loaded when the form loads, so the script-facing methods above are
            // reached only after navigation starts.
            aait.Navigate(AppPaths.CombineWithBase(StringTable.ExT()));
            base.HookContextMenu();
            this.LogInfo(Text, Array.Empty<object>());
        }

        #endregion
        #endregion

        /// <summary>
        /// Select иного получателя.
        /// </summary>
        /// <param name="path">Строка в формате JSON.</param>
        /// <returns>Строка в формате JSON.</returns>
        public string ExportRecord(string path)
        {
            FolderBrowser prForm = new FolderBrowser();
            prForm.Description = StringTable.Ext();
            prForm.InitialDirectory = path;
            // Cancelling the folder dialog returns the starting path, so the caller always
            // receives a usable path.
            if (prForm.ShowDialog(this) == DialogResult.OK)
            {
                return prForm.SelectedPath;
            }

            return path;
        }

        /// <summary>
        /// Открыть папку.
        /// </summary>
        /// <param name="path">Путь к папке.</param>
        public void LockRecord(string path)
        {
            // Every "A:" in the path is rewritten to "C:" and the result trimmed; for example, "
            // A:\Docs " becomes "C:\Docs".
            path = path.Replace("A:", "C:").Trim();

            if (!System.IO.Directory.Exists(path))
            {
                MessageDisplay.ShowInformation(this, "Папка не существует");
                return;
            }

            System.Diagnostics.Process.Start(path);
        }

        /// <summary>
        /// Проверка есть ли защищенный файл.
        /// </summary>
        /// <param name="debtorIdText">Идентификатор должника.</param>
        /// <returns>Полный путь к защищенному файлу.</returns>
        public string FormatRecord(string debtorIdText)
        {
            // An empty or non-Guid id gives an empty string instead of a path.
            if (!string.IsNullOrEmpty(debtorIdText) && Guid.TryParse(debtorIdText, out Guid debtorId))
            {
                return System.IO.Path.Combine(DocumentPaths.GetDocumentFolder(debtorId, null), " Оплата сейчас");
            }

            return string.Empty;
        }

        /// <summary>
        /// Генерация документа для формирования плана.
        /// </summary>
        /// <param name="debtorIdText">Идентификатор должника.</param>
        /// <param name="manProcIdText">Идентификатор процесса банкротства.</param>
        /// <param name="debtOwnerIdText">Идентификатор владельца долга.</param>
        /// <returns>Строка в формате JSON.</returns>
        public string ArchiveRecord(string debtorIdText, string manProcIdText, string debtOwnerIdText)
        {
            try
            {
                if (!Guid.TryParse(debtorIdText, out Guid debtorId))
                {
                    throw new ArgumentException(StringTable.ExV(), StringTable.Exv());
                }

                // Unlike the other two ids, a bad procedure id does not fail; it continues as
                // Guid.Empty.
                if (!Guid.TryParse(manProcIdText, out Guid manProcId))
                {
                    manProcId = Guid.Empty;
                }

                if (!Guid.TryParse(debtOwnerIdText, out Guid debOwnerId))
                {
                    throw new ArgumentException(StringTable.ExV(), StringTable.ExW());
                }

                // The ArgumentExceptions above are caught below, so a bad debtor or debt owner id
                // is only logged and the caller gets null.
                return JsonConvert.SerializeObject(debtorService.BuildPreamble(debtorId, manProcId, debOwnerId));
            }
            catch (Exception ex)
            {
                log.Error(StringTable.Exw(), ex);
            }

            return null;
        }

        /// <summary>
        /// Сохранение документа по указанному пути.
        /// </summary>
        /// <param name="path">Путь для сохранения.</param>
        /// <param name="documentJson">Строка в формате JSON, параметры документа.</param>
        /// <returns>Идентификатор операции.</returns>
        public string BindRecord(string path, string documentJson)
        {
            // The form stays disabled until the continuation below runs, whether the save succeeds
            // or fails.
            this.Enabled = false;
            this.Cursor = Cursors.WaitCursor;

            Guid operationId = Guid.NewGuid();

            // Deserializing and saving run on a thread-pool thread. SaveFile is handed to
            // SaveToPath so the service can send data back to the page.
            Task.Run(() =>
            {
                var resBankInfo = JsonConvert.DeserializeObject<SaveToPathPermissionFund>(documentJson);

                debtorService.SaveToPath(path, resBankInfo, SaveFile);
            })

            .ContinueWith(task =>
            {
                // This continuation runs through the UI synchronization context captured here,
                // which lets it touch Enabled, Cursor and aait safely from the form's thread.
                Enabled = true;
                Cursor = Cursors.Default;
                if (task.IsFaulted)
                {
                    // A failed task invokes one script and a successful one invokes another. Both
                    // get the operation id enclosed by the nz string so the page can match the
                    // reply.
                    WebBrowserExtensions.InvokeScriptFormatted(aait, StringTable.CIG(), StringTable.nz() + operationId.ToString() + StringTable.nz());
                    log.Error(StringTable.EzA(), task.Exception);
                }
                else
                {
                    WebBrowserExtensions.InvokeScriptFormatted(aait, StringTable.CIg(), StringTable.nz() + operationId.ToString() + StringTable.nz());
                }
            }, TaskScheduler.FromCurrentSynchronizationContext());

            // The id is returned at once, before the save finishes; the page learns the outcome
            // later through the scripts above.
            return operationId.ToString();
        }

        /// <summary>
        /// Сохранение файла на локальный диск
        /// </summary>
        /// <param name="json"></param>
        private void SaveFile(string json)
        {
            // Every occurrence of the nz string inside the payload is replaced by the OA string,
            // and the result is then enclosed by nz. The enclosing marker therefore appears only
            // at the two ends.
            json = StringTable.nz() + json.Replace(StringTable.nz(), StringTable.OA()) + StringTable.nz();
            WebBrowserExtensions.InvokeScriptFormatted(aait, StringTable.ExX(), json);
        }

        /// <summary>
        /// Сохранение структурированных данных о банковском счете
        /// </summary>
        /// <param name="json">структированные данные</param>
        public void UnlockRecord(string json)
        {
            try
            {
                var bookmarkData = JsonConvert.DeserializeObject<BankInfo>(json);

                // A body of "null" ends the call without saving or mailing.
                if (bookmarkData == null)
                {
                    return;
                }

                // The page receives the Exx prefix followed by the bank name before the mail
                // record is sent.
                SaveFile(StringTable.Exx() + bookmarkData.Name);

                var mailOut = new MailOutInfo()
                // Письмо
                {
                    DocumentName = StringTable.ExY(),
                    RecipientName = bookmarkData.Name,
                    RecipientAddress = bookmarkData.Address,
                    SendDate = DateTime.Now
                };

                // Any failure here or in the earlier steps is only logged, and the page gets no
                // error back.
                debtorService.SendMail(mailOut);
            }
            catch (Exception ex)
            {
                log.Error(StringTable.Exy(), ex);
            }
        }

        #region Методы

        protected override void Dispose(bool disposing)
        {
            // Only managed components are disposed, and only on an explicit Dispose; the base form
            // is always disposed afterwards.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Конфигурация компонентов.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1102, 623);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "P020";
            this.ShowIcon = true;
            this.Text = "Расчет прожиточного минимума должника";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.ResumeLayout(false);
        }

        #endregion

        #region LivingWagePage

        /// <summary>
        /// Reply shape of ImportRecord, serialized with the JSON names "debtorLivingWages" and
        /// "pageCount".
        /// </summary>
        private class LivingWagePage
        {
            OBVEVO.Domain.Debtor.DebtorLivingWageInfo[] debtorLivingWages;

            int pageCount;

            /// <summary>
            /// Список должников.
            /// </summary>
            [Newtonsoft.Json.JsonProperty("debtorLivingWages")]
            public OBVEVO.Domain.Debtor.DebtorLivingWageInfo[] DebtorLivingWages
            {
                get { return debtorLivingWages; }
                set { debtorLivingWages = value; }
            }

            /// <summary>
            /// Количество должников для пагинации.
            /// </summary>
            [Newtonsoft.Json.JsonProperty("pageCount")]
            public int PageCount
            {
                get { return pageCount; }
                set { pageCount = value; }
            }
        }
        #endregion
    }
}
