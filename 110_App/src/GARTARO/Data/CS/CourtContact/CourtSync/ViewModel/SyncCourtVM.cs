/*
 * View model for the court sync dialog. On creation it takes the stored row count as the state
 * number, reads a page of incoming records for it, matches them to stored records by Phone, and
 * lists new or changed ones in Rows while keeping the records to write in _updatedCourt_info.
 * Synchronize writes those records, reloads stored data and clears both lists; Reset reads again
 * from state 0. The commands wrap these actions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Input;
using Accounts;
using App.Calendar2;
using App.Resources;
using App.Sync;

// ReSharper disable once CheckNamespace
namespace GARTARO.Data.CS.CourtContact.CourtSync.ViewModel
{
    /// <summary>
    /// Контекст данных формы синхронизации ИП
    /// </summary>
    public class SyncCourtVM : ViewModelBase
    {
        public const int DefaultCount = 0;

        private readonly Form _form;

        private readonly CourtSyncService _tacSyncCourt;
        private readonly PagedRecordReader _incomeAdapter;

        private int _courtYear;

        /// <summary>
        /// Kept in step with Rows: both receive an entry together and are cleared together.
        /// </summary>
        private readonly List<AccountRecord> _updatedCourt_info = new List<AccountRecord>();
        private ObservableCollection<IEntityProperties> _messageCollection = new ObservableCollection<IEntityProperties>();

        /// <summary>
        /// Входящие сообщения
        /// </summary>
        public ObservableCollection<IEntityProperties> Rows
        {
            get { return _messageCollection; }
            set
            {
                _messageCollection = value;
                RaisePropertyChanged("Messages");
            }
        }

        /// <summary>
        /// Номер последнего состояния
        /// </summary>
        public int SelectedCount
        {
            // The state number passed to ReadPage; the constructor sets it from the stored count
            // and Reset sets it to 0.
            get { return _courtYear; }
            set
            {
                _courtYear = value;
                RaisePropertyChanged("SelectedYear");
            }
        }

        public SyncCourtVM(Form form, IDbConnection conn, string url)
        {
            _form = form;
            _tacSyncCourt = new CourtSyncService(conn);
            _incomeAdapter = new PagedRecordReader(url);

            var id = _tacSyncCourt.GetMachineLastState();
            // A count that does not fit in int leaves currentId at 0, so 3000000000 reads from
            // state 0.
            int.TryParse(id.ToString(), out var currentId);
            SelectedCount = currentId;

            // Must follow the line above, since loading reads _courtYear.
            LoadDataFromIncome();
        }

        public void CloseOwner()
        {
            _form.Close();
        }

        public void Synchronize()
        {
            // A save for DocumentCode.CourtSync is queued on the shared cache before any database
            // write.
            ControlPersonCache.GetInstance().QueueSave(StringTable.ao(), StringTable.ao(), StringTable.ao(), DocumentCode.CourtSync);

            //  отправляем состояние сообщений
            _tacSyncCourt.UpdateSyncCourt(_updatedCourt_info);
            // Order matters: existing rows are updated by Phone first, records with an empty Id
            // are inserted next, then Reload re-reads so the inserted rows are matched on the next
            // load.
            AddChanegs(_updatedCourt_info);
            _tacSyncCourt.Reload();

            // Cleared so a second Synchronize does not resend the same records.
            _updatedCourt_info.Clear();
            Rows.Clear();
        }

        private void AddChanegs(IEnumerable<AccountRecord> courtInfos)
        {
            if (courtInfos == null || courtInfos.Any() == false)
                return;
            // Only records whose Id is Guid.Empty are inserted; the others were handled by
            // UpdateSyncCourt.
            var localVoided = courtInfos.Where(x => x.Id == Guid.Empty);
            if (!localVoided.Any())
                return;
            var localTable = new dsCourt();
            foreach (var local in localVoided)
            {
                // Records without a Phone are skipped, since loading ignores such rows and all
                // matching is by Phone.
                if (!string.IsNullOrEmpty(local.Phone))
                {
                    var newRow = localTable.SyncCourtIncomeData.NewSyncCourtIncomeDataRow();
                    newRow.Id = Guid.NewGuid();
                    // Tags the row with this machine's id, which the count and load queries filter
                    // on.
                    newRow.MachineId = CourtDataAccess.SyncId;
                    newRow.Name = local.Name;
                    newRow.Email = local.Email;
                    newRow.Phone = local.Phone;
                    newRow.Address = local.Address;
                    newRow.City = local.City;
                    newRow.Language = local.Language;
                    newRow.Country = local.Country;
                    newRow.PostalCode = local.PostalCode;
                    newRow.Region = local.Region;
                    newRow.Flags = local.Flags;
                    newRow.Notes = local.Notes;
                    newRow.EntryId = Guid.NewGuid();
                    localTable.SyncCourtIncomeData.AddSyncCourtIncomeDataRow(newRow);
                }
            }
            // If every candidate lacked a Phone, no insert is made.
            if (localTable.SyncCourtIncomeData.Any())
            {
                _tacSyncCourt.InsertSyncCourt(localTable);
            }
        }

        /// <summary>
        /// Очищает коллекцию
        /// </summary>
        public void Reset()
        {
            SelectedCount = 0;

            _updatedCourt_info.Clear();
            Rows.Clear();

            LoadDataFromIncome();
        }

        /// <summary>
        /// Загружает данные из входящей бд
        /// </summary>
        private void LoadDataFromIncome()
        {
            // Nothing is listed if the page is empty.
            var incoming = _incomeAdapter.ReadPage(_courtYear);
            if (!incoming.Any())
                return;

            // A deferred query, so each FirstOrDefault below re-runs the mapping over the loaded
            // rows.
            var existingInfo = _tacSyncCourt.GetSyncCourt();

            foreach (var income in incoming)
            {
                // If several stored rows share a Phone, the first one wins.
                var existing = existingInfo.FirstOrDefault(x => x.Phone == income.Phone);
                if (existing == null)
                {
                    AddMessage(income);
                }
                else
                {
                    UpdateMessages(income, existing);
                }
            }
        }

        /// <summary>
        /// Добавляет запись в коллекцию
        /// </summary>
        /// <param name="newRow"></param>
        private void AddMessage(AccountRecord newRow)
        {
            // Records without a Phone are neither listed nor saved.
            if (string.IsNullOrEmpty(newRow.Phone)) return;

            _updatedCourt_info.Add(newRow);

            // Invalid makes the converter show the addition text; Value is Guid.Empty because the
            // record is not yet stored.
            Rows.Add(new SyncRow
            {
                Key = newRow.Name,
                Flags = ViewFlags.Invalid,
                Value = Guid.Empty
            });
        }

        private void UpdateMessages(AccountRecord newRow, AccountRecord existingRow)
        {
            // Flags is always copied but does not count as a change by itself.
            existingRow.Flags = newRow.Flags;
            var changes = ViewFlags.None;

            // A difference in any of these four fields sets Visible and copies all four.
            if (existingRow.Region != newRow.Region ||
                existingRow.PostalCode != newRow.PostalCode ||
                existingRow.Country != newRow.Country ||
                existingRow.Language != newRow.Language)
            {
                changes |= ViewFlags.Visible;

                existingRow.Region = newRow.Region;
                existingRow.PostalCode = newRow.PostalCode;
                existingRow.Country = newRow.Country;
                existingRow.Language = newRow.Language;

            }

            if (existingRow.Notes != newRow.Notes)
            {
                changes |= ViewFlags.Focused;
                existingRow.Notes = newRow.Notes;

            }

            // With no change the record is neither listed nor queued for saving.
            if (changes == 0)
            {
                return;
            }

            _updatedCourt_info.Add(existingRow);

            Rows.Add(new SyncRow
            {
                Key = newRow.Name,
                Flags = changes,
                Value = newRow.Id
            });
        }

        #region Commands
        /// <summary>
        /// Закрывает окно
        /// </summary>
        public ICommand CloseCommand
        {
            // Each command is created on first access and cached in the fields below; the command
            // parameter is ignored.
            get { return _cancelCommand ?? (_cancelCommand = new RelayCommand(x => CloseWindow())); }
        }

        /// <summary>
        /// Отправка изменений
        /// </summary>
        public ICommand SyncCommand
        {
            get { return _sendCommand ?? (_sendCommand = new RelayCommand(x => SendMessages())); }
        }

        /// <summary>
        /// Сбрасывает изменения и заново загружает данные
        /// </summary>
        public ICommand RefreshCommand
        {
            get { return _reloadCommand ?? (_reloadCommand = new RelayCommand(x => ReloadMessages())); }
        }

        #endregion

        #region Commands impl

        private void CloseWindow()
        {
            CloseOwner();
        }

        private void SendMessages()
        {
            Synchronize();
        }

        private void ReloadMessages()
        {
            Reset();
        }
        #endregion Commands impl

        #region Commands
        private ICommand _sendCommand = null;
        private ICommand _cancelCommand = null;
        private ICommand _reloadCommand = null;
        #endregion
    }
}
