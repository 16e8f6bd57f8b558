/*
 * Lets the user create or edit one debtor bank account in an HTML page hosted in a WebBrowser,
 * with this form as the page's scripting object, so the page calls its public methods and gets
 * JSON strings back. When the form loads it navigates to the page, which then reads the current
 * account, the form settings and the option flags, and searches banks in local contacts or through
 * the RBNK client. On save the page calls OkForm, which checks the purpose change and duplicates,
 * copies the JSON into DebtorBankAccount, and writes it into the shared DeptorAccountDS. It then
 * persists the dataset, writes an action log entry, sends statistics and raises
 * OnSaveDebtorAccount. Callers set DebtorBankAccount, FormSettings and StartFromBlockDebtorAccount
 * before the page asks for them; a null DebtorBankAccount means a new account.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors;
using OBVEVO.Common;
using OBVEVO.Domain.Bank;
using Newtonsoft.Json;
using OBVEVO.WebForms.Interfaces;
using System.Runtime.InteropServices;
using OBVEVO.Data.BO;
using GARTARO.Data.CS.Debtor.Model.Serialization;
using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Domain.Search;
using GARTARO.Domain.Debtor.BankAccount;
using OBVEVO.Domain.Logs;
using GARTARO.Data.CS.ActionLog.Controllers;
using gartaro.valvinia.rbnk;
using Interop.Datamart;
using GARTARO.Domain;
using GARTARO.Data.CS.ImportBankStatement.Model;


namespace GARTARO.Data.CS.Debtor.Forms
{
    [ComVisible(true)]
    public partial class FormDebtorAccount : Form, IExternalDebtorBankAccount
    {
        /// <summary>
        /// Each purpose flag takes its own bit, so any set of them can be combined with bitwise OR
        /// and read back with HasFlag.
        /// </summary>
        [Flags]
        public enum FormSettingFlag:byte
        {
            None = 0,
            IsBlockPurpiseSelectionPrimary = 0x01,
            IsBlockPurpiseSelectionMakings = 0x02,
            IsBlockPurpiseSelectionMortgage = 0x04,
            IsBlockPurpiseSelectionWithoutAppointment = 0x08,
            IsBlockPurpiseSelectionRewardAU = 0x10,
            IsBlockPurpiseSelectionClaimsRepayment = 0x20,
            IsBlockPurpiseSelectionConfiscatedBuilding = 0x40,
            /// <summary>
            /// The union of the seven single-bit flags, 0x7F, which blocks every purpose at once.
            /// </summary>
            IsBlockPurpiseSelectionAll = IsBlockPurpiseSelectionPrimary | 
                                         IsBlockPurpiseSelectionMakings | 
                                         IsBlockPurpiseSelectionMortgage | 
                                         IsBlockPurpiseSelectionWithoutAppointment |
                                         IsBlockPurpiseSelectionRewardAU |
                                         IsBlockPurpiseSelectionClaimsRepayment |
                                         IsBlockPurpiseSelectionConfiscatedBuilding
        }
        /// <summary>
        /// Per-purpose blocking switches for the page. GetFormSettings serializes them, and the
        /// JsonProperty names are the lower-camel keys the script reads.
        /// </summary>
        public class FormFormDebtorAccountSetting
        {
            [JsonProperty("isBlockPurposePrimary")]
            public bool IsBlockPurposePrimary;
            [JsonProperty("isBlockPurposeMakings")]
            public bool IsBlockPurposeMakings;
            [JsonProperty("isBlockPurposeMortgage")]
            public bool IsBlockPurposeMortgage;
            [JsonProperty("isBlockPurposeWithoutAppointment")]
            public bool IsBlockPurposeWithoutAppointment;
            [JsonProperty("isBlockPurposeRewardAU")]
            public bool IsBlockPurposeRewardAU;
            [JsonProperty("isBlockPurposeClaimsRepayment")]
            public bool IsBlockPurposeClaimsRepayment;
            [JsonProperty("isBlockPurposeConfiscatedBuilding")]
            public bool IsBlockPurposeConfiscatedBuilding;
            /// <summary>
            /// Maps each flag bit to its bool. For example, IsBlockPurpiseSelectionMakings |
            /// IsBlockPurpiseSelectionRewardAU (0x12) sets only IsBlockPurposeMakings and
            /// IsBlockPurposeRewardAU; None leaves all seven false.
            /// </summary>
            public FormFormDebtorAccountSetting(FormSettingFlag flags)
            {
                this.IsBlockPurposePrimary = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionPrimary);
                this.IsBlockPurposeMakings = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionMakings);
                this.IsBlockPurposeMortgage = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionMortgage);
                this.IsBlockPurposeWithoutAppointment = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionWithoutAppointment);
                this.IsBlockPurposeRewardAU = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionRewardAU);
                this.IsBlockPurposeClaimsRepayment = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionClaimsRepayment);
                this.IsBlockPurposeConfiscatedBuilding = flags.HasFlag(FormSettingFlag.IsBlockPurpiseSelectionConfiscatedBuilding);
            }
        }

        /// <summary>
        /// Procedure id passed in as manProcId. It selects the procedure's accounting accounts,
        /// tags action log entries and is passed to GetProcedureIsPhysical.
        /// </summary>
        private readonly Guid _settingAccProcID = Guid.Empty;
        /// <summary>
        /// Result limit passed to both RBNK search calls.
        /// </summary>
        private const int MaxCount = 10;
        /// <summary>
        /// Public and replaceable by the caller. The default built from None blocks no purpose.
        /// </summary>
        public FormFormDebtorAccountSetting FormSettings = new FormFormDebtorAccountSetting(FormSettingFlag.None);
        private readonly string licenseId;
        private readonly DateTime _maxSupportDate;
        /// <summary>
        /// Accounting accounts of the procedure, loaded once in the constructor.
        /// TryBlockSecurityDepositesPurpose looks up accounting groups in this list.
        /// </summary>
        private readonly List<AccountDS.AccountRow> _accountRows = new List<AccountDS.AccountRow>();
        private readonly IDebtorAccountBridge _debtorAccountBridge;
        /// <summary>
        /// Built while the field is initialized, from the RBNK link in the global settings, so it
        /// exists even for the private constructor.
        /// </summary>
        private readonly Client _rbnkClient = new Client(OBVEVO.Common.Settings.Instance.RbnkLink);
        /// <summary>
        /// Dataset owned by the caller and shared with it. Saves add or change rows here and
        /// persist the whole dataset, and duplicate and purpose checks read its rows.
        /// </summary>
        private readonly DeptorAccountDS _deptorAccountDS;
        private readonly Guid _debtorID = Guid.Empty;
        private readonly Guid _userID = Guid.Empty;
        /// <summary>
        /// Changes how many pledge rows count as "first". With lookup one existing row still means
        /// first; without it, zero rows means first.
        /// </summary>
        private readonly bool _isLookup;
        /// <summary>
        /// Together with OkForm's isContinue, decides whether a save closes the dialog.
        /// </summary>
        private readonly bool _canContinue;
        private readonly bool _isCreateAccountForPaidClaims;
        /// <summary>
        /// Raised after every successful save with the saved account and whether it was new.
        /// </summary>
        public event EventHandler<SaveDebtorAccountArgs> OnSaveDebtorAccount;
        /// <summary>
        /// Null until OkForm creates one for a new account. OkForm keeps it in sync with the page's
        /// JSON.
        /// </summary>
        public DebtorBankAccount DebtorBankAccount { get; set; }
        public bool StartFromBlockDebtorAccount { get; set; }
        /// <summary>
        /// Purposes that allow only one account per debtor. Saving another account with one of
        /// these purposes asks the user to reassign it. Pledge is not in this list, so several
        /// pledge accounts can coexist without a prompt.
        /// </summary>
        DBCommon.AccountTypeEnum[] _pickedAccountTypes = new[] {
            DBCommon.AccountTypeEnum.Main,
            DBCommon.AccountTypeEnum.Earnest,
            DBCommon.AccountTypeEnum.RewardAU,
            DBCommon.AccountTypeEnum.ClaimsRepayments,
            DBCommon.AccountTypeEnum.ConfiscatedBuilding
        };
        /// <summary>
        /// Only builds the controls; the public constructor chains to it before storing its
        /// arguments.
        /// </summary>
        private FormDebtorAccount()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Loads the procedure's accounts immediately through AccountBO.GetAll, so the database is
        /// hit at construction, not at load.
        /// </summary>
        public FormDebtorAccount(string licenseId, DateTime maxSupportDate, IDebtorAccountBridge debtorAccountBridge, DeptorAccountDS deptorAccountDS, Guid manProcId, Guid debtorId, Guid userId, bool isLookup = false, bool canContinue = false, bool isCreateAccountForPaidClaims = false) : this()
        {
            this.licenseId = licenseId;
            _maxSupportDate = maxSupportDate;
            _debtorAccountBridge = debtorAccountBridge;
            _deptorAccountDS = deptorAccountDS;
            _settingAccProcID = manProcId;
            _accountRows = AccountBO.GetAll(_settingAccProcID).Account.ToList();
            this._debtorID = debtorId;
            this._userID = userId;
            _isLookup = isLookup;
            _canContinue = canContinue;
            _isCreateAccountForPaidClaims = isCreateAccountForPaidClaims;
        }

        #region интерфейс

        /// <summary>
        /// Searches local bank contacts by text and maps each contact to the page's bank model.
        /// </summary>
        public string FindBanks(string query)
        {
            return JsonConvert.SerializeObject(ContactBO.FindBankByString(query).Contact.Select((g) => DebtorAccountHelper.ConstructBankModel(g)));
        }

        /// <summary>
        /// Получает список банков из РБНК по входящей строке
        /// </summary>
        /// <param name="inputText"></param>
        /// <returns></returns>
        public string FindBanksFromRbnk(string inputText)
        {
            // Same result shape as FindBanks, but taken from the RBNK service and capped at
            // MaxCount entries.
            return JsonConvert.SerializeObject(_rbnkClient.Найти_банки_по_строке_поиска(inputText, MaxCount).Select(DebtorAccountHelper.ConstructBankModel));
        }

        public string FindBranch(string query, string inn, string excludedBank)
        {
            // An excludedBank value that is not a Guid leaves Guid.Empty, because TryParse assigns
            // the default on failure; the search then runs with Guid.Empty.
            Guid guid = Guid.Empty;
            Guid.TryParse(excludedBank, out guid);
            return JsonConvert.SerializeObject(ContactBO.FindBankBranch(query, inn, guid).Contact.Select((g) => DebtorAccountHelper.ConstructBankModel(g)));
        }
        public string FindBranchFromRbnk(string inputText, string inn)
        {
            // Branch search through RBNK, limited to branches of the bank with the given INN and
            // capped at MaxCount.
            return JsonConvert.SerializeObject(_rbnkClient.Найти_филиалы_банка_по_строке_поиска(inputText, inn, MaxCount).Select(DebtorAccountHelper.ConstructBankModel));
        }

        /// <summary>
        /// Builds the page model from DebtorBankAccount once and caches it in _debtorAccountModel.
        /// After OkForm, the cached model is the one OkForm deserialized and then partly cleared,
        /// so a later call returns that cleared model.
        /// </summary>
        public string GetDebtorBankAccountData()
        {
            if(this.DebtorBankAccount == null)
            {
                // An empty string tells the page there is no account yet, so it shows an empty
                // form.
                return "";
            }
            if(_debtorAccountModel == null)
            {
                _debtorAccountModel = DebtorAccountHelper.ConstructDebtorAccountModel(this.DebtorBankAccount);
            }
            return JsonConvert.SerializeObject(_debtorAccountModel);
        }

        private DebtorAccount _debtorAccountModel = null;

        public string GetFormSettings()
        {
            return JsonConvert.SerializeObject(FormSettings);
        }

        /// <summary>
        /// Opens the bank contact's properties through the bridge and returns the bank the bridge
        /// reports. If the bridge returns null, the page gets back the JSON it sent, unchanged.
        /// </summary>
        public string OpenBankContactProps(string bankInfoJson)
        {
            var bankInfo = JsonConvert.DeserializeObject<BankInfo>(bankInfoJson);
            if (String.IsNullOrEmpty(bankInfo.ContactId))
            {
                // new Guid below would throw a less clear error for an empty id, so the empty case
                // is stopped here first.
                throw new ArgumentNullException("Не указан идентификатор контрагента");
            }

            var bankInfoReturned = _debtorAccountBridge.OpenBankContactProps(new Guid(bankInfo.ContactId));
            if(bankInfoReturned != null)
            {
                return JsonConvert.SerializeObject(bankInfoReturned);
            }
            else
            {
                return bankInfoJson;
            }
        }

        public string CreateOrSelectBankContactProps()
        {

            return "";
        }

        /// <summary>
        /// Закрытие формы по нажатию кнопки "Закрыть" на JS.
        /// </summary>
        public void CancelForm()
        {
            // Closing sets no DialogResult here, so a dialog caller does not get OK from a cancel.
            Close();
        }

        /// <summary>
        /// Событие, вызываемое при сохранении формы
        /// </summary>
        /// <param name="debtorBankAccountJson"></param>
        public void OkForm(string debtorBankAccountJson, bool isContinue = false)
        {

            // Replaces the cached model with the page's data before anything else. Both the checks
            // and the field copy below read this instance.
            _debtorAccountModel = JsonConvert.DeserializeObject<DebtorAccount>(debtorBankAccountJson);
            // The purpose-change check runs only when editing and the purpose differs. A new
            // account has nothing to move away from.
            if (this.DebtorBankAccount != null && this.DebtorBankAccount.BankAccountPurpose != _debtorAccountModel.BankAccountPurpose)
            {
                if (!TryBlockSecurityDepositesPurpose())
                {
                    return;
                }
            }
            // Can stop the save after warning the user. If the user confirms a reassignment, it
            // can also change another row in the dataset.
            if(!TryCheckAccountDataDuplication(_debtorAccountModel))
            {
                return;
            }
            //Данные о счёте: номер банка, номер счёта, тип счёта, статус счёта...
            if (this.DebtorBankAccount == null)
            {
                this.DebtorBankAccount = new DebtorBankAccount();
            }
            FillDebtorAccountFromJson(this.DebtorBankAccount, _debtorAccountModel);
            // Taken before SaveBankAccount because saving writes the row's id back into
            // DebtorBankAccountId and the row is then in the dataset, so the check reads false
            // afterwards. The flag is passed on in the event.
            var isNeedActionLogging = IsNeedActionLogging();
            // Runs before the save, so its pledge row count does not yet include this account.
            SendDatamartStatistics();
            
            SaveBankAccount(this.DebtorBankAccount);


            SendGoogleAnalitics();
            // Setting DialogResult closes a modal dialog. When continuing is both allowed and
            // requested, the form stays open for another account.
            if (!_canContinue || !isContinue)
            {
                this.DialogResult = DialogResult.OK;
            }
            
            OnSaveDebtorAccount?.Invoke(this, new SaveDebtorAccountArgs(this.DebtorBankAccount, isNeedActionLogging));
            //Тупо очищаю данные, если нажата кнопка сохранить и продолжить, но поля в форме не очищаются
            _debtorAccountModel.IsBankAccountClosed = false;
            // Clears the account-specific fields of the cached model and keeps its bank data. A
            // later GetDebtorBankAccountData then offers the same bank with an open, unassigned,
            // unnumbered account (purpose "0", status "Открыт").
            _debtorAccountModel.BankAccountType = null;
            _debtorAccountModel.BankAccountDateClose = null;
            _debtorAccountModel.BankAccountDateOpen = null;
            _debtorAccountModel.BankAccountStatus = "Открыт";
            _debtorAccountModel.BankAccountPurpose = "0";
            _debtorAccountModel.BankAccountNumber = null;
            _debtorAccountModel.DebtorBankAccountId = null;
        }


        /// <summary>
        /// Заполнить счёт реквизитами из JS.
        /// </summary>
        private static void FillDebtorAccountFromJson(DebtorBankAccount debtorBankAccount, DebtorAccount debtorAccountModel)
        {
            // The id comes from the JSON too, so an empty id in the page data turns this into a
            // new account in SaveBankAccount.
            debtorBankAccount.DebtorBankAccountId = debtorAccountModel.DebtorBankAccountId;
            debtorBankAccount.BankAccountNumber = debtorAccountModel.BankAccountNumber;
            debtorBankAccount.BankAccountType = debtorAccountModel.BankAccountType;
            debtorBankAccount.BankAccountDateOpen = debtorAccountModel.BankAccountDateOpen;
            debtorBankAccount.BankAccountDateClose = debtorAccountModel.BankAccountDateClose;
            debtorBankAccount.IsBankAccountClosed = debtorAccountModel.IsBankAccountClosed;
            debtorBankAccount.BankAccountPurpose = debtorAccountModel.BankAccountPurpose;
            debtorBankAccount.BankAccountStatus = debtorAccountModel.BankAccountStatus;
            debtorBankAccount.Notes = debtorAccountModel.Notes;
            //Таак. Создаём или ищем и модифицируем банк.            
            //Если не нашли - создаём новый
            BankInfo bankInformation = null;
            // Without a main bank no bank details are copied and the throw below fires, even if a
            // branch was given.
            if (debtorAccountModel.MainBank != null)
            {
                DebtorAccountHelper.FindOrCreateDebtorBank(debtorAccountModel.MainBank, null);

                if (debtorAccountModel.BranchBank != null)
                {
                    // The branch is found or created under the main bank. Its contact id must be a
                    // Guid here, or the Guid constructor throws.
                    DebtorAccountHelper.FindOrCreateDebtorBank(debtorAccountModel.BranchBank, new Guid(debtorAccountModel.MainBank.ContactId));
                    // When a branch is given, its details win over the main bank's for every bank
                    // field copied below.
                    bankInformation = debtorAccountModel.BranchBank;
                }
                else
                {
                    bankInformation = debtorAccountModel.MainBank;
                }
            }

            if (bankInformation == null)
            {
                throw new ArgumentNullException("Для создания счёта нужно указать банк");
            }

            debtorBankAccount.Address = bankInformation.Address;
            debtorBankAccount.Addressf = bankInformation.Addressf;
            debtorBankAccount.Bik = bankInformation.BIK;
            debtorBankAccount.BankContactId = bankInformation.ContactId;
            debtorBankAccount.BankName = bankInformation.Name;
            debtorBankAccount.Director = bankInformation.Director;
            debtorBankAccount.Inn = bankInformation.INN;
            debtorBankAccount.Korrschet = bankInformation.CorrespodentAccount;
            debtorBankAccount.Kpp = bankInformation.KPP;
            debtorBankAccount.Ogrn = bankInformation.OGRN;

        }

        /// <summary>
        /// Creates a new row for an account with no id. Otherwise it edits the matching row and
        /// keeps a snapshot of its previous values for the action log.
        /// </summary>
        private void SaveBankAccount(DebtorBankAccount debtorBankAccount)
        {
            DeptorAccountDS.DeptorAccountRow deptorAccountRow = null;
            DeptorAccountDS.DeptorAccountRow oldDeptorAccountRow = null;
            if(string.IsNullOrEmpty(debtorBankAccount.DebtorBankAccountId))
            {
                // The new row is added to the shared dataset, so the caller sees it even before
                // the event fires.
                deptorAccountRow = DeptorAccountBO.NewDeptorAccountRow(_deptorAccountDS);
                _deptorAccountDS.DeptorAccount.AddDeptorAccountRow(deptorAccountRow);
            }
            else
            {
                deptorAccountRow = _deptorAccountDS.DeptorAccount.FirstOrDefault(d => d.deptor_account_id == new Guid(debtorBankAccount.DebtorBankAccountId));
                if (deptorAccountRow == null)
                {
                    throw new ArgumentNullException("Заданый счёт не найден!");
                }
                // The snapshot is created from the table but never added to it, so it holds the
                // old values without becoming a row of its own. Cloning ItemArray copies the
                // values into this separate row.
                oldDeptorAccountRow = _deptorAccountDS.DeptorAccount.NewDeptorAccountRow();
                oldDeptorAccountRow.ItemArray = deptorAccountRow.ItemArray.Clone() as object[];
            }
            DebtorAccountHelper.FillDebtorRow(debtorBankAccount, deptorAccountRow, _debtorID);
            
            // Persists every pending change in the dataset, not only this row. That includes an
            // older account that TryCheckAccountDataDuplication demoted after the user confirmed.
            DeptorAccountBO.UpdateAll(_deptorAccountDS);
            
            // The old snapshot exists only on edits, so its presence picks EditRecord over
            // CreateRecord.
            ActionType actionType = oldDeptorAccountRow == null ? ActionType.CreateRecord : ActionType.EditRecord;
            ActionLogController.TrySaveDebtorBankAccountInfoInDB(
                _settingAccProcID,
                _userID,
                actionType,
                deptorAccountRow,
                oldDeptorAccountRow);
            //Строковое представление равно тупо гуиду счёта.
            debtorBankAccount.DebtorBankAccountId = deptorAccountRow.deptor_account_id.ToString();
        }

        /// <summary>
        /// Blocks moving an account away from purpose 2 or 3 when the matching accounting group
        /// already has transactions and no other account of the old purpose remains. Purpose 2 maps
        /// to the Makings group and 3 to the Mortgage group. Reached only when editing,
        /// so DebtorBankAccountId is set. long.Parse throws if the stored purpose is empty or
        /// non-numeric.
        /// </summary>
        private bool TryBlockSecurityDepositesPurpose()
        {
            var purpose = long.Parse(this.DebtorBankAccount.BankAccountPurpose);
            if (purpose == 2 || purpose == 3)
            {
                var filterGroup = AccountingGroupsEnum.Makings;
                if (purpose == 3)
                    filterGroup = AccountingGroupsEnum.Mortgage;

                // Takes the first accounting account in the group; only that account's
                // transactions are checked.
                var account = this._accountRows.Where(e => e.account_group == (int)filterGroup).FirstOrDefault();
                if (account != null)
                {
                    bool accountTransactionExist = AccountTransactionBO.CheckAccountTransactionsByAccountId(account.account_id);
                    if (accountTransactionExist)
                    {
                        // Other live accounts of the debtor that still carry the old purpose.
                        // Deleted rows and the account being edited are skipped.
                        var depositsOfCurrentPurpose = _deptorAccountDS.DeptorAccount
                            .Where(e => e.RowState != System.Data.DataRowState.Deleted && e.deptor_account_id != new Guid(this.DebtorBankAccount.DebtorBankAccountId))
                            .Where(e => !e.Isaccount_typeNull() && e.account_type == purpose).ToList();
                        // Example: an account with purpose 2 is changed to purpose 1, the Makings
                        // account has transactions, and no other row has type 2. The user is told
                        // why, and OkForm stops without saving.
                        if (depositsOfCurrentPurpose.Count == 0)
                        {
                            Alert.Info(this, $"Нельзя изменить назначение счета, так как в учетной группе {(purpose == 2 ? "для Задатков" : "Залоговый")} зарегистрированы денежные операции.");
                            return false;
                        }
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Only new accounts with purpose 3 produce a message. long.Parse throws if the purpose is
        /// empty or not a number.
        /// </summary>
        public void SendGoogleAnalitics()
        {
            if(IsNeedActionLogging())
            {
                if(long.Parse(this.DebtorBankAccount.BankAccountPurpose) == 3)
                {
                    var mortgageDebtorAccount = this._deptorAccountDS.DeptorAccount.Where(d => d.account_type == 3);
                    int mortgageSelectedCount = mortgageDebtorAccount.Count();
                    string gaMessage = string.Empty;
                    // With lookup, the single pledge row already counted is taken as the first.
                    // Without lookup, zero rows mean this is the first; any other count reports an
                    // additional account.
                    if ((_isLookup && mortgageSelectedCount == 1) || (!_isLookup && mortgageSelectedCount == 0))
                    {
                        gaMessage = "Добавление первого залогового счета";
                    }
                    else
                    {
                        gaMessage = "Добавление дополнительного залогового счета";
                    }
                    _debtorAccountBridge.SendGoogleAnalitics(gaMessage);
                }
            }


        }

        /// <summary>
        /// Reports the chosen purpose only for new accounts. An empty or non-numeric purpose sends
        /// nothing, and so does any purpose without a case below.
        /// </summary>
        public void SendDatamartStatistics()
        {
            if(IsNeedActionLogging())
            {
                if (!string.IsNullOrEmpty(this.DebtorBankAccount.BankAccountPurpose))
                {
                    int accountTypeID = -1;
                    if (int.TryParse(this.DebtorBankAccount.BankAccountPurpose, out accountTypeID))
                    {
                        switch ((DBCommon.AccountTypeEnum)accountTypeID)
                        {
                            case DBCommon.AccountTypeEnum.Earnest:
                                {
                                    _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountsSelectMakings);
                                }
                                break;
                            case DBCommon.AccountTypeEnum.Pledge:
                                {
                                    _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountsSelectMortgage);
                                    var mortgageDebtorAccount = this._deptorAccountDS.DeptorAccount.Where(d => d.account_type == 3);
                                    int mortgageSelectedCount = mortgageDebtorAccount.Count();
                                    // The notice statistic is added only when this pledge account
                                    // is not the first, using the same first-account counting as
                                    // SendGoogleAnalitics.
                                    if (!((!_isLookup && mortgageSelectedCount == 0) || (_isLookup && mortgageSelectedCount == 1)))
                                    {
                                        _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.psSpecialAccountOnNotice);
                                    }
                                }
                                break;
                            case DBCommon.AccountTypeEnum.ConfiscatedBuilding:
                                {
                                    _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountSelectedConfiscatedBuilding);
                                }
                                break;
                            case DBCommon.AccountTypeEnum.RewardAU:
                                {
                                    // This statistic is sent only when the bank's INN equals this
                                    // exact string. The ClaimsRepayments case uses the same check.
                                    if (this.DebtorBankAccount.Inn == "4401116480")
                                    {
                                        _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountSelectedRewardAU);
                                    }
                                    break;
                                }
                            case DBCommon.AccountTypeEnum.ClaimsRepayments:
                                {
                                    if (this.DebtorBankAccount.Inn == "4401116480")
                                    {
                                        _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountSelectedClaimsRepayment);
                                    }
                                }
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True for an account with no id, or whose id matches no row. Ids are compared as strings
        /// against Guid.ToString, so the stored id must use that same format to count as existing.
        /// </summary>
        private bool IsNeedActionLogging()
        {
            return string.IsNullOrEmpty(this.DebtorBankAccount.DebtorBankAccountId) ||
                    this._deptorAccountDS.DeptorAccount.FirstOrDefault(it => it.deptor_account_id.ToString() == this.DebtorBankAccount.DebtorBankAccountId) == null;
        }

        /// <summary>
        /// Настройки поиска банков по РБНК
        /// </summary>
        /// <returns></returns>
        public string GetRbnkBankOptions()
        {
            // The token is taken from licenseId, and searchAvailable stays true unless that
            // assignment fails.
            string token = string.Empty;
            bool searchAvailable = true;
            try
            {
                token = this.licenseId;
            }
            catch (Exception)
            {
                searchAvailable = false;
            }
            var rbnkLink = OBVEVO.Common.Settings.Instance.RbnkLink;
            var version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL;
            // %QUERY is left in place for the page to replace with the typed text. This URL has
            // its own result limit of 10, separate from MaxCount.
            var searchUrl = $"{rbnkLink}/api-ama.php?action=select.banks&query=%QUERY&options[limit]=10";

            // Support counts as active while the max support date is not earlier than the current
            // local time.
            var supportIsActive = this._maxSupportDate >= DateTime.Now;
            return JsonConvert.SerializeObject(new SearchSettings()
            {
                SearchUrl = searchUrl,
                SupportIsActive = supportIsActive,
                SearchAvailable = searchAvailable,
                Token = token,
                Version = version
            });
        }

        private bool TryCheckAccountDataDuplication(DebtorAccount model)
        {
            // An account number is a duplicate if any row already has it. When editing, the
            // account's own row is left out so saving it again does not count as a duplicate.
            var exsitAccRow = 
                _deptorAccountDS.DeptorAccount
                .OfType<DeptorAccountDS.DeptorAccountRow>()
                .Any(it => it.account == model.BankAccountNumber &&
                     (string.IsNullOrEmpty(model.DebtorBankAccountId) ? true : it.deptor_account_id.ToString() != model.DebtorBankAccountId)
                );
            if (exsitAccRow)
            {
                Alert.Warning(this, "Счёт с введенными реквизитами уже существует");
                return false;
            }

            // Convert.ToInt32 gives 0 for a null purpose. Values outside DBCommon.AccountTypeEnum skip the
            // single-account-per-purpose rule.
            var account_type = Convert.ToInt32(model.BankAccountPurpose);
            if (!Enum.IsDefined(typeof(DBCommon.AccountTypeEnum), account_type))
            {
                return true;
            }
            // Applies only to single-account purposes that some row already uses. If the edited
            // account is that row, it passes without a prompt.
            if (_pickedAccountTypes.Contains((DBCommon.AccountTypeEnum)account_type) &&
                _deptorAccountDS.DeptorAccount.OfType<DeptorAccountDS.DeptorAccountRow>().Any(it => it.account_type == account_type))
            {
                string message = GetConfirmMessageAccountType(account_type);
                // Only the first row with this purpose is checked or reassigned.
                var existingAccount = _deptorAccountDS.DeptorAccount.OfType<DeptorAccountDS.DeptorAccountRow>().FirstOrDefault(it => it.account_type == account_type);
                var bankInformation = (model.BranchBank ?? model.MainBank);
                if (bankInformation == null)
                {
                    // Without bank information the save is refused, and no message is shown.
                    return false;
                }
                else if (!String.IsNullOrEmpty(model.DebtorBankAccountId) && new Guid(model.DebtorBankAccountId) == existingAccount.deptor_account_id)
                {
                    return true;
                }
                else if (Alert.YesNo(this, string.Format(message, existingAccount.account, existingAccount.bank_fullname, model.BankAccountNumber, bankInformation.Name)))
                {
                    // Demotes the previous holder only in memory. The change reaches the database
                    // only when SaveBankAccount calls UpdateAll.
                    existingAccount.is_active = false;
                    existingAccount.account_type = 0;
                }
                else
                {
                    return false;
                }
            }
            return true;
        
        }
        public bool GetStartFromBlockDebtorAccount()
        {
            return this.StartFromBlockDebtorAccount;
        }
        /// <summary>
        /// Returns a string.Format template. Placeholders 0 and 1 are the existing account and its
        /// bank, 2 and 3 the new account and its bank. Unknown types get an empty template.
        /// </summary>
        private static string GetConfirmMessageAccountType(int column_)
        {
            switch (column_)
            {
                case (int)DBCommon.AccountTypeEnum.Main:
                    return "Основным счетом должника назначен счет {0} в {1}.\n" +
                            "Вы уверены, что хотите назначить как основной счет {2} в {3}?";
                case (int)DBCommon.AccountTypeEnum.Earnest:
                    return "Счетом для задатков назначен счет {0} в {1}.\n" +
                            "Назначить счёт для задатков {2} в {3}?";
                case (int)DBCommon.AccountTypeEnum.Pledge:
                    return "Залоговым счетом должника назначен счет {0} в {1}.\n" +
                            "Вы уверены, что хотите назначить как залоговый счет {2} в {3}?";
                case (int)DBCommon.AccountTypeEnum.RewardAU:
                    return "Счетом для резервирования вознаграждения АУ уже назначен счет {0} в {1}. " +
                            "Вы уверены, что хотите назначить как счет для вознаграждения АУ {2} в {3}?";
                case (int)DBCommon.AccountTypeEnum.ClaimsRepayments:
                    return "Счетом для удовлетворения требований кредиторов уже назначен счет {0} в {1}. " +
                            "Вы уверены, что хотите назначить как счет для удовлетворения требований кредиторов {2} в {3}?";
                case (int)DBCommon.AccountTypeEnum.ConfiscatedBuilding:
                    return "Счетом для распределения выручки от реализации единственного жилья уже назначен счет {0} в {1}.\n" +
                            "Назначить счет для распределения выручки от реализации единственного жилья {2} в {3}?";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Called from the page when the user chooses the blocked-by-state status; it only records
        /// a statistic.
        /// </summary>
        public void OnSelectBlockedStatus()
        {
            _debtorAccountBridge.SendDatamartStatistics(Interop.Datamart.DMStatisticSections.sa_SpecialAccountSelectedFromBlockedByState);
        }
        #endregion

        /// <summary>
        /// The form gets keys first because KeyPreview is on, so Escape cancels while focus is on
        /// the form.
        /// </summary>
        private void Form_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                CancelForm();
            }
        }
        /// <summary>
        /// Hooked to the browser's PreviewKeyDown, so Escape also closes the form while focus is
        /// inside the page.
        /// </summary>
        private void Form_KeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                CancelForm();
            }
        }

        /// <summary>
        /// Returns the JSON literal true or false for the page.
        /// </summary>
        public string GetCanContinue()
        {
            return JsonConvert.SerializeObject(this._canContinue);
        }

        public string GetIsCreateAccountForPaidClaims()
        {
            return JsonConvert.SerializeObject(this._isCreateAccountForPaidClaims);
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Exposes this ComVisible form to the page's script before navigating, so the page can
            // call these methods as soon as it loads.
            this.webBrowser.ObjectForScripting = this;
            this.webBrowser.Navigate(PathHelper.DebtorAccountPropsIndex);
        }

        /// <summary>
        /// Asks the bridge about the procedure picked by _settingAccProcID; the result comes from
        /// the bridge as is.
        /// </summary>
        public bool GetIsRDRI()
        {
            return _debtorAccountBridge.GetProcedureIsPhysical(this._settingAccProcID);
        }
    }
}
