/*
 * A modal dialog for adding or editing one bank account of a debtor, whose whole interface is a
 * web page hosted in a WebBrowser that calls back into this form through ObjectForScripting. The
 * page pulls JSON from the public Serialize methods (search settings, bank and contact
 * suggestions, the current draft, purpose blocks) and pushes the edited account back through
 * ApplyAccountDraft. That method validates the draft against the rows already in the shared
 * AccountSet, copies it into the current DebtorBankAccount, attaches or removes documents through
 * the bank lookup service, writes and saves the row, audits it and raises Saved. The draft in
 * _bankAccount and the account in _debtorBankAccount are the state shared between these calls, and
 * the explicit IUserPreferences members only forward to the public methods.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;
using GARTARO.Domain;
using GARTARO.Domain.Debtor.BankAccount;
using OBVEVO.Domain.Logs;
using OBVEVO.Domain.Search;
using Accounting;
using Addresses;
using AmaCore;
using App.Audit;
using App.Calendar2;
using App.Contracts;
using App.Resources;
using App.Shared;
using AppointmentSync;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.DebtorData2
{
    /// <summary>
    /// Форма для добавления и редактирования расчетного счета должника.
    /// </summary>
    [ComVisible(true)]
    public class BankAccountDialog : Form, IUserPreferences
    {
        #region Private consts

        /// <summary>
        /// Число подсказок в подсказках.
        /// </summary>
        private const int _suggestCount = 10;

        #endregion // Private consts

        #region Delegates

        /// <summary>
        /// Делегат события сохранения банковского счета.
        /// </summary>
        public event EventHandler<BankAccountChangedEventArgs> Saved;

        #endregion // Delegates

        #region Private fields

        /// <summary>
        /// Токен для работы с ПОИСК.
        /// </summary>
        private readonly string _searchToken;

        /// <summary>
        /// Срок, на который выдан токен для работы с ПОИСК.
        /// </summary>
        private readonly DateTime _esiaTokenExpiresAt;

        /// <summary>
        /// Банковские счета должника.
        /// </summary>
        private readonly AccountSet _accounts;

        /// <summary>
        /// Сервис работы с банками.
        /// </summary>
        private readonly IBankLookup _bankLookup;

        /// <summary>
        /// Признак того, что счет объедененного дела должен быть основным.
        /// </summary>
        private readonly bool _addAsMainForUnitedcase;

        /// <summary>
        /// Идентификатор участника из конкурсной массы.
        /// </summary>
        private readonly Guid _lotParticipantId;

        /// <summary>
        /// Признак редактирования банковского счета в форме должника.
        /// </summary>
        private readonly bool _saveAndShowDetails;

        /// <summary>
        /// Признак того, что счет для денег на строительство жилого дома должен быть основным.
        /// </summary>
        private readonly bool _isMainChecked;

        /// <summary>
        /// Банковский счет должника.
        /// </summary>
        private DebtorBankAccount _debtorBankAccount;

        /// <summary>
        /// Банковский счет из формы.
        /// </summary>
        private BankAccountDetails _bankAccount;

        /// <summary>
        /// Признак сохранения изменений в карточке банковского счета.
        /// </summary>
        private bool _isUpdated;

        private IContainer components;

        /// <summary>
        /// Контрол WebBrowser.
        /// </summary>
        private WebBrowser MainWebBrowser;

        /// <summary>
        /// Идентификатор дела.
        /// </summary>
        private readonly Guid _caseId = Guid.Empty;

        /// <summary>
        /// Идентификатор должника.
        /// </summary>
        private readonly Guid _debtorId = Guid.Empty;

        /// <summary>
        /// Таблица основных групп счетов.
        /// </summary>
        private readonly List<AccountDataSet.AccountRow> _dtGroups = new List<AccountDataSet.AccountRow>();

        /// <summary>
        /// Клиент поиска банков.
        /// </summary>
        private readonly RecordsClient _recordsClient = new RecordsClient(AppConfig.Instance().SupportFax);

        /// <summary>
        /// Блокировка назначений счета.
        /// </summary>
        public PurposeBlockSettings PurposeBlocks = new PurposeBlockSettings(BlockPurposeFlags.None);

        /// <summary>
        /// Назначения счетов, которые могут быть только в одном экземпляре.
        /// </summary>
        private readonly ItemKind[] BankAccountTypes = new ItemKind[] { ItemKind.Draft, ItemKind.Pending, ItemKind.Closed, ItemKind.Archived, ItemKind.Deleted };

        //Блокировка назначения при выбранном назначении счета, зависящим от реквизитов
        [Flags]
        public enum BlockPurposeFlags : byte
        {
            /// <summary>
            /// The flags fill bits 0..6, one per purpose, so any combination fits in the byte base
            /// type.
            /// </summary>
            None = 0,
            Primary = 1 << 0,
            Makings = 1 << 1,
            Mortgage = 1 << 2,
            WithoutAppointment = 1 << 3,
            RewardAu = 1 << 4,
            ClaimsRepayment = 1 << 5,
            ConfiscatedBuilding = 1 << 6,
            /// <summary>
            /// (1 &lt;&lt; 7) - 1 = 127, which sets all seven bits from Primary through
            /// ConfiscatedBuilding at once.
            /// </summary>
            All = (1 << 7) - 1
        }
        /// <summary>
        /// Splits a BlockPurposeFlags value into separate booleans whose JSON names are what the
        /// page reads through SerializePurposeBlocks.
        /// </summary>
        public class PurposeBlockSettings
        {
            public PurposeBlockSettings(BlockPurposeFlags block)
            {
                // Each field is set from one bit. For example, Primary | Mortgage (value 5) sets
                // only IsPrimaryBlocked and IsMortgageBlocked, and None leaves every field false.
                IsPrimaryBlocked = block.HasFlag(BlockPurposeFlags.Primary);
                IsMakingsBlocked = block.HasFlag(BlockPurposeFlags.Makings);
                IsMortgageBlocked = block.HasFlag(BlockPurposeFlags.Mortgage);
                IsWithoutAppointmentBlocked = block.HasFlag(BlockPurposeFlags.WithoutAppointment);
                IsRewardAuBlocked = block.HasFlag(BlockPurposeFlags.RewardAu);
                IsClaimsRepaymentBlocked = block.HasFlag(BlockPurposeFlags.ClaimsRepayment);
                IsConfiscatedBuildingBlocked = block.HasFlag(BlockPurposeFlags.ConfiscatedBuilding);
            }

            /// <summary>
            /// Назначение является основным счетом?
            /// </summary>
            [JsonProperty("isBlockPurposePrimary")]
            public bool IsPrimaryBlocked;
            /// <summary>
            /// Назначение является оборотным счетом?
            /// </summary>
            [JsonProperty("isBlockPurposeMakings")]
            public bool IsMakingsBlocked;
            /// <summary>
            /// Назначение является счетом, на который перечисляются средства, вырученные при реализации предмета залога (услуги залогодержателя)?
            /// </summary>
            [JsonProperty("isBlockPurposeMortgage")]
            public bool IsMortgageBlocked;
            /// <summary>
            /// Назначение является относится к средствам, не предназначенным для расчетов с кредиторами?
            /// </summary>
            [JsonProperty("isBlockPurposeWithoutAppointment")]
            public bool IsWithoutAppointmentBlocked;
            /// <summary>
            /// Назначение является текущий счет для поступления вознаграждения АУ?
            /// </summary>
            [JsonProperty("isBlockPurposeRewardAU")]
            public bool IsRewardAuBlocked;
            /// <summary>
            /// Назначение является отдельный счет для перечисления 1% от сумм, поступивших от погашения требований кредиторов по текущим платежам, подлежащего распределению для погашения требований кредиторов?
            /// </summary>
            [JsonProperty("isBlockPurposeClaimsRepayment")]
            public bool IsClaimsRepaymentBlocked;
            /// <summary>
            /// Назначение является спецсчет для перечисления средств от реализации конфискованного здании по требованию кредиторов?
            /// </summary>
            [JsonProperty("isBlockPurposeConfiscatedBuilding")]
            public bool IsConfiscatedBuildingBlocked;
        }
        #endregion // Private fields

        #region Properties

        /// <summary>
        /// Возвращает банковский счет должника.
        /// </summary>
        public DebtorBankAccount GetCurrentAccount()
        {
            return _debtorBankAccount;
        }

        /// <summary>
        /// Задает банковский счет должника.
        /// </summary>
        public void SetCurrentAccount(DebtorBankAccount value)
        {
            _debtorBankAccount = value;
        }

        /// <summary>
        /// Возвращает признак сохранения изменений.
        /// </summary>
        public bool GetIsModified()
        {
            return _isUpdated;
        }

        /// <summary>
        /// Задает признак сохранения изменений.
        /// </summary>
        public void SetIsModified(bool value)
        {
            _isUpdated = value;
        }

        #endregion // Properties

        #region Initialization

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="BankAccountDialog"/>.
        /// </summary>
        private BankAccountDialog()
        {
            // Builds the WebBrowser and wires the events; the public constructor chains here
            // first, so the controls exist before any field is assigned.
            InitializeComponent();
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="BankAccountDialog"/>.
        /// </summary>
        /// <param name="searchToken">Токен для работы с ПОИСК.</param>
        /// <param name="esiatokenExpiresIn">Максимальное время жизни токена для работы с ПОИСК.</param>
        /// <param name="bankLookup">Сервис работы с банками.</param>
        /// <param name="accounts">Банковские счета.</param>
        /// <param name="caseId">Идентификатор дела.</param>
        /// <param name="debtorId">Идентификатор должника.</param>
        /// <param name="lotParticipantId">Идентификатор участника из конкурсной массы.  Guid.Empty для текущего должника.</param>
        /// <param name="addAsMainForUnitedcase">Признак того, что счет объедененного дела должен быть основным.</param>
        /// <param name="saveAndShowDetails">Признак редактирования банковского счета в форме должника.</param>
        /// <param name="addAsMainForResidental">Признак того, что счет для денег на строительство жилого дома должен быть основным.</param>
        public BankAccountDialog(string searchToken, DateTime esiatokenExpiresIn, IBankLookup bankLookup, AccountSet accounts, Guid caseId, Guid debtorId, Guid lotParticipantId, bool addAsMainForUnitedcase = false, bool saveAndShowDetails = false, bool addAsMainForResidental = false)
            : this()
        {
            _searchToken = searchToken;
            _esiaTokenExpiresAt = esiatokenExpiresIn;
            _bankLookup = bankLookup;
            _accounts = accounts;
            this._caseId = caseId;
            // Loads the case's account groups once per dialog; BankAccountExists later searches
            // this list by GroupCode to find the Makings or Mortgage group.
            _dtGroups = AccountRepository.LoadAccountDataOnConnection(_caseId, null, null).Accounts.ToList();
            _debtorId = debtorId;
            _lotParticipantId = lotParticipantId;
            _addAsMainForUnitedcase = addAsMainForUnitedcase;
            _saveAndShowDetails = saveAndShowDetails;
            // The flag reaches the page only as JSON, through SerializeReadOnly.
            _isMainChecked = addAsMainForResidental;
        }
        #endregion // Initialization

        #region Methods

        /// <summary>
        /// Runs a text search over contacts, maps each hit to bank info and returns the mapped list
        /// as one JSON array for the page's suggestion list.
        /// </summary>
        public string SerializeBankSearchResults(string query)
        {
            return JsonConvert.SerializeObject(AddressRepository.SearchText(query, false).Contacts.Select(x => BankAccountMapper.ToBankInfo(x)));
        }

        public string SerializeContactSearchResults(string query)
        {
            // The search is capped at _suggestCount, so at most 10 counterparties come back.
            return JsonConvert.SerializeObject(_recordsClient.FindCodes(query, _suggestCount).Select(x => BankAccountMapper.ToBankInfoFromCounterparty(x)));
        }

        public string SerializeBankSearchByGuid(string name, string inn, string debtorId)
        {
            Guid DebtorId = Guid.Empty;
            // If the text is not a Guid, TryParse leaves DebtorId as Guid.Empty and the search
            // runs with the empty id rather than failing.
            Guid.TryParse(debtorId, out DebtorId);
            return JsonConvert.SerializeObject(AddressRepository.SearchByTerm(name, inn, DebtorId).Contacts.Select(x => BankAccountMapper.ToBankInfo(x)));
        }

        public string SerializeContactSearchFiltered(string name, string bik)
        {
            // Narrows the counterparty search by both name and BIK, with the same cap of 10
            // results.
            return JsonConvert.SerializeObject(_recordsClient.FindCodesByParent(name, bik, _suggestCount).Select(x => BankAccountMapper.ToBankInfoFromCounterparty(x)));
        }

        public string SerializeAccountDraft()
        {
            // Without a current account the page gets the default text instead of JSON, which is
            // the new-account case.
            if (GetCurrentAccount() == null)
            {
                return StringTable.DefaultText();
            }

            // The draft is built from the current account only once; later calls reuse
            // _bankAccount, including the blanked draft that ApplyAccountDraft leaves behind after
            // a save.
            if (_bankAccount == null)
            {
                _bankAccount = BankAccountMapper.ToAccountRecord(GetCurrentAccount());
            }

            return JsonConvert.SerializeObject(_bankAccount);
        }

        public string SerializePurposeBlocks()
        {
            // PurposeBlocks is a public field, so a caller must set it before the form loads for
            // the page to see the blocks.
            return JsonConvert.SerializeObject(PurposeBlocks);
        }

        public string ResolveBankByContact(string debtorBankInfoJson)
        {
            // Takes the page's bank info JSON, looks the bank up by its contact id and returns the
            // looked-up bank, or the input JSON unchanged when the lookup returns null.
            OBVEVO.Domain.Bank.BankInfo debtorBankInfo = JsonConvert.DeserializeObject<OBVEVO.Domain.Bank.BankInfo>(debtorBankInfoJson);

            if (string.IsNullOrEmpty(debtorBankInfo.ContactId))
            {
                throw new ArgumentNullException(StringTable.ContactIdRequired());
            }

            // new Guid throws FormatException when ContactId is not in Guid form; empty ids are
            // already rejected above.
            OBVEVO.Domain.Bank.BankInfo bankInfo = _bankLookup.GetBank(new Guid(debtorBankInfo.ContactId));

            if (bankInfo != null)
            {
                return JsonConvert.SerializeObject(bankInfo);
            }

            return debtorBankInfoJson;
        }

        public string GetDefaultMessage()
        {
            // This is the same text SerializeAccountDraft returns when there is no current
            // account.
            return StringTable.DefaultText();
        }

        public void CloseDialog()
        {
            Close();
        }

        /// <summary>
        /// The save path called from the page. It checks, copies, saves, audits and notifies in
        /// this order, then blanks the draft so the same dialog can enter another account.
        /// </summary>
        public void ApplyAccountDraft(string bankAccountJson, bool activateDetailsTab = false)
        {
            _bankAccount = JsonConvert.DeserializeObject<BankAccountDetails>(bankAccountJson);
            // Only when an existing account changes its purpose does BankAccountExists run. If it
            // refuses (after showing its own message), nothing is saved and no event is raised.
            if (GetCurrentAccount() != null && !string.IsNullOrEmpty(_bankAccount.DebtorBankAccountId) && GetCurrentAccount().BankAccountPurpose != _bankAccount.BankAccountPurpose && !BankAccountExists())
            {
                return;
            }
            // CanSaveBankAccount may show a warning or a yes/no question, and on yes it demotes
            // another row before this account is written.
            if (CanSaveBankAccount(_bankAccount))
            {
                // A new object is created when there is none, or when the current account is
                // already saved but the draft has no id. That happens after a previous save in
                // this dialog cleared the draft id, so the saved account is not overwritten.
                if (GetCurrentAccount() == null || (!string.IsNullOrEmpty(GetCurrentAccount().DebtorBankAccountId) && string.IsNullOrEmpty(_bankAccount.DebtorBankAccountId)))
                {
                    SetCurrentAccount(new DebtorBankAccount());
                }
                CopyToDebtorBankAccount(GetCurrentAccount(), _bankAccount);

                // Must be read before CreateDebtorBankAccount adds the row and assigns an id; it
                // is true here for an account that is not yet in _accounts.
                bool WasBankAccountCreated = IsInEditingMode();
                // Both calls test IsInEditingMode, so they must run before CreateDebtorBankAccount
                // puts the row into _accounts; afterwards they would do nothing.
                ApplyPurposeBlock();
                NotifyMortgageStatus();
                CreateDebtorBankAccount(GetCurrentAccount());

                // Setting DialogResult closes the modal form. It stays open only when both
                // _saveAndShowDetails and activateDetailsTab are true.
                if (!_saveAndShowDetails || !activateDetailsTab)
                {
                    DialogResult = DialogResult.OK;
                }

                // Subscribers receive the account only after it is saved and audited, so it
                // already carries its row id.
                if (this.Saved != null)
                {
                    this.Saved(this, new BankAccountChangedEventArgs(GetCurrentAccount(), WasBankAccountCreated));
                }

                // Resets the draft to blank new-account values while keeping its bank info, so the
                // next SerializeAccountDraft shows an empty account for the same bank.
                _bankAccount.IsBankAccountClosed = false;
                _bankAccount.BankAccountType = null;
                _bankAccount.BankAccountDateClose = null;
                _bankAccount.BankAccountDateOpen = null;
                _bankAccount.BankAccountStatus = StringTable.NewAccountStatus();
                _bankAccount.BankAccountPurpose = StringTable.LocalText511();
                _bankAccount.BankAccountNumber = null;
                // A null id makes the next ApplyAccountDraft take the new-object branch above
                // instead of editing the account just saved.
                _bankAccount.DebtorBankAccountId = null;
            }
        }

        /// <summary>
        /// Copies the account fields first, then the bank details. When BankInfoWithInn is present
        /// it is linked to BankInfo's contact and used in preference.
        /// </summary>
        private static void CopyToDebtorBankAccount(DebtorBankAccount debtorBankAccount, BankAccountDetails result)
        {
            debtorBankAccount.DebtorBankAccountId = result.DebtorBankAccountId;
            debtorBankAccount.BankAccountNumber = result.BankAccountNumber;
            debtorBankAccount.BankAccountType = result.BankAccountType;
            debtorBankAccount.BankAccountDateOpen = result.BankAccountDateOpen;
            debtorBankAccount.BankAccountDateClose = result.BankAccountDateClose;
            debtorBankAccount.IsBankAccountClosed = result.IsBankAccountClosed;
            debtorBankAccount.BankAccountPurpose = result.BankAccountPurpose;
            debtorBankAccount.BankAccountStatus = result.BankAccountStatus;
            debtorBankAccount.Notes = result.Notes;

            OBVEVO.Domain.Bank.BankInfo bankInfo = null;

            // BankInfoWithInn is only considered when BankInfo is set; a draft with only
            // BankInfoWithInn reaches the throw below.
            if (result.BankInfo != null)
            {
                BankAccountMapper.LinkBankInfo(result.BankInfo, null);

                if (result.BankInfoWithInn != null)
                {
                    // new Guid throws FormatException if BankInfo.ContactId is not a Guid string.
                    BankAccountMapper.LinkBankInfo(result.BankInfoWithInn, new Guid(result.BankInfo.ContactId));

                    bankInfo = result.BankInfoWithInn;
                }
                else
                {
                    bankInfo = result.BankInfo;
                }
            }

            if (bankInfo == null)
            {
                // By this point the account fields above are already overwritten, so the target
                // object is left partly updated when this throws.
                throw new ArgumentNullException(StringTable.BankInfoRequired());
            }

            debtorBankAccount.Address = bankInfo.Address;
            debtorBankAccount.Addressf = bankInfo.Addressf;
            debtorBankAccount.Bik = bankInfo.BIK;
            debtorBankAccount.BankContactId = bankInfo.ContactId;
            debtorBankAccount.BankName = bankInfo.Name;
            debtorBankAccount.Director = bankInfo.Director;
            debtorBankAccount.Inn = bankInfo.INN;
            debtorBankAccount.Korrschet = bankInfo.CorrespodentAccount;
            debtorBankAccount.Kpp = bankInfo.KPP;
            debtorBankAccount.Ogrn = bankInfo.OGRN;
        }

        /// <summary>
        /// Adds a new row when the account has no id, otherwise updates the matching row. Then it
        /// saves the whole AccountSet, writes an audit entry and stores the row id back on the
        /// account.
        /// </summary>
        private void CreateDebtorBankAccount(DebtorBankAccount debtorBankAccount)
        {
            AccountSet.AccountEntry result = null;
            AccountSet.AccountEntry oldDataRow = null;
            if (string.IsNullOrEmpty(debtorBankAccount.DebtorBankAccountId))
            {
                result = EntryRepository.NewEntry(_accounts);
                _accounts.BankAccounts.AddBankAccountsRow(result);
            }
            else
            {
                Guid bankAccountId = new Guid(debtorBankAccount.DebtorBankAccountId);
                result = _accounts.BankAccounts.FirstOrDefault(e => e.BankAccountID == bankAccountId);

                if (result == null)
                {
                    // An id that is not found in _accounts stops the save before anything is
                    // written.
                    throw new ArgumentNullException(StringTable.BankAccountNotFound());
                }

                // The snapshot is a detached row (NewBankAccountsRow does not add it) holding a
                // copy of the value array, so the audit can compare old values with the edited
                // row.
                oldDataRow = _accounts.BankAccounts.NewBankAccountsRow();
                oldDataRow.ItemArray = result.ItemArray.Clone() as object[];
            }

            BankAccountMapper.FillBankAccountEntity(debtorBankAccount, result, _debtorId);
            // SaveEntries persists the whole set, including any row that CanSaveBankAccount
            // demoted during this same save.
            EntryRepository.SaveEntries(_accounts);
            // The action is decided by whether a snapshot exists: no snapshot means a new row and
            // an Add entry.
            ActionType action = oldDataRow == null ? ActionType.Add : ActionType.Edit;
            AuditWriter.WriteAudit(_caseId, _lotParticipantId, action, result, oldDataRow);
            // Writing the id back makes later checks such as IsInEditingMode treat this account as
            // existing.
            debtorBankAccount.DebtorBankAccountId = result.BankAccountID.ToString();
        }

        /// <summary>
        /// Проверяет возможность смены назначения счета, привязанного к группе с операциями.
        /// </summary>
        private bool BankAccountExists()
        {
            // Reads the account's stored purpose before the draft is copied in, so this is the
            // purpose being left; long.Parse throws on an empty or non-numeric value.
            long purpose = long.Parse(GetCurrentAccount().BankAccountPurpose);

            // Only purposes 2 and 3 are checked: 2 maps to the Makings group and 3 to the Mortgage
            // group.
            if (purpose == 2L || purpose == 3L)
            {
                AccountingGroupsEnum group = AccountingGroupsEnum.Makings;
                if (purpose == 3L)
                {
                    group = AccountingGroupsEnum.Mortgage;
                }

                AccountDataSet.AccountRow accountGroup = _dtGroups.Where(x => x.GroupCode == (int)group).FirstOrDefault();

                // The change is refused when the group exists, already has rows, and no other
                // account in the set carries the same purpose. For example, if the old purpose is
                // 3, the Mortgage group has rows and this is the only group 3 account, a message
                // is shown and false is returned.
                if (accountGroup != null && AccountRepository2.HasRows(accountGroup.AccountId) &&
                    _accounts.BankAccounts.Where(x => x.BankAccountID != new Guid(GetCurrentAccount().DebtorBankAccountId) && x.BankAccountGroup == purpose).ToList().Count == 0)
                {
                    MessageDisplay.ShowInformation(this, string.Format(StringTable.AccountGroupInUseMessage(), purpose == 2L ? StringTable.MakingsGroupName() : StringTable.MortgageGroupName()));
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Создает связь должника с банком.
        /// </summary>
        public void NotifyMortgageStatus()
        {
            // Acts only for an account not yet in _accounts whose purpose is 3; long.Parse throws
            // here on a non-numeric purpose.
            if (IsInEditingMode() && long.Parse(GetCurrentAccount().BankAccountPurpose) == 3L)
            {
                int bankAccountsCount = _accounts.BankAccounts.Where(e => e.BankAccountGroup == 3L).Count();
                string groupOperation = string.Empty;

                // The main-group name is picked when this is the first group 3 account. That is a
                // count of 0 normally, or 1 when _addAsMainForUnitedcase is set because that one
                // row is expected. For example, with the flag off and one existing row, the
                // current-group name goes to Remove.
                if ((_addAsMainForUnitedcase && bankAccountsCount == 1) ||
                    (!_addAsMainForUnitedcase && bankAccountsCount == 0))
                {
                    groupOperation = StringTable.MainAccountGroup();
                }
                else
                {
                    groupOperation = StringTable.CurrentAccountGroup();
                }

                _bankLookup.Remove(groupOperation);
            }
        }

        /// <summary>
        /// Добавляет связь с группами.
        /// </summary>
        public void ApplyPurposeBlock()
        {
            // Attaches a document code chosen by the purpose of an account not yet in _accounts.
            // An empty or non-numeric purpose, or a value matching no case, attaches nothing.
            if (IsInEditingMode() && !string.IsNullOrEmpty(GetCurrentAccount().BankAccountPurpose))
            {
                int purpose = -1;

                if (int.TryParse(GetCurrentAccount().BankAccountPurpose, out purpose))
                {
                    switch ((ItemKind)purpose)
                    {
                        case ItemKind.Pending:
                            _bankLookup.Attach(DocumentCode.MortgageAccount);
                            return;
                        case ItemKind.Active:
                            _bankLookup.Attach(DocumentCode.CurrentPaymentsAccount);

                            // The count is of rows with group 3, the same count
                            // NotifyMortgageStatus uses.
                            int currentPaymentsCount = _accounts.BankAccounts.Where(e => e.BankAccountGroup == 3L).Count();

                            // The reserve-account document is added only when this is not the
                            // first such account. For example, with the flag off and no group 3
                            // rows, only CurrentPaymentsAccount is attached.
                            if ((_addAsMainForUnitedcase && currentPaymentsCount == 1) ||
                                    (!_addAsMainForUnitedcase && currentPaymentsCount == 0))
                            {
                                return;
                            }

                            _bankLookup.Attach(DocumentCode.CurrentPaymentsReserveAccount);
                            return;
                        case ItemKind.Deleted:
                            _bankLookup.Attach(DocumentCode.ClaimsRepaymentAccount);
                            return;
                        case ItemKind.Closed:
                            // Closed and Archived attach their documents only when the account's
                            // INN equals the special bank INN from StringTable.
                            if (GetCurrentAccount().Inn == StringTable.SpecialBankInn())
                            {
                                _bankLookup.Attach(DocumentCode.ConfiscatedAccount);
                            }
                            return;
                        case ItemKind.Archived:
                            if (GetCurrentAccount().Inn == StringTable.SpecialBankInn())
                            {
                                _bankLookup.Attach(DocumentCode.ReturnBankAccount);
                            }
                            return;
                    }
                }
            }
        }

        /// <summary>
        /// Определяет отсутствие банковского счета в таблице КМ.
        /// </summary>
        /// <returns>Признак отсутствия банковского счета в таблице КМ.</returns>
        private bool IsInEditingMode()
        {
            // True when the account has no id or its id matches no row. Ids are compared as
            // Guid.ToString() text, which is the lowercase hyphenated form.
            return string.IsNullOrEmpty(GetCurrentAccount().DebtorBankAccountId) || _accounts.BankAccounts.FirstOrDefault(x => x.BankAccountID.ToString() == GetCurrentAccount().DebtorBankAccountId) == null;
        }

        /// <summary>
        /// Выводит настройки web-страницы поиск.
        /// </summary>
        /// <returns>Настройки web-страницы поиск.</returns>
        public string SerializeSearchSettings()
        {
            // Builds the JSON the page needs to call the search service: URL, token, version and
            // whether support is still active.
            string token = string.Empty;
            bool searchAvailable = true;

            try
            {
                token = _searchToken;
            }
            catch (Exception)
            {
                searchAvailable = false;
            }

            string host = AppConfig.Instance().SupportFax;
            string version = AppConfig.Instance().FullVersion;
            // The search URL is the StringTable format with the configured SupportFax value as its
            // host part.
            string searchUrl = string.Format(StringTable.SearchUrlFormat(), host);

            // Compared against local time. For example, a token expiring an hour from now gives
            // true, and one that expired a minute ago gives false.
            bool supportIsActive = _esiaTokenExpiresAt >= DateTime.Now;

            SearchSettings settings = new SearchSettings
            {
                SearchUrl = searchUrl,
                SupportIsActive = supportIsActive,
                SearchAvailable = searchAvailable,
                Token = token,
                Version = version
            };

            return JsonConvert.SerializeObject(settings);
        }

        /// <summary>
        /// Проверяет возможность сохранения банковского счета в список банковских счетов.
        /// </summary>
        /// <param name="result">Банковский счет для сохранения.</param>
        /// <returns>Признак возможности сохранения банковского счета в список банковских счетов.</returns>
        private bool CanSaveBankAccount(BankAccountDetails result)
        {
            // First rule: no other row may have the same account number. A new draft conflicts
            // with any equal number, while an edited draft ignores its own row, so resaving
            // account X with its own number passes.
            if (_accounts.BankAccounts.Rows.Cast<AccountSet.AccountEntry>().Any(e => e.BankAccountNumber == result.BankAccountNumber &&
                (string.IsNullOrEmpty(result.DebtorBankAccountId) || e.BankAccountID.ToString() != result.DebtorBankAccountId)))
            {
                MessageDisplay.ShowWarning(this, StringTable.BankAccountExistsMessage());
                return false;
            }

            // Convert.ToInt32 turns a null purpose into 0 and throws FormatException on
            // non-numeric text.
            int selectedTypeId = Convert.ToInt32(result.BankAccountPurpose);

            // Purposes that are not defined in ItemKind skip the single-instance check and are
            // allowed.
            if (Enum.IsDefined(typeof(ItemKind), selectedTypeId))
            {
                // Only the kinds listed in BankAccountTypes are limited to one account; the check
                // applies only if some row already holds that group.
                if (BankAccountTypes.Contains((ItemKind)selectedTypeId) &&
                    _accounts.BankAccounts.Rows.Cast<AccountSet.AccountEntry>().Any(e => e.BankAccountGroup == selectedTypeId))
                {
                    string messageToFormat = GetMessageToFormat(selectedTypeId);

                    // If several rows hold the group, only the first one is offered for
                    // replacement.
                    AccountSet.AccountEntry dataRow = _accounts.BankAccounts.Rows.Cast<AccountSet.AccountEntry>().FirstOrDefault(e => e.BankAccountGroup == selectedTypeId);
                    OBVEVO.Domain.Bank.BankInfo bankInfo = result.BankInfoWithInn ?? result.BankInfo;

                    if (bankInfo == null)
                    {
                        // A draft without any bank info is rejected here with no message shown.
                        return false;
                    }

                    // Re-saving the row that already holds this purpose is allowed without asking.
                    if (!string.IsNullOrEmpty(result.DebtorBankAccountId) && new Guid(result.DebtorBankAccountId) == dataRow.BankAccountID)
                    {
                        return true;
                    }

                    // On yes, the existing holder is demoted in memory (not main, group 0); the
                    // change is written by the later SaveEntries in CreateDebtorBankAccount.
                    if (MessageDisplay.ConfirmYesNo(this, string.Format(messageToFormat, dataRow.BankAccountNumber, dataRow.BankName, result.BankAccountNumber, bankInfo.Name)))
                    {
                        dataRow.IsMain = false;
                        dataRow.BankAccountGroup = 0L;
                    }
                    else
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        public bool HasModifications()
        {
            return GetIsModified();
        }

        /// <summary>
        /// Maps purposes 1 to 6 to their confirmation texts. At the call site the format arguments
        /// are the existing number, the existing bank name, the new number and the new bank name.
        /// Any other value yields the default text.
        /// </summary>
        private static string GetMessageToFormat(int selectedTypeId)
        {
            switch (selectedTypeId)
            {
                case 1:
                    return StringTable.BankAccountMainMessage();
                case 2:
                    return StringTable.BankAccountCurrentPaymentsMessage();
                case 3:
                    return StringTable.BankAccountMortgageMessage();
                case 4:
                    return StringTable.BankAccountWithoutAppointmentMessage();
                case 5:
                    return StringTable.BankAccountClaimsRepaymentMessage();
                case 6:
                    return StringTable.BankAccountConfiscatedMessage();
                default:
                    return StringTable.DefaultText();
            }
        }

        public void RequestBankRefresh()
        {
            // Attaches the BankAccounts document code through the lookup service; nothing else is
            // refreshed here.
            _bankLookup.Attach(DocumentCode.BankAccounts);
        }

        /// <summary>
        /// Обработчик события KeyDown
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BankAccountForm_KeyDown(object sender, KeyEventArgs e)
        {
            // Fires for the form itself because KeyPreview is on; Esc closes without saving.
            if (e.KeyCode == Keys.Escape)
            {
                CloseDialog();
            }
        }

        /// <summary>
        /// Обработчик для WebBrowser, для прослушивания нажатия Esc.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BankAccountForm_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Catches Esc while the WebBrowser has focus, since the browser control consumes keys
            // before the form's KeyDown sees them.
            if (e.KeyCode == Keys.Escape)
            {
                CloseDialog();
            }
        }

        /// <summary>
        /// Получает признак редактирования банковского счета в форме должника.
        /// </summary>
        /// <returns>Признак редактирования банковского счета в форме должника.</returns>
        public string SerializeAutoClose()
        {
            // Serializes the flag as the JSON literal true or false.
            return JsonConvert.SerializeObject(_saveAndShowDetails);
        }

        /// <summary>
        /// Выводит признак, является ли основным счет для денег на строительство жилого дома.
        /// </summary>
        /// <returns>Признак, является ли основным счет для денег на строительство жилого дома.</returns>
        public string SerializeReadOnly()
        {
            return JsonConvert.SerializeObject(_isMainChecked);
        }

        /// <summary>
        /// Определяет наличие связи дела с банком.
        /// </summary>
        public bool IsBankAccountLinked()
        {
            // Delegates to the lookup service with this dialog's case id.
            return _bankLookup.Exists(_caseId);
        }

        #endregion // Methods

        #region Event handlers

        /// <summary>
        /// Выполняет дополнительную инициализацию формы при ее загрузке.
        /// </summary>
        /// <param name="sender">Источник события.</param>
        /// <param name="e">Аргумент события.</param>
        private void DebtorBankAccountForm_Load(object sender, EventArgs e)
        {
            // ObjectForScripting must be set before Navigate so the page's script can call this
            // form's public methods; that exposure relies on the ComVisible attribute on the
            // class.
            MainWebBrowser.ObjectForScripting = this;

            MainWebBrowser.Navigate(AppPaths.BankAccountPage());
        }

        #endregion // Event handlers

        #region IUserPreferences

        /// <summary>
        /// This explicit IUserPreferences member and each one below it forward to exactly one
        /// public method, so their results follow that method rather than the interface member's
        /// name; this one returns the draft JSON.
        /// </summary>
        string IUserPreferences.GetPreferenceName()
        {
            return SerializeAccountDraft();
        }

        string IUserPreferences.FindPreference(string query)
        {
            return SerializeBankSearchResults(query);
        }

        /// <summary>
        /// Runs the full save path of ApplyAccountDraft.
        /// </summary>
        void IUserPreferences.SetPreferenceFlag(string bankAccountJson, bool activateDetailsTab)
        {
            ApplyAccountDraft(bankAccountJson, activateDetailsTab);
        }

        string IUserPreferences.LoadPreference(string name, string bik)
        {
            return SerializeContactSearchFiltered(name, bik);
        }

        string IUserPreferences.SavePreference(string name, string inn, string debtorId)
        {
            return SerializeBankSearchByGuid(name, inn, debtorId);
        }

        string IUserPreferences.GetPreferenceScope()
        {
            return SerializeSearchSettings();
        }

        /// <summary>
        /// Returns the bank resolved by contact id, or the input unchanged.
        /// </summary>
        string IUserPreferences.ResetPreference(string debtorBankInfoJson)
        {
            return ResolveBankByContact(debtorBankInfoJson);
        }

        /// <summary>
        /// Only closes the dialog; nothing is saved.
        /// </summary>
        void IUserPreferences.SavePreferences()
        {
            CloseDialog();
        }

        string IUserPreferences.GetPreferenceNote()
        {
            return SerializeAutoClose();
        }

        /// <summary>
        /// Returns whether the case is linked to a bank.
        /// </summary>
        bool IUserPreferences.IsPreferenceDefault()
        {
            return IsBankAccountLinked();
        }

        string IUserPreferences.GetPreferenceValue()
        {
            return SerializePurposeBlocks();
        }

        string IUserPreferences.SetPreference(string query)
        {
            return SerializeContactSearchResults(query);
        }

        string IUserPreferences.GetPreferenceKey()
        {
            return GetDefaultMessage();
        }

        void IUserPreferences.LoadPreferences()
        {
            RequestBankRefresh();
        }

        /// <summary>
        /// Returns _isUpdated, which is changed only through SetIsModified.
        /// </summary>
        bool IUserPreferences.IsPreferenceSet()
        {
            return HasModifications();
        }

        #endregion // IUserPreferences

        protected override void Dispose(bool disposing)
        {
            // components is disposed only when it was created; the base form disposes the
            // controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates a single WebBrowser docked to fill the 655x431 client area and wires the form's
        /// Load and KeyDown events and the browser's PreviewKeyDown event.
        /// </summary>
        private void InitializeComponent()
        {
            this.MainWebBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            //
            //MainWebBrowser
            //
            this.MainWebBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainWebBrowser.Location = new System.Drawing.Point(0, 0);
            this.MainWebBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.MainWebBrowser.Name = "MainWebBrowser";
            this.MainWebBrowser.Size = new System.Drawing.Size(655, 431);
            this.MainWebBrowser.TabIndex = 0;
            this.MainWebBrowser.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.BankAccountForm_PreviewKeyDown);
            //
            //BankAccountForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(655, 431);
            this.Controls.Add(this.MainWebBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BankAccountForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Банковские счета";
            this.Load += new System.EventHandler(this.DebtorBankAccountForm_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.BankAccountForm_KeyDown);
            this.ResumeLayout(false);
        }
    }
}
