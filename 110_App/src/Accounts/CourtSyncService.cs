using System.Collections.Generic;
using System.Data;
using System.Linq;

// ReSharper disable once CheckNamespace
namespace Accounts
{
    /// <summary>
    /// Keeps one loaded copy of this machine's stored rows; updates change that copy and write it
    /// back, so call Reload afterwards to see the database state.
    /// </summary>
    internal class CourtSyncService
    {
        private readonly CourtDataAccess _dataAccess;
        private dsCourt _data;

        public CourtSyncService(IDbConnection conn)
        {
            _dataAccess = new CourtDataAccess(conn);
            // The constructor already queries the database, so it fails early if the connection
            // cannot be used.
            _data = LoadData();
        }

        /// <summary>
        /// Запрос для получения номера последней выгрузка с машины, принимающей изменения
        /// </summary>
        /// <returns>Номер последней выгрузки</returns>
        public long GetMachineLastState()
        {
            return _dataAccess.CountRows();
        }

        /// <summary>
        /// Переносит изменения записей в сохраненные данные ИП и обновляет их
        /// </summary>
        /// <param name="records">Измененные записи</param>
        public void UpdateSyncCourt(IEnumerable<AccountRecord> records)
        {
            // Records are matched by Phone. When phones repeat, only the first matching record is
            // used, and a stored row with no match is left unchanged.
            foreach (var row in _data.SyncCourtIncomeData)
            {
                var record = records.FirstOrDefault(x => x.Phone == row.Phone);
                if (record != null)
                {
                    row.Language = record.Language;
                    row.Country = record.Country;
                    row.PostalCode = record.PostalCode;
                    row.Region = record.Region;
                    row.Flags = record.Flags;
                    row.Notes = record.Notes;
                }
            }
            // Writes only the rows edited above; new records (Id empty) go through InsertSyncCourt
            // instead.
            _dataAccess.Update(_data);
        }

        /// <summary>
        /// Добавляет данные ИП
        /// </summary>
        /// <param name="def">Данные реквизитов ИП</param>
        public void InsertSyncCourt(dsCourt def)
        {
            _dataAccess.Insert(def);
        }

        /// <summary>
        /// Возвращает существующие данные ИП
        /// </summary>
        /// <returns></returns>
        public IEnumerable<AccountRecord> GetSyncCourt()
        {
            // Rows with a null or empty Phone are left out because Phone is the only key used for
            // matching. The query runs lazily again on each enumeration.
            return _data.SyncCourtIncomeData
                .Where(x => !x.IsPhoneNull() && !string.IsNullOrEmpty(x.Phone))
                .Select(x => RecordMappers.ToAccountRecord(x));
        }

        /// <summary>
        /// Перезагружает сохраненные данные ИП
        /// </summary>
        public void Reload()
        {
            _data = LoadData();
        }

        private dsCourt LoadData()
        {
            var data = new dsCourt();
            // Delete fills the new data set with this machine's stored rows; it does not remove
            // anything.
            _dataAccess.Delete(data);
            return data;
        }
    }
}
