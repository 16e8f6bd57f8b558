/*
 * View model behind a worker properties form, tracking a Worker model, its bank details,
 * addresses, region pickers and bank search. The constructor is private, so instances come only
 * from the three static factories: CreateByDebtorId starts an empty worker for a debtor,
 * CreateByWorker wraps an existing object, and CreateById loads one through WorkerBO. Results from
 * BankSearcher replace SearchResults, and choosing SelectedBank rebuilds StructedBankDetails from
 * it. SaveWorker writes the details chosen by IsStructed into the model and then creates or
 * updates the worker; a failure there or while loading disposes the window and the searcher before
 * rethrowing.
 */
using GARTARO.Data.CS.DebtorWorkers.BO;
using GARTARO.Data.CS.DebtorWorkers.Commands;
using GARTARO.Data.CS.DebtorWorkers.Models;
using GARTARO.Data.CS.DebtorWorkers.Search;
using OBVEVO.Common.Validation;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.DebtorWorkers.WorkerProps
{
    public class WorkerPropsViewModel : INotifyPropertyChanged, IDisposable
    {
        #region Поля

        /// <summary>
        /// Assigned by the caller after construction; Close needs it to be set, and Dispose
        /// disposes it if it is still alive.
        /// </summary>
        public Form CurrentWindow;
        private bool _isEqualAddress = false;
        private ObservableCollection<Passport> _passports = null;
        private ObservableCollection<Bank> _searchResults = null;
        private Dictionary<string, string> _regions = null;
        private ComboBoxFinder<KeyValuePair<string, string>> _currentRegionsFinder = null;
        private ComboBoxFinder<KeyValuePair<string, string>> _postRegionsFinder = null;
        private Worker _model = null;
        /// <summary>
        /// Debtor the worker belongs to; CreateWorker reads it to build an empty worker.
        /// </summary>
        private Guid _debtorId;

        private StructedBankDetails _structedBankDetails = null;
        private NonStructedBankDetails _nonStructedBankDetails = null;

        private WorkerBO workerBO;

        private bool _supportIsNotActive;

        private BankSearcher _bankSearcher = null;

        #endregion Поля

        #region Конструктор

        /// <summary>
        /// WorkerBO and BankSearcher share the global connection DB.g_Connection; the searcher's
        /// events are wired here, and the searcher is released in Dispose.
        /// </summary>
        private WorkerPropsViewModel()
        {
            Commands = new WorkerPropsCommands(this);

            var connection = DB.g_Connection;

            workerBO = new WorkerBO(connection);

            BankSearcher = new BankSearcher(connection);
            BankSearcher.OnComplete += _dbBankSearcher_OnComplete;
            BankSearcher.OnClear += BankSearcher_OnClear;
        }

        /// <summary>
        /// Clears the existing collection in place, creating it first through the getter if needed,
        /// so bound views see the removal without a property change.
        /// </summary>
        private void BankSearcher_OnClear(object sender)
        {
            SearchResults.Clear();
        }

        /// <summary>
        /// A finished search with results swaps in a new collection and raises SearchResults; an
        /// unfinished or null result leaves the previous list shown.
        /// </summary>
        private void _dbBankSearcher_OnComplete(object sender, BankResultArgs res)
        {
            if (res.IsDone && res.Results != null)
            {
                SearchResults = new ObservableCollection<Bank>(res.Results);
            }
        }

        #endregion Конструктор

        #region Свойства

        public BankSearcher BankSearcher
        {
            get => _bankSearcher;
            set
            {
                _bankSearcher = value;
                OnPropertyChanged("BankSearcher");
            }
        }

        /// <summary>
        /// Built once from GetAllPassports on first read; the setter raises no change notification.
        /// </summary>
        public ObservableCollection<Passport> Passports
        {
            get
            {
                if (_passports == null)
                {
                    _passports = new ObservableCollection<Passport>(GetAllPassports());
                }
                return _passports;
            }
            set { _passports = value; }
        }

        /// <summary>
        /// Выбранный банк
        /// </summary>
        public Bank _selectedBank;

        /// <summary>
        /// Setting a bank replaces StructedBankDetails with a new object carrying its name,
        /// correspondent account and BIK; setting null clears it, after which the getter hands out
        /// a fresh empty object.
        /// </summary>
        public Bank SelectedBank
        {
            get => _selectedBank;
            set
            {
                _selectedBank = value;
                OnPropertyChanged(nameof(SelectedBank));
                if (_selectedBank != null)
                {
                    StructedBankDetails = new StructedBankDetails()
                    {
                        Name = _selectedBank.Name,
                        CorrespondentAccount = _selectedBank.CorrespondentAccount,
                        BIK = _selectedBank.BIK
                    };
                }
                else
                {
                    StructedBankDetails = null;
                }
            }
        }

        public ObservableCollection<Bank> SearchResults
        {
            get
            {
                if (_searchResults == null)
                {
                    _searchResults = new ObservableCollection<Bank>();
                }
                return _searchResults;
            }
            set
            {
                _searchResults = value;
                OnPropertyChanged(nameof(SearchResults));
            }
        }
        #region Регионы
        /// <summary>
        /// Loaded once on first read; both region finders are built over this same dictionary.
        /// </summary>
        public Dictionary<string, string> Regions
        {
            get
            {
                if (_regions == null)
                {
                    _regions = GetAllRegions();
                }
                return _regions;
            }
            set { _regions = value; }
        }

        /// <summary>
        /// Built lazily over Regions, with the string "Value" as the second argument.
        /// </summary>
        public ComboBoxFinder<KeyValuePair<string, string>> CurrentRegionsFinder
        {
            get
            {
                if (_currentRegionsFinder == null)
                {
                    _currentRegionsFinder = new ComboBoxFinder<KeyValuePair<string, string>>(Regions, "Value");
                }
                return _currentRegionsFinder;
            }
            set
            {
                _currentRegionsFinder = value;
                OnPropertyChanged("CurrentRegionsFinder");
            }
        }
        /// <summary>
        /// Built the same way as CurrentRegionsFinder but kept as a separate instance.
        /// </summary>
        public ComboBoxFinder<KeyValuePair<string, string>> PostRegionsFinder
        {
            get
            {
                if (_postRegionsFinder == null)
                {
                    _postRegionsFinder = new ComboBoxFinder<KeyValuePair<string, string>>(Regions, "Value");
                }
                return _postRegionsFinder;
            }
            set
            {
                _postRegionsFinder = value;
                OnPropertyChanged("PostRegionsFinder");
            }
        }
        #endregion Регионы

        #region Реквизиты
        /// <summary>
        /// Chooses which details object SaveWorker stores; it is set without change notification.
        /// </summary>
        public bool IsStructed { get; set; }
        #endregion Реквизиты

        /// <summary>
        /// True only for workers started through CreateByDebtorId; CreateByWorker sets it to false,
        /// and CreateById leaves the default false.
        /// </summary>
        public bool CanDoNew { get; set; }

        /// <summary>
        /// Равен ли фактический адрес почтовому адресу
        /// </summary>
        public bool IsEqualAddress
        {
            get => _isEqualAddress;
            set
            {
                _isEqualAddress = value;
                OnPropertyChanged("IsEqualAddress");
            }
        }
        /// <summary>
        /// Почтовый адрес
        /// </summary>
        public Address PostAddress
        {
            // Reads and writes the model directly, so Model must be set before this property is
            // used.
            get => Model.PostAddress;
            set
            {
                Model.PostAddress = value;
                OnPropertyChanged("PostAddress");
            }
        }

        /// <summary>
        /// Работник 
        /// </summary>
        public Worker Model
        {
            get => _model;
            set
            {
                _model = value;
                OnPropertyChanged("Model");
            }
        }

        /// <summary>
        /// Never returns null, because a missing object is created empty on read. The setter raises
        /// a change with an empty name, which tells listeners that all properties may have changed.
        /// </summary>
        public StructedBankDetails StructedBankDetails
        {
            get
            {
                if (_structedBankDetails == null)
                {
                    _structedBankDetails = new StructedBankDetails();
                }
                return _structedBankDetails;
            }
            set
            {
                _structedBankDetails = value;
                OnPropertyChanged("");
            }
        }

        /// <summary>
        /// Uses the same lazy creation and all-properties notification as StructedBankDetails.
        /// </summary>
        public NonStructedBankDetails NonStructedBankDetails
        {
            get
            {
                if (_nonStructedBankDetails == null)
                {
                    _nonStructedBankDetails = new NonStructedBankDetails();
                }
                return _nonStructedBankDetails;
            }
            set
            {
                _nonStructedBankDetails = value;
                OnPropertyChanged("");
            }
        }

        /// <summary>
        /// Created in the constructor with a reference back to this view model.
        /// </summary>
        public WorkerPropsCommands Commands { get; private set; }

        /// <summary>
        /// The factories store the inverse of their supportIsActive argument here.
        /// </summary>
        public bool SupportIsNotActive
        {
            get => _supportIsNotActive;
            set
            {
                _supportIsNotActive = value;
                OnPropertyChanged("SupportIsNotActive");
            }
        }

        #endregion Свойства

        #region Методы

        /// <summary>
        /// Получить словарь регионов и областей
        /// </summary>
        private Dictionary<string, string> GetAllRegions()
        {
            // Returns whatever RegionAddressDictionary.AllAddressRegionDictionary yields; Regions
            // caches the result.
            return RegionAddressDictionary.AllAddressRegionDictionary;
        }

        /// <summary>
        /// Получить список паспортов
        /// </summary>
        public static IEnumerable<Passport> GetAllPassports()
        {
            // A fixed list of document types with fixed ids. The result is ordered by TypeName,
            // and because OrderBy is deferred, each enumeration sorts again.
            var result = new Passport[]
            {
                new Passport{PassportId = Guid.Parse("0000012C-0000-0000-0000-000000000000"), TypeName = "Паспорт гражданина РФ"},
                new Passport{PassportId = Guid.Parse("0000012D-0000-0000-0000-000000000000"), TypeName = "Заграничный паспорт гражданина РФ"},
                new Passport{PassportId = Guid.Parse("0000012E-0000-0000-0000-000000000000"), TypeName = "Паспорт СССР"},
                new Passport{PassportId = Guid.Parse("0000012F-0000-0000-0000-000000000000"), TypeName = "Заграничный паспорт СССР"},
                new Passport{PassportId = Guid.Parse("00000130-0000-0000-0000-000000000000"), TypeName = "Свидетельство о рождении"},
                new Passport{PassportId = Guid.Parse("00000131-0000-0000-0000-000000000000"), TypeName = "Удостоверение личности офицера"},
                new Passport{PassportId = Guid.Parse("00000132-0000-0000-0000-000000000000"), TypeName = "Справка об освобождении"},
                new Passport{PassportId = Guid.Parse("00000133-0000-0000-0000-000000000000"), TypeName = "Паспорт Минморфлота"},
                new Passport{PassportId = Guid.Parse("00000134-0000-0000-0000-000000000000"), TypeName = "Военный билет солдата"},
                new Passport{PassportId = Guid.Parse("00000135-0000-0000-0000-000000000000"), TypeName = "Дипломатический паспорт"},
                new Passport{PassportId = Guid.Parse("00000136-0000-0000-0000-000000000000"), TypeName = "Иностранный паспорт"},
                new Passport{PassportId = Guid.Parse("00000137-0000-0000-0000-000000000000"), TypeName = "Свидетельство о регистрации и ходатайстве"},
                new Passport{PassportId = Guid.Parse("00000138-0000-0000-0000-000000000000"), TypeName = "Вид на жительство"},
                new Passport{PassportId = Guid.Parse("00000139-0000-0000-0000-000000000000"), TypeName = "Удостоверение беженца в РФ"},
                new Passport{PassportId = Guid.Parse("0000013A-0000-0000-0000-000000000000"), TypeName = "Временное удостоверение личности"},
                new Passport{PassportId = Guid.Parse("0000013B-0000-0000-0000-000000000000"), TypeName = "Паспорт моряка"},
                new Passport{PassportId = Guid.Parse("0000013C-0000-0000-0000-000000000000"), TypeName = "Военный билет офицера запаса"},
                new Passport{PassportId = Guid.Parse("0000013D-0000-0000-0000-000000000000"), TypeName = "Иной документ, выданный органом МВД"},
                new Passport{PassportId = Guid.Parse("0000013E-0000-0000-0000-000000000000"), TypeName = "Неизвестный документ"}
            }.OrderBy(t => t.TypeName);
            return result;
        }

        /// <summary>
        /// Returns true when the create or update succeeds, and false when creation yields null or
        /// the update returns false.
        /// </summary>
        public bool SaveWorker()
        {
            try
            {
                // The bank details and the post address are written into the model first, so the
                // stored worker reflects the form's current choices.
                if (IsStructed)
                {
                    Model.BankDetails = StructedBankDetails;
                }
                else
                {
                    Model.BankDetails = NonStructedBankDetails;
                }
                if (IsEqualAddress)
                {
                    Model.PostAddress = Model.CurrentAddress;
                }

                // An empty WorkerId marks a worker not yet stored; after creation, the returned
                // object replaces Model and raises its change.
                if (Model.WorkerId == Guid.Empty)
                {
                    var result = workerBO.CreateWorker(Model);
                    if (result == null)
                    {
                        return false;
                    }
                    else
                    {
                        Model = result;
                        return true;
                    }
                }
                return workerBO.UpdateWorker(Model);
            }
            catch (Exception e)
            {
                // Disposes the window and the bank searcher before the wrapped exception reaches
                // the caller.
                Dispose();
                throw new Exception("Возникла ошибка при сохранении данных работника", e);
            }
        }

        /// <summary>
        /// Needs _debtorId to be set beforehand. Setting both detail objects to null makes their
        /// getters create fresh empty ones, and a new worker starts in structured mode.
        /// </summary>
        public void CreateWorker()
        {
            Model = workerBO.GetEmptyWorker(_debtorId);
            NonStructedBankDetails = null;
            StructedBankDetails = null;
            IsStructed = true;
        }

        /// <summary>
        /// Loads the worker and spreads its bank details and addresses over the view model's
        /// properties; errors dispose the view model and are rethrown wrapped.
        /// </summary>
        private void ReadWorker(Guid workerId)
        {
            try
            {
                Model = workerBO.GetWorkerById(workerId);

                IsStructed = Model.BankDetails.IsStructed;
                // The as-casts leave the non-matching details property null, so its getter later
                // supplies an empty object.
                StructedBankDetails = Model.BankDetails as StructedBankDetails;
                if (IsStructed)
                {
                    // Setting SelectedBank in turn replaces StructedBankDetails with a new object
                    // holding just these three fields.
                    SelectedBank = new Bank()
                    {
                        Name = StructedBankDetails.Name,
                        CorrespondentAccount = StructedBankDetails.CorrespondentAccount,
                        BIK = StructedBankDetails.BIK
                    };
                }
                NonStructedBankDetails = Model.BankDetails as NonStructedBankDetails;

                // When both addresses are empty, IsEqualAddress stays false.
                if (Model.CurrentAddress.IsEmptyModel && Model.PostAddress.IsEmptyModel)
                {
                    return;
                }
                // The result depends on how Address implements Equals.
                IsEqualAddress = Model.CurrentAddress.Equals(Model.PostAddress);
                if (IsEqualAddress)
                {
                    PostAddress = Model.CurrentAddress;
                }
            }
            catch (Exception e)
            {
                Dispose();
                throw new Exception("Возникла ошибка при получении данных работника", e);
            }
        }

        #endregion Методы

        /// <summary>
        /// Expects CurrentWindow to have been assigned.
        /// </summary>
        public void Close()
        {
            CurrentWindow.Close();
        }

        /// <summary>
        /// Disposes the window only if it exists and is not already disposed; the bank searcher is
        /// disposed unconditionally.
        /// </summary>
        public void Dispose()
        {
            if (CurrentWindow != null && !CurrentWindow.IsDisposed)
            {
                CurrentWindow.Dispose();
            }
            BankSearcher.Dispose();
        }

        public static WorkerPropsViewModel CreateByDebtorId(Guid debtorId, Guid contactId, bool supportIsActive)
        {
            // The object initializer sets _debtorId before CreateWorker reads it.
            var viewModel = new WorkerPropsViewModel()
            {
                _debtorId = debtorId,
                CanDoNew = true
            };
            viewModel.CreateWorker();
            viewModel.Model.ContactId = contactId;
            viewModel.SupportIsNotActive = !supportIsActive;
            return viewModel;
        }

        public static WorkerPropsViewModel CreateByWorker(Worker worker, bool supportIsActive)
        {
            // Uses the passed worker object as the model. The worker's bank details are copied into
            // the view model, and IsStructed is set only for structured details.
            var viewModel = new WorkerPropsViewModel()
            {
                _debtorId = worker.DebtorId,
                CanDoNew = false
            };
            // Unlike CreateById, this path leaves SelectedBank null and IsEqualAddress false, and
            // the detail properties reference the same objects the worker holds.
            viewModel.Model = worker;
            viewModel.SupportIsNotActive = !supportIsActive;

            if (worker.BankDetails is NonStructedBankDetails)
            {
                viewModel.NonStructedBankDetails = worker.BankDetails as NonStructedBankDetails;
            }
            else if (worker.BankDetails is StructedBankDetails)
            {
                viewModel.IsStructed = true;
                viewModel.StructedBankDetails = worker.BankDetails as StructedBankDetails;
            }
            return viewModel;
        }

        public static WorkerPropsViewModel CreateById(Guid workerId, bool supportIsActive)
        {
            // If ReadWorker throws, the new instance has already been disposed, and the wrapped
            // exception propagates from here.
            var viewModel = new WorkerPropsViewModel();
            viewModel.ReadWorker(workerId);
            // The debtor id is taken from the loaded model, since only the worker id is given.
            viewModel._debtorId = viewModel.Model.DebtorId;
            viewModel.SupportIsNotActive = !supportIsActive;
            return viewModel;
        }


        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The default empty name signals that all properties changed.
        /// </summary>
        private void OnPropertyChanged(string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
