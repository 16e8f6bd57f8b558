/*
 * Backs a bank details form for a debtor record: a factory builds the editor, which creates or
 * loads a MandateRecord through AccountService and exposes it and its parts as change-notifying
 * properties for binding. Bank lookups go through a BankRepository whose two registered callbacks
 * clear and then refill the Banks list, and choosing a bank rebuilds StructuredDetails from it. On
 * save, IsReloadRequired decides whether StructuredDetails or DetailsSource becomes the record's
 * Details, and IsNewRecord copies the billing address over the contact address. An exception
 * during loading or saving disposes the owner form and the repository, then is rethrown wrapped.
 * The constructor is private, so every instance comes from CreateWithOwner, CreateFromRecord or
 * CreateFromId.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.DebtorWorkers.Models;
using App.Data4;
using App.DebtDialogs;
using App.Resources;
using App.Sync;

namespace App.Data5
{
    public class BankDetailsEditor : INotifyPropertyChanged, IDisposable
    {
        /// <summary>
        /// Public field set from outside the class; Close calls it without a null check, while
        /// Dispose skips it when it is null or already disposed.
        /// </summary>
        public Form OwnerForm;

        // Признак совпадения адресов записи
        private bool isNewRecord;

        // Коллекция вариантов для выбора
        private ObservableCollection<ProviderRecord> bankOptions;

        // Коллекция данных о банках
        private ObservableCollection<Bank> banks;

        // Словарь значений из справочника
        private Dictionary<string, string> settingsDictionary;

        /// <summary>
        /// Filterable view over SettingsDictionary, created on first read with the key from
        /// StringTable.SettingsViewKey.
        /// </summary>
        private SearchableCollection<KeyValuePair<string, string>> settingsView;

        /// <summary>
        /// Built exactly like settingsView over the same dictionary, but as a separate instance, so
        /// replacing one view leaves the other untouched.
        /// </summary>
        private SearchableCollection<KeyValuePair<string, string>> secondarySettingsView;

        // Запись с данными о банке
        private MandateRecord record;

        // Идентификатор записи
        private Guid id;

        // Структурированная информация о банке
        private StructedBankDetails structuredDetails;

        /// <summary>
        /// Details object that TrySave stores in the record when IsReloadRequired is false.
        /// </summary>
        private DocumentDetails detailsSource;

        /// <summary>
        /// Creates, reads and saves account records over the shared DbConnectionManager connection
        /// opened in the constructor.
        /// </summary>
        private AccountService accountService;

        /// <summary>
        /// Every factory sets this to the negation of its isEditable argument.
        /// </summary>
        private bool isLocked;

        /// <summary>
        /// Bank lookup source; Dispose disposes it, so the editor owns it.
        /// </summary>
        private BankRepository dataSource;

        // запись БИК'a
        public Bank SelectedBank2;
        /// <summary>
        /// Chooses what TrySave stores as Details: true means StructuredDetails, false means
        /// DetailsSource. Reset sets it true, LoadRecord copies it from Details.IsLoaded, and
        /// CreateFromRecord leaves it false.
        /// </summary>
        private bool isReloadRequired;
        /// <summary>
        /// CreateWithOwner sets this true and CreateFromRecord sets it false; CreateFromId leaves
        /// the default false.
        /// </summary>
        private bool isDetailsLoaded;

        #region Constructor

        /// <summary>
        /// Runs before any factory assigns id or Record, so the repository and its callbacks exist
        /// before Reset or LoadRecord use the service.
        /// </summary>
        private BankDetailsEditor()
        {
            Presenter = new EditDialogViewModel(this);
            IDbConnection connection = DbConnectionManager.Connection;
            accountService = new AccountService(connection);
            DataSource = new BankRepository(connection);
            // Both handlers are named OnBankSearch; the compiler picks the overload matching each
            // delegate type, the one-argument method for ItemEventHandler and the two-argument
            // method for CompletedEventHandler.
            DataSource.SetDataItem(new AsyncLoader<string, Bank, BankViewModel>.ItemEventHandler(OnBankSearch));
            DataSource.SetDataItem(new AsyncLoader<string, Bank, BankViewModel>.CompletedEventHandler(OnBankSearch));
        }

        #endregion Constructor

        // Начало поиска банков: очищаем список найденных
        private void OnBankSearch(object sender)
        {
            // Clearing the existing collection keeps the same instance, so bound controls see the
            // removal through its collection notifications rather than a property change.
            Banks.Clear();
        }

        // Обработка события завершения получения данных о банках
        private void OnBankSearch(object sender, BankViewModel result)
        {
            // Banks is replaced only when the result reports changes and GetChanges is not null;
            // otherwise it keeps its current contents, which may be empty after the clear above.
            if (result.HasChanges() && result.GetChanges() != null)
            {
                // Записываем полученный список банков в качестве списка значений
                // автодополнения поля "Банк"
                Banks = new ObservableCollection<Bank>(result.GetChanges());
            }
        }

        #region Properties

        public BankRepository DataSource
        {
            get { return dataSource; }
            set { dataSource = value; OnPropertyChanged(nameof(DataSource)); }
        }

        /// <summary>
        /// Коллекция вариантов для выбора
        /// </summary>
        public ObservableCollection<ProviderRecord> BankOptions
        {
            get
            {
                // Built once from BuildBankOptions and cached; the setter raises no change
                // notification.
                if (bankOptions == null)
                {
                    bankOptions = new ObservableCollection<ProviderRecord>(BuildBankOptions());
                }
                return bankOptions;
            }

            set { bankOptions = value; }
        }

        /// <summary>
        /// Выбранный банк
        /// </summary>
        public Bank SelectedBank
        {
            get { return SelectedBank2; }
            // Writing the public SelectedBank2 field directly bypasses both the notification and
            // the rebuild done here.
            set
            {
                SelectedBank2 = value;
                OnPropertyChanged(nameof(SelectedBank));
                // A non-null bank yields a fresh StructedBankDetails filled from its Identifier,
                // IsDeleted and Kind; null clears StructuredDetails, whose getter then returns a
                // new empty object.
                if (SelectedBank2 != null)
                {
                    StructedBankDetails bankDetails = new StructedBankDetails();
                    bankDetails.AccountHolder = SelectedBank2.Identifier;
                    bankDetails.SortCode = SelectedBank2.IsDeleted;
                    bankDetails.BranchName = SelectedBank2.Kind;
                    StructuredDetails = bankDetails;
                    return;
                }
                StructuredDetails = null;
            }
        }

        /// <summary>
        /// Коллекция данных о банках
        /// </summary>
        public ObservableCollection<Bank> Banks
        {
            get
            {
                // Created on first read, so Banks never returns null and OnBankSearch can always
                // clear it.
                if (banks == null)
                {
                    banks = new ObservableCollection<Bank>();
                }
                return banks;
            }

            set { banks = value; OnPropertyChanged(nameof(Banks)); }
        }

        /// <summary>
        /// Словарь значений из справочника
        /// </summary>
        public Dictionary<string, string> SettingsDictionary
        {
            get
            {
                // Loaded from EntryCatalog on first read and cached; assigning null makes the next
                // read load it again.
                if (settingsDictionary == null)
                {
                    settingsDictionary = GetSettingsDictionary();
                }
                return settingsDictionary;
            }

            set { settingsDictionary = value; }
        }

        public SearchableCollection<KeyValuePair<string, string>> SettingsView
        {
            get
            {
                if (settingsView == null)
                {
                    // Reading this also triggers the SettingsDictionary load if it has not
                    // happened yet.
                    settingsView = new SearchableCollection<KeyValuePair<string, string>>(SettingsDictionary, StringTable.SettingsViewKey());
                }
                return settingsView;
            }
            set
            {
                settingsView = value;
                OnPropertyChanged(nameof(SettingsView));
            }
        }

        public SearchableCollection<KeyValuePair<string, string>> SecondarySettingsView
        {
            get
            {
                if (secondarySettingsView == null)
                {
                    secondarySettingsView = new SearchableCollection<KeyValuePair<string, string>>(SettingsDictionary, StringTable.SettingsViewKey());
                }
                return secondarySettingsView;
            }

            set
            {
                secondarySettingsView = value;
                OnPropertyChanged(nameof(SecondarySettingsView));
            }
        }

        public bool IsReloadRequired
        {
            get { return isReloadRequired; }
            set { isReloadRequired = value; }
        }

        public bool IsDetailsLoaded
        {
            get { return isDetailsLoaded; }
            set { isDetailsLoaded = value; }
        }

        public bool IsNewRecord
        {
            get { return isNewRecord; }
            set
            {
                isNewRecord = value;
                OnPropertyChanged(nameof(IsNewRecord));
            }
        }

        public PostalAddress RecordState
        {
            // Both accessors cast Record to DebtorRecord, so they throw InvalidCastException for
            // any other MandateRecord type and NullReferenceException while Record is null.
            get { return ((DebtorRecord)Record).ContactAddress; }
            set
            {
                ((DebtorRecord)Record).ContactAddress = value;
                OnPropertyChanged(nameof(RecordState));
            }
        }

        /// <summary>
        /// Запись с данными о банке
        /// </summary>
        public MandateRecord Record
        {
            get { return record; }
            set
            {
                record = value;
                OnPropertyChanged(nameof(Record));
            }
        }

        /// <summary>
        /// Структурированная информация о банке
        /// </summary>
        public StructedBankDetails StructuredDetails
        {
            get
            {
                // Never returns null: assigning null only makes the next read produce a fresh
                // empty object, which Reset relies on.
                if (structuredDetails == null)
                {
                    structuredDetails = new StructedBankDetails();
                }
                return structuredDetails;
            }

            set { structuredDetails = value; OnPropertyChanged(nameof(StructuredDetails)); }
        }

        public DocumentDetails DetailsSource
        {
            get
            {
                if (detailsSource == null)
                {
                    detailsSource = new DocumentDetails();
                }
                return detailsSource;
            }

            set { detailsSource = value; OnPropertyChanged(nameof(StructuredDetails)); }
        }

        public EditDialogViewModel Presenter { get; private set; }

        public bool IsLocked
        {
            get { return isLocked; }
            set
            {
                isLocked = value;
                OnPropertyChanged(nameof(IsLocked));
            }
        }

        #endregion Properties

        #region Methods

        private Dictionary<string, string> GetSettingsDictionary()
        {
            return EntryCatalog.GetEntryLookup();
        }

        /// <summary>
        /// Формирование списка вариантов, упорядоченного по наименованию
        /// </summary>
        /// <returns></returns>
        public static IEnumerable<ProviderRecord> BuildBankOptions()
        {
            // Nineteen fixed options; Guid.Parse throws FormatException if any id string is not a
            // valid GUID.
            ProviderRecord[] options =
            {
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId01()), Name = StringTable.BankOptionName01() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId02()), Name = StringTable.BankOptionName02() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId03()), Name = StringTable.BankOptionName03() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId04()), Name = StringTable.BankOptionName04() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId05()), Name = StringTable.BankOptionName05() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId06()), Name = StringTable.BankOptionName06() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId07()), Name = StringTable.BankOptionName07() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId08()), Name = StringTable.BankOptionName08() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId09()), Name = StringTable.BankOptionName09() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId10()), Name = StringTable.BankOptionName10() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId11()), Name = StringTable.BankOptionName11() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId12()), Name = StringTable.BankOptionName12() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId13()), Name = StringTable.BankOptionName13() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId14()), Name = StringTable.BankOptionName14() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId15()), Name = StringTable.BankOptionName15() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId16()), Name = StringTable.BankOptionName16() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId17()), Name = StringTable.BankOptionName17() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId18()), Name = StringTable.BankOptionName18() },
                new ProviderRecord { ProviderId = Guid.Parse(StringTable.BankOptionId19()), Name = StringTable.BankOptionName19() }
            };
            // OrderBy is deferred, so sorting runs each time the result is enumerated; BankOptions
            // enumerates it once into its collection.
            return options.OrderBy(option => option.Name);
        }

        /// <summary>
        /// Сохранение данных о банке
        /// </summary>
        public bool TrySave()
        {
            try
            {
                // For example, after Reset IsReloadRequired is true and StructuredDetails is
                // stored; for an editor from CreateFromRecord it is false and DetailsSource is
                // stored.
                if (IsReloadRequired)
                {
                    ((DebtorRecord)Record).Details = StructuredDetails;
                }
                else
                {
                    ((DebtorRecord)Record).Details = DetailsSource;
                }
                // When set, the contact address is overwritten with the billing address just
                // before the record is sent to the service.
                if (IsNewRecord)
                {
                    ((DebtorRecord)Record).ContactAddress = ((DebtorRecord)Record).BillingAddress;
                }
                // An empty identifier goes through UpdateAccount, whose returned record replaces
                // Record; if that record carries a non-empty identifier, the next TrySave takes
                // the SaveAccount branch instead. A null result reports failure without touching
                // Record.
                if (Record.Identifier == Guid.Empty)
                {
                    MandateRecord savedRecord = accountService.UpdateAccount(Record);
                    if (savedRecord == null)
                    {
                        return false;
                    }
                    Record = savedRecord;
                    return true;
                }
                return accountService.SaveAccount(Record);
            }
            catch (Exception ex)
            {
                // The form and repository are disposed before the wrapped exception is thrown, so
                // after a failed save the editor no longer has a usable form or repository.
                Dispose();
                throw new Exception("Ошибка при сохранении данных формы BankAddWindow", ex);
            }
        }

        /// <summary>
        /// Создание новой записи о банке
        /// </summary>
        public void Reset()
        {
            // CreateAccount receives the id the factory stored; clearing both detail objects makes
            // their getters hand out fresh empty ones, and IsReloadRequired true makes TrySave
            // store StructuredDetails.
            Record = accountService.CreateAccount(id);
            DetailsSource = null;
            StructuredDetails = null;
            IsReloadRequired = true;
        }

        /// <summary>
        /// Копирование данных записи в поля формы ввода для
        /// корректировки
        /// </summary>
        /// <param name="recordId">Идентификатор записи</param>
        private void LoadRecord(Guid recordId)
        {
            try
            {
                // Record must be assigned first, since every following step reads its Details and
                // addresses.
                Record = accountService.GetAccount(recordId);
                IsReloadRequired = Record.Details.IsLoaded;
                // The as cast yields null when Details is not a StructedBankDetails, in which case
                // the getter supplies an empty object.
                StructuredDetails = Record.Details as StructedBankDetails;
                if (IsReloadRequired)
                {
                    Bank bank = new Bank();
                    bank.Label = StructuredDetails.IsLoaded;
                    bank.AccountNumber = StructuredDetails.SortCode;
                    bank.Code = StructuredDetails.BranchName;
                    // Assigning SelectedBank replaces StructuredDetails again, with a new object
                    // built by its setter from this bank.
                    SelectedBank = bank;
                }
                DetailsSource = Record.Details as DocumentDetails;
                // When both addresses are empty the method stops here and IsNewRecord keeps its
                // current value.
                if (((DebtorRecord)Record).BillingAddress.IsEmpty && ((DebtorRecord)Record).ContactAddress.IsEmpty)
                {
                    return;
                }
                // Equal billing and contact addresses set IsNewRecord true, and ContactAddress is
                // then set to the billing address through RecordState so bound controls are
                // notified.
                IsNewRecord = ((DebtorRecord)Record).BillingAddress.Equals(((DebtorRecord)Record).ContactAddress);
                if (IsNewRecord)
                {
                    RecordState = ((DebtorRecord)Record).BillingAddress;
                }
            }
            catch (Exception ex)
            {
                // As in TrySave, a failure disposes the form and repository before rethrowing, so
                // CreateFromId returns no editor.
                Dispose();
                throw new Exception("Ошибка при копировании данных в поля формы BankAddWindow", ex);
            }
        }

        /// <summary>
        /// Закрытие окна
        /// </summary>
        public void Close()
        {
            // OwnerForm must have been assigned; there is no null check here.
            OwnerForm.Close();
        }

        #endregion Methods

        #region IDisposable Members

        /// <summary>
        /// Закрытие окна
        /// </summary>
        public void Dispose()
        {
            // The form is disposed only when present and not yet disposed, so repeated calls leave
            // it alone.
            if (OwnerForm != null && !OwnerForm.IsDisposed)
            {
                OwnerForm.Dispose();
            }

            // DataSource is disposed unconditionally, once per Dispose call.
            DataSource.Dispose();
        }

        #endregion IDisposable Members

        #region Factory

        /// <summary>
        /// Получение свойств формы "Карточка банка" для добавления банка
        /// </summary>
        /// <returns></returns>
        public static BankDetailsEditor CreateWithOwner(Guid id, Guid structureId, bool isEditable)
        {
            // id is set in the initializer before Reset because Reset passes it to CreateAccount.
            BankDetailsEditor editor = new BankDetailsEditor() { id = id };
            editor.IsDetailsLoaded = true;
            editor.Reset();
            ((EntityBase)editor.Record).Identifier = structureId;
            editor.IsLocked = !isEditable;
            return editor;
        }

        /// <summary>
        /// Получение свойств формы "Карточка банка" для корректировки
        /// и просмотра данных о банке
        /// </summary>
        /// <returns></returns>
        public static BankDetailsEditor CreateFromRecord(MandateRecord bankRecord, bool isEditable)
        {
            // No service read happens here; the passed record is used as is, and DetailsSource is
            // taken from it only when its Details is a DocumentDetails, otherwise the getter
            // returns a new empty one.
            BankDetailsEditor editor = new BankDetailsEditor() { id = bankRecord.ContactAddress };
            editor.IsDetailsLoaded = false;
            editor.Record = bankRecord;
            editor.IsLocked = !isEditable;
            if (bankRecord.Details is DocumentDetails)
            {
                editor.DetailsSource = bankRecord.Details as DocumentDetails;
            }
            return editor;
        }

        /// <summary>
        /// Получение свойств формы "Карточка банка" по идентификатору записи
        /// </summary>
        /// <returns></returns>
        public static BankDetailsEditor CreateFromId(Guid recordId, bool isEditable)
        {
            BankDetailsEditor editor = new BankDetailsEditor();
            // LoadRecord must run before id is read, because id comes from the loaded record.
            editor.LoadRecord(recordId);
            editor.id = editor.Record.ContactAddress;
            editor.IsLocked = !isEditable;
            return editor;
        }

        #endregion Factory

        #region INotifyPropertyChanged

        /// <summary>
        /// Событие уведомления об изменении свойства
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Уведомление об изменении свойства
        /// </summary>
        /// <param name="prop"></param>
        private void OnPropertyChanged(string prop = "")
        {
            // With no subscribers nothing happens; the default argument raises the event with an
            // empty property name.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        #endregion INotifyPropertyChanged
    }
}
