/*
 * Hosts an HTML page in a WebBrowser and serves as its script object, so the page's script calls
 * the public methods of this control and gets the debtor's bank accounts back as JSON strings.
 * Render must run first: it stores the connection, DAO, procedure and debtor ids and the bridge,
 * then loads the page. GetViewContent loads the account and bank-contact data sets, resolves the
 * procedure type once, and serializes the tab's view model. Add, edit, delete, block, import and
 * assign go through helper objects built with this control as their context, and each then
 * rebuilds its answer from the current DebtorAccountDS. Context menus open at coordinates the page
 * supplies, adjusted to screen space, and their Closed handlers tell the page to reset its menu
 * state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.Debtor.DAO;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.Data.CS.ImportBankAccount;
using GARTARO.Data.CS.ImportBankAccount.Forms;
using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;
using GARTARO.Data.CS.ImportBankAccount.Validation;
using AccountActions;
using App.DataExchange;
using App.DebtorContacts;
using App.Procedures;
using DataAccess;
using DebtorAccounts;
using DebtorAccountsData;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors;
using static OBVEVO.Data.DBCommon;

namespace OBVEVO.Data.CS
{
    /// <summary>
    /// ComVisible(true) is required for WebBrowser.ObjectForScripting, because the page's script
    /// reaches this object as window.external through COM, and only its public members are callable
    /// from there.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class UCDebtorAccountsTab : UserControl, IExternalDebtorAccountsTab, IDebtorAccountsTabContext
    {
        #region Статические поля

        /// <summary>
        /// One logger shared by all instances; each caught failure in this control is logged here
        /// before any warning is shown to the user.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(UCDebtorAccountsTab));
        #endregion

        #region Поля

        /// <summary>
        /// The six helpers below are created once in the constructor and each receives this control
        /// as its context, so they read and change the same data sets and ids that this control
        /// holds.
        /// </summary>
        private DebtorAccountDescriber requisitesDescriber;
        private DebtorAccountPurposeEditor accountPurposeEditor;
        /// <summary>
        /// Besides its own commands, this helper fills printDocMenu once a procedure type is known,
        /// and raises PreviewOpenBankRequest, which this control relays to its own subscribers.
        /// </summary>
        private DebtorAccountMenu editDebtorAccountCommand;
        private AccountBlockHandler blockDebtorAccountCommand;
        private AccountDeleteHandler deleteDebtorAccountCommand;
        /// <summary>
        /// The same presenter opens both the create dialog (AddNewDebtorAccount) and the edit
        /// dialog (EditDebtorAccount).
        /// </summary>
        private DebtorAccountDialogPresenter addDebtorAccountCommand;

        /// <summary>
        /// Owns the three context menus created in InitializeComponent; disposing it in Dispose
        /// disposes them.
        /// </summary>
        private IContainer components;
        private WebBrowser webBrowser;
        private ContextMenuStrip printDocMenu;
        private ContextMenuStrip assignMenu;
        private ToolStripMenuItem primaryToolStripMenuItem;
        private ToolStripMenuItem mortgageToolStripMenuItem;
        private ToolStripMenuItem makingsToolStripMenuItem;
        private ContextMenuStrip copyRequisitesMenu;
        private ToolStripMenuItem copyAllAccountsToolStripMenuItem;
        private ToolStripMenuItem copySelectedAccountsToolStripMenuItem;

        #endregion

        #region Свойства

        /// <summary>
        /// Соединение с информационной базой.
        /// </summary>
        public System.Data.IDbConnection Conn { get; private set; }

        /// <summary>
        /// DAO для вкладки счетов должника на форме свойств должника.
        /// </summary>
        public IDebtorAccountsTabDAO DAO { get; private set; }

        /// <summary>
        /// Идентификатор текущей процедуры банкротства.
        /// </summary>
        public System.Guid ManprocId { get; private set; }

        /// <summary>
        /// Идентификатор должника.
        /// </summary>
        public System.Guid DebtorId { get; private set; }

        /// <summary>
        /// Идентификатор типа текущей процедуры банкротства.
        /// </summary>
        public System.Guid ProcedureType { get; private set; }

        /// <summary>
        /// Флаг, указывающий на то, является ли должник физическим лицом. 
        /// </summary>
        public bool IsProcedurePhysical { get; private set; }

        /// <summary>
        /// "Лайтовая" информационная база.
        /// </summary>
        public bool IsLite { get; private set; }

        /// <summary>
        /// Мост для вызова функциональности на вкладке счетов должника.
        /// </summary>
        public IDebtorAccountsTabBridge TabBridge { get; private set; }

        /// <summary>
        /// Набор данных, с данными о счетах должника.
        /// </summary>
        public DeptorAccountDS DebtorAccountDS { get; set; }

        /// <summary>
        /// Набор данных, с данными контрагентов банков, связанных со счетами должника.
        /// </summary>
        public ContactDS BankContactDS { get; set; }

        /// <summary>
        /// Событие происходит для отображения предварительного окна с возможностью скачивания списка банков.
        /// </summary>
        public event Action PreviewOpenBankRequest;

        #endregion

        #region Конструкторы

        /// <summary>
        /// Создание экземпляра UCDebtorAccountsTab.
        /// </summary>
        public UCDebtorAccountsTab()
        {
            // Creates the browser and the menus first, so every field used by the handlers and
            // public methods exists before any helper is built or any page call arrives.
            InitializeComponent();

            requisitesDescriber = new DebtorAccountDescriber(this);
            accountPurposeEditor = new DebtorAccountPurposeEditor(this);
            editDebtorAccountCommand = new DebtorAccountMenu(this);
            // This subscription is removed again in Dispose.
            editDebtorAccountCommand.PreviewOpenBankRequest += HandlePreviewOpenBankRequest;
            blockDebtorAccountCommand = new AccountBlockHandler(this);
            deleteDebtorAccountCommand = new AccountDeleteHandler(this);
            addDebtorAccountCommand = new DebtorAccountDialogPresenter(this);
        }

        #endregion

        #region Открытые методы

        /// <summary>
        /// Открывает вкладку на форме свойств должника.
        /// </summary>
        /// <param name="conn">Соединение с информационной базой.</param>
        /// <param name="manprocId">Идентификатор текущей процедуры банкротства.</param>
        /// <param name="debtorId">Идентификатор должника.</param>
        /// <param name="isLite">"Лайтовая" информационная база.</param>
        /// <param name="bridge"> Мост для вызова методов c вкладки на форме свойств должника.</param>
        public void Render(System.Data.IDbConnection conn, System.Guid manprocId, System.Guid debtorId, bool isLite, IDebtorAccountsTabBridge bridge)
        {
            // All context values are set before Navigate starts the asynchronous page load,
            // because any call the page makes back into this control reads them. ProcedureType is
            // not set here; it stays Guid.Empty until PrepareDebtorAccountDate resolves it.
            Conn = conn;
            DAO = new DebtorAccountsTabDao(conn);
            ManprocId = manprocId;
            DebtorId = debtorId;
            IsLite = isLite;
            TabBridge = bridge;

            // Makes the public members of this control callable from the page's script.
            webBrowser.ObjectForScripting = this;
            // Navigation is asynchronous; webBrowser_Navigated fires once the page has loaded and
            // a Document exists.
            webBrowser.Navigate(PathHelper.GetPath("debtorAccountsTab.index.html"));
        }

        /// <summary>
        /// Возвращает содержимое представления вкладки счетов должника.
        /// </summary>
        /// <returns>Строка с содержимым представления вкладки.</returns>
        public string GetViewContent()
        {
            // Each call reloads both data sets from the database before serializing, so the page
            // always gets the current state rather than data cached from an earlier call.
            PrepareDebtorAccountDate();
            return GetViewContentInternal();
        }

        #endregion

        #region Закрытые методы

        /// <summary>
        /// Each navigation yields a new HtmlDocument, so the context-menu handler must be attached
        /// again every time.
        /// </summary>
        private void webBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        protected void SetContextMenuItemForInputElement()
        {
            if (webBrowser.Document != null)
            {
                // Removing before adding keeps a single subscription even when Navigated fires
                // again for the same document.
                webBrowser.Document.ContextMenuShowing -= Document_ContextMenuShowing;
                webBrowser.Document.ContextMenuShowing += Document_ContextMenuShowing;
            }
        }

        private static void Document_ContextMenuShowing(object sender, HtmlElementEventArgs e)
        {
            HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(e.ClientMousePosition);
            // Setting ReturnValue to false suppresses the browser's own context menu, so it opens
            // only over elements the helper accepts for the element under the mouse.
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element);
        }

        private string GetViewContentInternal()
        {
            // A view model is always returned: on any failure the buttons are turned off and the
            // account list is empty, so the page still receives valid JSON.
            var viewModel = new DebtorAccountsView();
            try
            {
                viewModel.DebtorAccounts = GetDebtorAccountViewModels(DebtorAccountDS);
                viewModel.IsShowDebtorCardsButton = IsNecessaryToShowDebtorCardsButton(ProcedureType);
                viewModel.IsShowPrintDocumentButton = IsNecessaryToShowPrintDocButton(ProcedureType);
                // Import is disabled for a lite information base.
                viewModel.IsImportButtonEnabled = !IsLite;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при загрузке информации для вкладки счетов должника.", ex);
                Alert.Warning(ParentForm, "Ошибка при загрузке информации для вкладки счетов должника.\r\n\r\nПопробуйте переоткрыть форму свойств должника.");
                viewModel.IsShowDebtorCardsButton = false;
                viewModel.IsShowPrintDocumentButton = false;
                viewModel.IsImportButtonEnabled = false;
                viewModel.DebtorAccounts = new List<DebtorAccountsView.DebtorAccountSummary>();
            }

            return JsonConvert.SerializeObject(viewModel);
        }

        /// <summary>
        /// For each account row whose account_contact_id has no matching row in
        /// BankContactDS.Contact, loads that bank contact by id; contacts already present are
        /// skipped, so after an add or edit only the new bank's contact is fetched. Failures are
        /// gathered and reported in one warning instead of one warning per row.
        /// </summary>
        private void FillBankContactDSFromDebtorAccounts()
        {
            bool isError = false;
            foreach (var debtorAccountRow in DebtorAccountDS.DeptorAccount)
            {
                var bankContactRow = BankContactDS.Contact.FirstOrDefault(contactRow => contactRow.contact_id == debtorAccountRow.account_contact_id);
                if (bankContactRow == null)
                {
                    try
                    {
                        DAO.FillDebtorAccountBanksByContactId(debtorAccountRow.account_contact_id, BankContactDS);
                    }
                    catch (Exception ex)
                    {
                        isError = true;
                        log.Error("Произошла ошибка при загрузке контрагента банка, на вкладку счетов должника, после внесения изменений в данные о счёте. "
                            + string.Format("(account_contact_id={0})", debtorAccountRow.account_contact_id), ex);
                    }
                }
            }
            if (isError)
            {
                Alert.Warning(ParentForm, "Произошла ошибка при загрузке контрагента банка, на вкладку счетов должника, после внесения изменений в данные о счёте." +
                "Попробуйте перезапустить форму свойств должника.");
            }
        }

        /// <summary>
        /// Three independent loads, each with its own try/catch, so a failure in one does not stop
        /// the rest.
        /// </summary>
        private void PrepareDebtorAccountDate()
        {
            try
            {
                DebtorAccountDS = DeptorAccountBO.GetByDeptorId(DebtorId, null);
            }
            catch (Exception ex)
            {
                // Swapping in an empty data set keeps DebtorAccountDS non-null, so
                // GetDebtorAccountViewModels and the other methods can still iterate it after a
                // failed load.
                DebtorAccountDS = new DeptorAccountDS();
                log.Error("Произошла ошибка при загрузке счетов должника, на вкладку счетов должника.", ex);
                Alert.Warning(ParentForm, "Произошла ошибка при загрузке счетов должника, на вкладку счетов должника.\r\nПопробуйте перезапустить форму свойств должника.");
            }

            // Recreated on each call, so contacts from an earlier load are dropped; if the fill
            // fails the set stays empty.
            BankContactDS = new ContactDS();
            try
            {
                DAO.FillDebtorAccountBanks(DebtorId, BankContactDS);
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при загрузке контрагентов банков, связанных со счетами должника.", ex);
                Alert.Warning(ParentForm, "Произошла ошибка при загрузке контрагентов банков, связанных со счетами должника.\r\nПопробуйте перезапустить форму свойств должника.");
            }

            // The type is looked up only while it is still Guid.Empty: on the first successful
            // call the lookup, IsProcedurePhysical and the print menu are all set up, and later
            // calls skip this block. If the lookup throws, the type stays empty and is tried again
            // on the next call.
            if (ProcedureType == System.Guid.Empty)
            {
                try
                {
                    ProcedureType = DAO.GetProcedureType(ManprocId);
                }
                catch (Exception ex)
                {
                    log.Error("Произошла ошибка при определении типа текущей процедуры банкротства, во время загрузки вкладки счетов должника.", ex);
                    Alert.Warning(ParentForm, "Произошла ошибка при определении типа текущей процедуры банкротства, во время загрузки вкладки счетов должника.\r\nПопробуйте перезапустить форму свойств должника.");
                }

                // Computed only here, so IsProcedurePhysical keeps its default false until the
                // type has been resolved.
                IsProcedurePhysical = IsProcedurePhysicalInternal(ProcedureType);

                // The print menu is built at most once, only when it is still empty and a type is
                // known, so repeated loads do not add duplicate items.
                if (printDocMenu.Items.Count == 0 && ProcedureType != System.Guid.Empty)
                {
                    editDebtorAccountCommand.BuildContextMenu(printDocMenu, ProcedureType);
                }
            }
        }

        private List<DebtorAccountsView.DebtorAccountSummary> GetDebtorAccountViewModels(DeptorAccountDS debtorAccountsDataSet)
        {
            List<DebtorAccountsView.DebtorAccountSummary> resultList = new List<DebtorAccountsView.DebtorAccountSummary>();
            foreach (var debtorAccountRow in debtorAccountsDataSet.DeptorAccount)
            {
                DebtorAccountsView.DebtorAccountSummary viewModel = GetDebtorAccountViewModel(debtorAccountRow);
                resultList.Add(viewModel);
            }
            return resultList;
        }

        /// <summary>
        /// ToString("B") gives the braced GUID form, which Guid.TryParse in EditDebtorAccount and
        /// ShowAssignMenu accepts when the page sends the id back.
        /// </summary>
        private DebtorAccountsView.DebtorAccountSummary GetDebtorAccountViewModel(DeptorAccountDS.DeptorAccountRow debtorAccountRow)
        {
            DebtorAccountsView.DebtorAccountSummary resultViewModel = new DebtorAccountsView.DebtorAccountSummary()
            {
                DebtorAccountId = debtorAccountRow.deptor_account_id.ToString("B"),
                BankName = debtorAccountRow.bank_fullname,
                BankAccount = debtorAccountRow.account
            };
            resultViewModel.SetAccountPurpose(debtorAccountRow.account_type);
            resultViewModel.SetAccountStatus(debtorAccountRow.is_close, debtorAccountRow.is_blocked);
            return resultViewModel;
        }

        /// <summary>
        /// Определяет, нужно ли отображать кнопку "Карточки счетов" внизу вкладки, 
        /// в зависимости от типа текущей процедуры банкротства.
        /// </summary>
        /// <param name="ProcedureType">Идентификатор типа текущей процедуры банкротства.</param>
        /// <returns>Значение, указывающее, нужно ли отображать кнопку "Карточки счетов".</returns>
        private bool IsNecessaryToShowDebtorCardsButton(System.Guid ProcedureType)
            => ProcedureType == GetGuid(ManagerProcedureType.CompetitiveProceedingsNew) ||
               ProcedureType == GetGuid(ManagerProcedureType.PropertyRealization);

        /// <summary>
        /// The print button is shown for every procedure type except ObservationNew.
        /// </summary>
        private bool IsNecessaryToShowPrintDocButton(System.Guid ProcedureType) => 
            !(ProcedureType == GetGuid(ManagerProcedureType.ObservationNew));

        /// <summary>
        /// True for three procedure types: PropertyRealization, DebtRestructuring and
        /// DeceasedDebtor.
        /// </summary>
        private bool IsProcedurePhysicalInternal(System.Guid ProcedureType)
            => ProcedureType == GetGuid(ManagerProcedureType.PropertyRealization) ||
               ProcedureType == GetGuid(ManagerProcedureType.DebtRestructuring) ||
               ProcedureType == GetGuid(ManagerProcedureType.DeceasedDebtor);

        /// <summary>
        /// Открывает форму создания нового счёта должника и возвращает данные для добавлени нового счёта в таблицу счетов.
        /// </summary>
        /// <returns>Строка, содержащая JSON-объект с новыми данными.</returns>
        public string AddNewDebtorAccount()
        {
            // When the dialog yields no id, nothing is refreshed and the page receives null
            // instead of JSON.
            Guid? addedDebtorAccountId = addDebtorAccountCommand.ShowCreateDialog();
            if (addedDebtorAccountId != null)
            {
                // The new account may point to a bank whose contact was not loaded yet, so missing
                // contacts are fetched before the list is rebuilt.
                FillBankContactDSFromDebtorAccounts();

                return JsonConvert.SerializeObject(new DebtorAccountsResponse()
                {
                    NewDebtorAccountId = addedDebtorAccountId.Value.ToString("B"),
                    DebtorAccounts = GetDebtorAccountViewModels(DebtorAccountDS)
                });
            }
            return null;
        }

        /// <summary>
        /// Открывает форму редактирования счёта должника и возвращает данные для отображения изменений данных о счёте в таблице счетов.
        /// </summary>
        /// <param name="strDebtorAccountId">Идентификатор счёта должника для редактирования.</param>
        /// <returns>Строка, содержащая JSON-объект с новыми данными</returns>
        public string EditDebtorAccount(string strDebtorAccountId)
        {
            Guid debtorAccountId;
            if (!Guid.TryParse(strDebtorAccountId, out debtorAccountId))
            {
                log.Error("Произошла ошибка при преобразовании идентификатора счёта должника " +
                    $"\"{strDebtorAccountId}\" к типу GUID, на форме свойств должника, на вкладке Счета " +
                    $"(ИД Процедуры: \"{ManprocId}\").");
                Alert.Warning(ParentForm,
                     "Произошла ошибка при преобразовании идентификатора счёта должника " +
                     $"\"{strDebtorAccountId}\" к типу GUID.");
                return null;
            }

            // Unlike AddNewDebtorAccount, contacts and the list are refreshed even when the dialog
            // returns no id, so the page always gets the current table; NewDebtorAccountId is
            // filled only when an id came back.
            Guid? editedDebtorAccountId = addDebtorAccountCommand.ShowEditDialog(debtorAccountId);
            FillBankContactDSFromDebtorAccounts();
            var returnValue =  new DebtorAccountsResponse()
            {
                DebtorAccounts = GetDebtorAccountViewModels(DebtorAccountDS)
            };
            if (editedDebtorAccountId != null)
            {
                returnValue.NewDebtorAccountId = editedDebtorAccountId.Value.ToString("B");
            }
            return JsonConvert.SerializeObject(returnValue);
        }

        /// <summary>
        /// Удаляет выбранные счета должника.
        /// </summary>
        /// <param name="jsonDebtorAccountIdArray">Список идентификаторов выбранных счетов должника в виде JSON.</param>
        /// <returns>Строка, содержащая JSON-объект с новыми данными</returns>
        public string DeleteDebtorAccount(string jsonDebtorAccountIdArray)
        {
            List<Guid> debtorAccountIds = null;
            try
            {
                // Malformed JSON becomes an empty list, which is still passed to the command; the
                // refreshed list is returned only when the command reports true, otherwise the
                // page receives null.
                debtorAccountIds = JsonConvert.DeserializeObject<List<Guid>>(jsonDebtorAccountIdArray);
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при десериализации списка идентификаторов счетов должника, для удаления счетов.", ex);
                debtorAccountIds = new List<Guid>();
            }

            if (deleteDebtorAccountCommand.Execute(debtorAccountIds))
            {
                return JsonConvert.SerializeObject(GetDebtorAccountViewModels(DebtorAccountDS));
            }
            return null;
        }

        /// <summary>
        /// Блокирует выбранные счета должника.
        /// </summary>
        /// <param name="jsonDebtorAccountIdArray">Список идентификаторов выбранных счетов должника в виде JSON.</param>
        /// <returns>Строка, содержащая JSON-объект с новыми данными</returns>
        public string BlockDebtorAccount(string jsonDebtorAccountIdArray)
        {
            List<Guid> debtorAccountIds = null;
            try
            {
                // Same handling as DeleteDebtorAccount: bad JSON turns into an empty list, and
                // only a true result from the block handler makes the method return the rebuilt
                // list.
                debtorAccountIds = JsonConvert.DeserializeObject<List<Guid>>(jsonDebtorAccountIdArray);
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при десериализации списка выбранных счетов должника для блокировки.", ex);
                debtorAccountIds = new List<Guid>();
            }

            if (blockDebtorAccountCommand.BlockAccounts(debtorAccountIds))
            {
                return JsonConvert.SerializeObject(GetDebtorAccountViewModels(DebtorAccountDS));
            }
            return null;
        }

        /// <summary>
        /// Открывает форму просмотра сведений о счёте должника.
        /// </summary>
        public void ShowDebtorBankCards()
        {
            // Passes ProcedureType as it stands, which is Guid.Empty if the type was never
            // resolved.
            TabBridge.ShowDebtorBankCardsForm(ManprocId, DebtorId, ProcedureType, ParentForm);
        }

        /// <summary>
        /// Открывает форму импорта выписок по счетам должника.
        /// </summary>
        public string ImportDebtorAccounts()
        {
            // Import runs only after the form closes with OK; every other path, including an empty
            // import, rejected invalid data or a cancelled dialog, returns null and leaves the
            // data set as it was.
            ImportAccountForm importAccountsForm = new ImportAccountForm();
            if (importAccountsForm.ShowDialog(ParentForm) == System.Windows.Forms.DialogResult.OK)
            {
                var importer = new ImportAccountsFromBufferExcel();
                ImportedDebtorAccount[] importedAccounts = importer.ImportFromBuffer().ToArray();
                if (importedAccounts.Any())
                {
                    // Statistics are sent only when at least one account was read from the buffer.
                    DMStatisticSender.Instance.SendStatistic(Conn, DebtorId, DMStatisticSections.ImportAccount, null);

                    var recoginition = new BankRecognition(Settings.Instance.RbnkLink);
                    recoginition.RecognizeAndFillBanks(importedAccounts);

                    // Groups the imported accounts by validation status, checked against the
                    // accounts already in DebtorAccountDS.
                    var groupedByValidationAccounts = new DebtorAccountSortedByValidationCollection(
                        DebtorAccountDS, importedAccounts);

                    bool accepted = !groupedByValidationAccounts.HasInvalidData;
                    if (!accepted)
                    {
                        // When some accounts have status AccountAddedEarly, the richer form
                        // overload is used, and it needs the license token, support date, account
                        // bridge and current user id from TabBridge; otherwise the short overload
                        // gets only the owner form. Either form's result decides whether the
                        // import goes on.
                        if (groupedByValidationAccounts[ValidationStatus.AccountAddedEarly].Any())
                        {
                            IDebtorAccountBridge debtorAccountBridge = TabBridge.GetDebtorAccountBridge();
                            string licenseToken = TabBridge.GetLicenseToken();
                            DateTime maxSupportDate = TabBridge.GetMaxSupportDate();
                            Guid currentUserId = TabBridge.GetCurrentAmaUserId();
                            accepted = DebtorAccountValidationHelper.ShowInvalidAccountDataForm(groupedByValidationAccounts, licenseToken, maxSupportDate, debtorAccountBridge, DebtorAccountDS, ManprocId, DebtorId, currentUserId, ParentForm);
                        }
                        else
                        {
                            accepted = DebtorAccountValidationHelper.ShowInvalidAccountDataForm(groupedByValidationAccounts, ParentForm);
                        }
                    }

                    if(accepted)
                    {
                        // Both preparation steps must run before UpdateStatuses, and all three
                        // before the Valid group is read on the next lines.
                        DebtorAccountValidationHelper.PrepareLiquidatedBankStatuses(groupedByValidationAccounts);

                        // Заменяет ошибочные статусы на не найдены.
                        DebtorAccountValidationHelper.PrepareUnknownStatuses(groupedByValidationAccounts);
                        groupedByValidationAccounts.UpdateStatuses();

                        // Only accounts in the Valid group are merged into DebtorAccountDS; the
                        // whole data set is then saved and the rebuilt list is returned to the
                        // page.
                        DebtorAccountHelper.FillByDebtorAccounts(DebtorAccountDS, groupedByValidationAccounts[ValidationStatus.Valid], DebtorId);
                        DeptorAccountBO.UpdateAll(DebtorAccountDS);
                        return JsonConvert.SerializeObject(GetDebtorAccountViewModels(DebtorAccountDS));
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Открывает контекстное меню с кнопкой у кнопки "Печатать".
        /// </summary>
        /// <param name="x">X координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="y">Y координата для открытия контекстного меню в экранных координатах.</param>
        public void ShowPrintDocMenu(int x, int y)
        {
            // The page's coordinates are shifted by each ancestor's position in
            // CorrectMenuLocation before ContextMenuStrip.Show, which takes screen coordinates.
            CorrectMenuLocation(this, ref x, ref y);
            ShowContextMenu(printDocMenu, x, y);
        }

        /// <summary>
        /// Relays the helper's event to this control's subscribers; with no subscribers it does
        /// nothing.
        /// </summary>
        private void HandlePreviewOpenBankRequest()
        {
            if (PreviewOpenBankRequest != null)
            {
                PreviewOpenBankRequest();
            }
        }

        /// <summary>
        /// Открывает контекстное меню назначения счёта должника.
        /// </summary>
        /// <param name="x">X координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="y">Y координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="debtorAccountId">Идентификатор счёта, которому назначается тип.</param>
        public void ShowAssignMenu(int x, int y, string debtorAccountId)
        {
            // On a GUID that fails to parse, the user is warned and the menu is not shown, so no
            // account type can be assigned to a wrong id.
            Guid debtorAccountGuid = System.Guid.Empty;
            if (!Guid.TryParse(debtorAccountId, out debtorAccountGuid))
            {
                log.Error("Произошла ошибка при преобразовании идентификатора счёта должника " +
                     $"\"{debtorAccountId}\" к типу GUID, на форме свойств должника, на вкладке Счета " +
                     $"(ИД Процедуры: \"{ManprocId}\").");
                Alert.Warning(ParentForm,
                     "Произошла ошибка при преобразовании идентификатора счёта должника " +
                     $"\"{debtorAccountId}\" к типу GUID.");
                return;
            }

            // The chosen account is stored before the menu opens, because the menu's click
            // handlers call SetAccountType, which works on the editor's selected account.
            accountPurposeEditor.SelectedDebtorAccountId = debtorAccountGuid;
            CorrectMenuLocation(this, ref x, ref y);
            ShowContextMenu(assignMenu, x, y);
        }

        /// <summary>
        /// The menu items pass different codes: the primary item passes 1, the mortgage item 3 and
        /// the makings item 2, so the codes do not follow menu order.
        /// </summary>
        private void assignMenuItemPrimaryAccount_Click(object sender, EventArgs e)
        {
            SetAccountType(1);
        }

        private void assignMenuItemMortgageAccount_Click(object sender, EventArgs e)
        {
            SetAccountType(3);
        }

        private void assignMenuItemMakingsAccount_Click(object sender, EventArgs e)
        {
            SetAccountType(2);
        }

        /// <summary>
        /// Назначает выбранным счетам должника указанному тип счёта.
        /// </summary>
        /// <param name="accountType">Тип счёта.</param>
        public void SetAccountType(int accountType)
        {
            // Called from menu clicks as well as from script; since a menu click has no caller to
            // take a return value, the refreshed list is pushed to the page through
            // window.setDebtorAccounts, and only when the editor reports success.
            if (accountPurposeEditor.SetAccountPurpose(accountType))
            {
                string refreshedDebtorAccountsJson = JsonConvert.SerializeObject(GetDebtorAccountViewModels(DebtorAccountDS));
                webBrowser.InvokeVoidScript("window.setDebtorAccounts", refreshedDebtorAccountsJson);
            }
        }

        /// <summary>
        /// Открывает контекстное меню копирования реквизитов счетов.
        /// </summary>
        /// <param name="x">X координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="y">Y координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="jsonDebtorAccountIds">Список идентификаторов счетов, реквизиты которых нужно копировать, в виде JSON.</param>
        public void ShowCopyRequisitesMenu(int x, int y, string jsonDebtorAccountIds)
        {
            List<Guid> debtorAccountIds = null;
            try
            {
                debtorAccountIds = JsonConvert.DeserializeObject<List<Guid>>(jsonDebtorAccountIds);
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при десериализации списка выбранных счетов, для копирования реквизитов.", ex);
                debtorAccountIds = new List<Guid>();
            }

            // The selection is stored before the menu opens, so the "selected accounts" item later
            // describes exactly these ids; malformed JSON leaves an empty selection.
            requisitesDescriber.SelectedDebtorAccountIds = debtorAccountIds;
            CorrectMenuLocation(this, ref x, ref y);
            ShowContextMenu(copyRequisitesMenu, x, y);
        }

        private void copyRequisitesMenuItemSelectedAccounts_Click(object sender, EventArgs e)
        {
            // Clipboard.SetText throws on a null or empty string, so empty text leaves the
            // clipboard unchanged.
            string requisitesText = requisitesDescriber.GetSelectedAccountsDescription();
            if (!string.IsNullOrEmpty(requisitesText))
            {
                Clipboard.SetText(requisitesText);
            }
        }

        private void copyRequisitesMenuItemAllAccounts_Click(object sender, EventArgs e)
        {
            // Same as the selected-accounts handler, but describes every account of the debtor.
            string requisitesText = requisitesDescriber.GetAllAccountsDescription();
            if (!string.IsNullOrEmpty(requisitesText))
            {
                Clipboard.SetText(requisitesText);
            }
        }

        private void ShowContextMenu(ContextMenuStrip menu, int x, int y)
        {
            // ContextMenuStrip.Show(Point) takes screen coordinates, which is why callers run
            // CorrectMenuLocation first.
            menu.Show(new System.Drawing.Point(x, y));
        }

        /// <summary>
        /// Рассчитывает координаты точки вывода контекстного меню.
        /// </summary>
        /// <param name="x">X координата для открытия контекстного меню в экранных координатах.</param>
        /// <param name="y">Y координата для открытия контекстного меню в экранных координатах.</param>
        private void CorrectMenuLocation(Control control, ref int x, ref int y)
        {
            // Расчёт координат точки вывода контекстного меню
            while (control != null)
            {
                // Walks from this control up to the top-level form, adding each one's Location,
                // left or top Margin and Padding; the form's own Location is in screen space, so
                // the sum turns page coordinates into screen coordinates. Example: x=10, y=30,
                // this control at (5,0), parent TabControl at (0,0) with tab height 20, form at
                // (100,50), all margins and padding zero: x=115, y=100.
                x += control.Location.X + control.Margin.Left + control.Padding.Left;
                y += control.Location.Y + control.Margin.Top + control.Padding.Top;

                if (control is TabControl tabControl)
                {
                    // A TabControl's pages start below its tab strip, so the strip height is added
                    // to y.
                    y += tabControl.ItemSize.Height;
                }

                control = control.Parent;
            }

            // Small fixed nudges, scaled by DPI below; in the example above, at 96 DPI the scaling
            // is 1 and the result is (112, 102).
            int pixelXOffset = -3;
            int pixelYOffset = 2;
            // Коэффициент масштабирования интерфейса приложения тоже влияет на координаты вывода контекстного меню. 
            // Нужно скорректировать координаты по этому коэффициенту.
            float dpiScaling = 1;
            using (var graphics = this.CreateGraphics())
            {
                // DpiX/96 gives 1.0 at 100% scaling. At 144 DPI it is 1.5, so the offsets become
                // (int)(-4.5)=-4 and (int)3.0=3, because the cast truncates toward zero.
                dpiScaling = graphics.DpiX / 96;
            }
            x += (int)(pixelXOffset * dpiScaling);
            y += (int)(pixelYOffset * dpiScaling);
        }

        private void printDocMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            // Closed can fire while the control is being torn down, so the script is called only
            // while the browser has a handle and is not disposed.
            if (webBrowser.IsHandleCreated && !webBrowser.IsDisposed)
            {
                // Lets the page clear the state it set when it asked for the print menu.
                webBrowser.InvokeVoidScript("window.hidePrintDocMenu", null);
            }
        }

        private void assignMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            if (webBrowser.IsHandleCreated && !webBrowser.IsDisposed)
            {
                webBrowser.InvokeVoidScript("window.hideAssignMenu", null);
            }
        }

        private void copyRequisitesMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            if (webBrowser.IsHandleCreated && !webBrowser.IsDisposed)
            {
                webBrowser.InvokeVoidScript("window.hideCopyRequisitesMenu", null);
            }
        }

        /// <summary>
        /// Disposes the menus through components, then unsubscribes from the helper's event so it
        /// no longer holds this control; the empty catch keeps a failure there from stopping
        /// base.Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            if (editDebtorAccountCommand != null)
            {
                try
                {
                    editDebtorAccountCommand.PreviewOpenBankRequest -= HandlePreviewOpenBankRequest;
                }
                catch 
                { 
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the browser, filling the whole control, and the three context menus, and wires
        /// Navigated, each menu's Closed event and the item Click handlers that the rest of the
        /// class depends on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.printDocMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.assignMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.primaryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mortgageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.makingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyRequisitesMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.copyAllAccountsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copySelectedAccountsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.assignMenu.SuspendLayout();
            this.copyRequisitesMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.AllowWebBrowserDrop = false;
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(0);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = "webBrowser1";
            this.webBrowser.Size = new System.Drawing.Size(678, 545);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.Navigated += new System.Windows.Forms.WebBrowserNavigatedEventHandler(this.webBrowser_Navigated);
            // 
            // printDocMenu
            // 
            this.printDocMenu.Name = "printDocMenu";
            this.printDocMenu.ShowImageMargin = false;
            this.printDocMenu.Size = new System.Drawing.Size(36, 4);
            this.printDocMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.printDocMenu_Closed);
            // 
            // assignMenu
            // 
            this.assignMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.primaryToolStripMenuItem,
            this.mortgageToolStripMenuItem,
            this.makingsToolStripMenuItem});
            this.assignMenu.Name = "assignMenu";
            this.assignMenu.ShowImageMargin = false;
            this.assignMenu.Size = new System.Drawing.Size(121, 70);
            this.assignMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.assignMenu_Closed);
            // 
            // primaryToolStripMenuItem
            // 
            this.primaryToolStripMenuItem.Name = "primaryToolStripMenuItem";
            this.primaryToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
            this.primaryToolStripMenuItem.Text = "Основным";
            this.primaryToolStripMenuItem.Click += new System.EventHandler(this.assignMenuItemPrimaryAccount_Click);
            // 
            // mortgageToolStripMenuItem
            // 
            this.mortgageToolStripMenuItem.Name = "mortgageToolStripMenuItem";
            this.mortgageToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
            this.mortgageToolStripMenuItem.Text = "Залоговым";
            this.mortgageToolStripMenuItem.Click += new System.EventHandler(this.assignMenuItemMortgageAccount_Click);
            // 
            // makingsToolStripMenuItem
            // 
            this.makingsToolStripMenuItem.Name = "makingsToolStripMenuItem";
            this.makingsToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
            this.makingsToolStripMenuItem.Text = "Для задатков";
            this.makingsToolStripMenuItem.Click += new System.EventHandler(this.assignMenuItemMakingsAccount_Click);
            // 
            // copyRequisitesMenu
            // 
            this.copyRequisitesMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.copyAllAccountsToolStripMenuItem,
            this.copySelectedAccountsToolStripMenuItem});
            this.copyRequisitesMenu.Name = "copyRequisitesMenu";
            this.copyRequisitesMenu.ShowImageMargin = false;
            this.copyRequisitesMenu.Size = new System.Drawing.Size(156, 70);
            this.copyRequisitesMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.copyRequisitesMenu_Closed);
            // 
            // copyAllAccountsToolStripMenuItem
            // 
            this.copyAllAccountsToolStripMenuItem.Name = "copyAllAccountsToolStripMenuItem";
            this.copyAllAccountsToolStripMenuItem.Size = new System.Drawing.Size(154, 22);
            this.copyAllAccountsToolStripMenuItem.Text = "Всех счетов";
            this.copyAllAccountsToolStripMenuItem.Click += new System.EventHandler(this.copyRequisitesMenuItemAllAccounts_Click);
            // 
            // copySelectedAccountsToolStripMenuItem
            // 
            this.copySelectedAccountsToolStripMenuItem.Name = "copySelectedAccountsToolStripMenuItem";
            this.copySelectedAccountsToolStripMenuItem.Size = new System.Drawing.Size(154, 22);
            this.copySelectedAccountsToolStripMenuItem.Text = "Выбранных счетов";
            this.copySelectedAccountsToolStripMenuItem.Click += new System.EventHandler(this.copyRequisitesMenuItemSelectedAccounts_Click);
            // 
            // UCDebtorAccountsTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.Controls.Add(this.webBrowser);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Name = "UCDebtorAccountsTab";
            this.Size = new System.Drawing.Size(678, 545);
            this.assignMenu.ResumeLayout(false);
            this.copyRequisitesMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        #region Члены, расширяющие функциональность класса

        #region Пересечения между интерфейсами
        /// <summary>
        /// Forwards Control.ParentForm through the context interface, so the helpers get the same
        /// owner form this control passes to its dialogs and warnings; it is null while the control
        /// is not on a form.
        /// </summary>
        Form IDebtorAccountsTabContext.ParentForm => ParentForm;
        #endregion

        #endregion
    }
}
