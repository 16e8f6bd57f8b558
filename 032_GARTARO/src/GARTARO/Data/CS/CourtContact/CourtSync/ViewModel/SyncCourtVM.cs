/*
 * View model behind the court sync dialog. It fetches courts from a remote service for the current
 * revision and matches them by INN against local courts. New courts and changed courts go into one
 * queue, and each also gets a preview line. Construction reads the local maximum revision and
 * builds this preview. The Update command merges the queue, inserts the new courts and reloads,
 * and UpdateByZeroRevision rebuilds the preview from revision zero. The queue and CourtsInfoLines
 * are filled together and cleared together, so the preview matches what Update writes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using GARTARO.Data.CS.CourtContact.CourtSync.Common;
using OBVEVO.Data;
using GARTARO.Data.CS.CourtContact.Dataset;
using GARTARO.Data.CS.CourtContact.Model;
using App.DataExchange;
using App.DebtorContacts;
using DebtorAccounts;
using Interop.Datamart;

namespace GARTARO.Data.CS.CourtContact.CourtSync.ViewModel
{
    public class SyncCourtVM : BaseNotifyPropertyChanged
    {
        /// <summary>
        /// Revision used when the preview is rebuilt from scratch; FillCourtsInfoLines passes it to
        /// the service in place of the local maximum.
        /// </summary>
        public const int ZERO_REVISION = 0;

        private readonly Form _owner;
        private readonly CourtContactService _dbAdapter;
        private readonly CourtFetcher _servicesAdapter;
        /// <summary>
        /// Courts Update will write: remote court objects missing locally, and local court objects
        /// already patched with remote values.
        /// </summary>
        private readonly List<Court> _courtChangedList = new List<Court>();
        private int _curRevision;
        private ObservableCollection<IInfoLine> _courtsInfoLines = new ObservableCollection<IInfoLine>();
        private ICommand _closeCommand;
        private ICommand _updateCommand;
        private ICommand _updateByZeroRevisionCommand;

        public SyncCourtVM(Form form, IDbConnection connection, string rrasUrl)
        {
            _owner = form;
            _dbAdapter = new CourtContactService(connection);
            _servicesAdapter = new CourtFetcher(rrasUrl);
            int revision;
            // The maximum revision is parsed via its text, so any returned type whose text is an
            // integer works; if parsing fails, revision is 0, equal to ZERO_REVISION.
            int.TryParse(_dbAdapter.GetMaxRevision().ToString(), out revision);
            CurRevision = revision;
            FillCourtsInfoLines();
        }

        /// <summary>
        /// Text блока
        /// </summary>
        public ObservableCollection<IInfoLine> CourtsInfoLines
        {
            get { return _courtsInfoLines; }
            set
            {
                _courtsInfoLines = value;
                OnPropertyChanged("CourtsInfoLines");
            }
        }

        /// <summary>
        /// Текущая ревизия справочника "Суды" в локальной базе
        /// </summary>
        public int CurRevision
        {
            get { return _curRevision; }
            set { _curRevision = value; OnPropertyChanged("CurRevision"); }
        }

        /// <summary>
        /// Закрыть форму
        /// </summary>
        public void CloseForm()
        {
            _owner.Close();
        }

        /// <summary>
        /// Обновить суды
        /// </summary>
        public void UpdateCourts()
        {
            // статистика по обновлению справочника "Суды"
            DMStatisticSender.Instance.SendStatistic("", "", "", DMStatisticSections.SPR_COURT_UPDATE);

            // Запишем изменения в БД.
            _dbAdapter.MergeCourtModels(_courtChangedList);

            // Добавить новые суды
            UpdateRevision(_courtChangedList);

            _dbAdapter.Reload();

            // Clearing comes last, so an exception in any write or in the reload leaves the queue
            // and preview in place.
            _courtChangedList.Clear();
            _courtsInfoLines.Clear();
        }

        /// <summary>
        /// Добавить новые суды
        /// </summary>
        /// <param name="courts"></param>
        private void UpdateRevision(IEnumerable<Court> courts)
        {
            // Only queued courts whose Id is the empty Guid become new rows here; the rest are
            // left to MergeCourtModels.
            if (courts == null || !courts.Any())
                return;

            var existCourts = courts.Where(court => court.Id == default(Guid));
            if (!existCourts.Any())
                return;

            CourtDS ds = new CourtDS();
            foreach (Court existCourt in existCourts)
            {
                // ИНН не должен быть пустым
                if (string.IsNullOrEmpty(existCourt.INN))
                    continue;

                CourtDS.CourtRow courtRow = ds.Court.NewCourtRow();
                // Each inserted row gets fresh court_id and sync_id Guids, and type_id is the
                // fixed court type from CourtContactDao.
                courtRow.court_id = Guid.NewGuid();
                courtRow.type_id = CourtContactDao.CourtTypeId;
                courtRow.name = existCourt.Name;
                courtRow.shortname = existCourt.ShortName;
                courtRow.inn = existCourt.INN;
                courtRow.ogrn = existCourt.OGRN;
                courtRow.kpp = existCourt.KPP;
                courtRow.a_address = existCourt.Address;
                courtRow.city = existCourt.City;
                courtRow.region1 = existCourt.Region;
                courtRow.post_index = existCourt.PostIndex;
                courtRow.revision = existCourt.Revision;
                courtRow.number_prefix = existCourt.NumberPrefix;
                courtRow.sync_id = Guid.NewGuid();
                ds.Court.AddCourtRow(courtRow);
            }

            // SaveCourts runs only if at least one row had a non-empty INN, so a batch without any
            // INN writes nothing.
            if (ds.Court.Any())
                _dbAdapter.SaveCourts(ds);
        }

        /// <summary>
        /// Обновить ревизию по УЭС
        /// </summary>
        public void ClearRevisionAndUpdateCourtsList()
        {
            // The queue and preview are emptied before refilling, otherwise FillCourtsInfoLines
            // would append duplicates; setting CurRevision also refreshes its bound display.
            CurRevision = ZERO_REVISION;
            _courtChangedList.Clear();
            _courtsInfoLines.Clear();
            FillCourtsInfoLines();
        }

        /// <summary>
        /// Сравним записи.
        /// </summary>
        private void FillCourtsInfoLines()
        {
            // An empty service result leaves the preview untouched and skips the local database
            // read.
            IEnumerable<Court> fsspCourts = _servicesAdapter.GetCourts(_curRevision);
            if (!fsspCourts.Any())
                return;

            var courts = _dbAdapter.GetCourts();
            foreach (Court fsspCourt in fsspCourts)
            {
                // Matching is by INN alone, and the first local match wins; a null remote INN
                // matches a local court whose INN is also null.
                var localCourt = courts.FirstOrDefault(court => court.INN == fsspCourt.INN);
                if (localCourt == null)
                {
                    AddCourt(fsspCourt);
                }
                else
                {
                    UpdateCourt(fsspCourt, localCourt);
                }
            }
        }

        /// <summary>
        /// Добавить суд
        /// </summary>
        private void AddCourt(Court court)
        {
            // Courts without INN are neither queued nor shown, matching the INN check in
            // UpdateRevision.
            if (string.IsNullOrEmpty(court.INN))
                return;

            _courtChangedList.Add(court);

            _courtsInfoLines.Add(new CourtRowVM
            {
                Name = court.Name,
                Changes = Changes.NeedAdd,
                Id = Guid.Empty
            });
        }

        /// <summary>
        /// Обновить данные по суду
        /// </summary>
        private void UpdateCourt(Court court, Court localCourt)
        {
            // Обновим ревизию, для исключения срабатывания триггера в БД
            localCourt.Revision = court.Revision;

            // Only the address group and the number prefix are compared, so this method never sets
            // the Name or INN flags; e.g. a new city alone gives Changes.Address and copies all
            // four address fields.
            Changes courtChanges = Changes.None;

            // Обновление адреса
            if (localCourt.PostIndex != court.PostIndex
                || localCourt.Region != court.Region
                || localCourt.City != court.City
                || localCourt.Address != court.Address)
            {
                courtChanges |= Changes.Address;

                localCourt.PostIndex = court.PostIndex;
                localCourt.Region = court.Region;
                localCourt.City = court.City;
                localCourt.Address = court.Address;
            }

            if (localCourt.NumberPrefix != court.NumberPrefix)
            {
                courtChanges |= Changes.NumberPrefix;
                localCourt.NumberPrefix = court.NumberPrefix;
            }

            if (courtChanges == Changes.None)
                return;

            // The patched local object is queued rather than the remote one, so the merge keeps
            // the local Id, while the preview line shows the remote court's Name and Id.
            _courtChangedList.Add(localCourt);

            _courtsInfoLines.Add(new CourtRowVM
            {
                Name = court.Name,
                Changes = courtChanges,
                Id = court.Id
            });
        }

        #region Ссылки на функции их биндинга

        /// <summary>
        /// Закрыть форму
        /// </summary>
        public ICommand Close
        {
            // Each command is created on first access and cached, so bindings always get the same
            // instance.
            get { return _closeCommand ?? (_closeCommand = new Command(() => CloseForm())); }
        }

        /// <summary>
        /// Обновить суды
        /// </summary>
        public ICommand Update
        {
            get { return _updateCommand ?? (_updateCommand = new Command(() => UpdateCourts())); }
        }

        /// <summary>
        /// Обновить суды с нулевой ревизией
        /// </summary>
        public ICommand UpdateByZeroRevision
        {
            get { return _updateByZeroRevisionCommand ?? (_updateByZeroRevisionCommand = new Command(() => ClearRevisionAndUpdateCourtsList())); }
        }

        #endregion Ссылки на функции их биндинга

    }
}
