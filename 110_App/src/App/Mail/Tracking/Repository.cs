/*
 * Keeps a database table of representatives in step with records read from a remote RecordsClient,
 * and serves reads and searches. The constructor builds a TableAdapter on the given connection and
 * loads a static cache of client records that every Repository instance shares. GetAll reads the
 * table, and Search streams client matches. SaveChanges merges the cache into the table inside one
 * transaction: matched rows are overwritten, unmatched rows are deleted, leftover cached records
 * are added, and a single TableAdapter.Update call sends all of it. RecordExtensions holds the
 * mappings into CompanyDetails and the helper that appends a row with the next id.
 */
using System.Collections.Generic;
using System.Linq;
using GARTARO.Settings;
using Addresses;
using AmaCore;
using App.DocumentScanning;
using App.Resources;
using log4net;

namespace App.Mail.Tracking
{
    /// <summary>
    /// Файловый коннектор для работы с таблицей представителей с ТТС.
    /// </summary>
    public class Repository
    {
        private readonly System.Data.IDbConnection _connection;
        private readonly TableAdapter _tableAdapter;
        private const int MaxResults = 10;

        /// <summary>
        /// Static, so one load serves every instance; it is only refilled by a constructor while it
        /// is null or empty.
        /// </summary>
        private static IEnumerable<DetailedRecord> _cachedRecords;
        private readonly RecordsClient _client = new RecordsClient(AppConfig.Instance().SupportFax);
        private readonly ILog _log = LogManager.GetLogger(typeof(Repository));

        public Repository(System.Data.IDbConnection connection)
        {
            _connection = connection;
            _tableAdapter = new TableAdapter(_connection);
            // A null or empty cache makes every new instance try the load again, so a failed or
            // empty read is retried later.
            if (_cachedRecords != null && _cachedRecords.Count() != 0)
            {
                return;
            }

            // A failure is logged and swallowed, and the cache keeps its previous value;
            // SaveChanges then does nothing while the cache is still null or empty.
            try
            {
                _cachedRecords = _client.ReadLastSequence();
            }
            catch (System.Exception ex)
            {
                _log.Error(StringTable.CpW(), ex);
            }
        }

        /// <summary>
        /// Метод получения списка представителей независимо от объекта.
        /// </summary>
        /// <returns>Список представителей.</returns>
        public IEnumerable<CompanyDetails> GetAll()
        {
            // Each call queries the table again without a transaction; only the identity, name,
            // INN, BIK and address fields are copied, with Id turned into a string.
            return _tableAdapter.Fetch().Representatives.Select(row => new CompanyDetails
            {
                Id = row.Id.ToString(),
                FullName = row.FullName,
                ShortName = row.ShortName,
                Bik = row.Bik,
                Inn = row.Inn,
                FullAddress = row.FullAddress,
                Address = row.Address
            });
        }

        /// <summary>
        /// Метод получения списка представителей по объекту.
        /// </summary>
        /// <param name="query">Объект поиска.</param>
        /// <param name="includeParent">Флаг дополнительного поиска представителей.</param>
        /// <returns>Список представителей.</returns>
        public IEnumerable<CompanyDetails> Search(string query, bool includeParent = true)
        {
            // Search is an iterator, so no client call happens until the result is enumerated; the
            // parent lookup runs only after every direct result has been consumed and only when
            // includeParent is true; duplicates between the two lists are not removed.
            DetailedRecord[] records = _client.FindCodes(query, 10);
            foreach (DetailedRecord record in records)
            {
                yield return record.ToRecord();
            }
            records = null;
            if (includeParent)
            {
                DetailedRecord[] parentRecords = _client.FindCodesByParent(query, StringTable.ao(), 10);
                foreach (DetailedRecord parentRecord in parentRecords)
                {
                    yield return parentRecord.ToRecord();
                }
                parentRecords = null;
            }
        }

        /// <summary>
        /// Метод выгрузки представителей. Если представитель присутствует в списке представителей ТТС из файлового кеша, то он обновляется в таблице представителей.
        /// Если его нет - он добавляется на удаление.
        /// Оставшиеся представители из файлового кэша выгружаютяс как новые.
        /// </summary>
        public void SaveChanges()
        {
            // Without this guard an empty cache would leave every table row unmatched, and all of
            // them would be deleted.
            if (_cachedRecords == null || _cachedRecords.Count() <= 0)
            {
                return;
            }
            // Declared outside the using so the catch block can reach it.
            System.Data.IDbTransaction transaction = null;
            try
            {
                using (transaction = _connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted))
                {
                    // Reading through the same transaction makes the read and the later writes one
                    // unit.
                    var dataSet = _tableAdapter.Fetch(transaction);
                    // A mutable copy: each matched record is removed, so it updates at most one
                    // row, and whatever is left at the end is inserted as new.
                    var pending = _cachedRecords.Select(RecordExtensions.ToRecord).ToList();
                    List<System.Data.DataRow> rowsToDelete = [];
                    using (var enumerator = dataSet.Representatives.GetEnumerator())
                    {
                        while (enumerator.MoveNext())
                        {
                            var row = enumerator.Current;
                            // When both BIKs are non-empty a row matches on BIK or INN; otherwise
                            // only INN counts, e.g. a row with empty Bik and Inn "7701" matches
                            // the first candidate whose Inn is "7701", whatever its Bik.
                            var match = pending.FirstOrDefault(candidate => !string.IsNullOrEmpty(row.Bik) && !string.IsNullOrEmpty(candidate.Bik) ? candidate.Bik == row.Bik || candidate.Inn == row.Inn : candidate.Inn == row.Inn);
                            if (match != null)
                            {
                                // Every field is overwritten, INN and BIK included, so the row's
                                // identifiers follow the cached record.
                                row.FullName = match.FullName;
                                row.ShortName = match.ShortName;
                                row.Inn = match.Inn;
                                row.Ogrn = match.Ogrn;
                                row.Okpo = match.Okpo;
                                row.PersonName = match.PersonName;
                                row.Address = match.Address;
                                row.FullAddress = match.FullAddress;
                                row.Region = match.Region;
                                row.Bik = match.Bik;
                                pending.Remove(match);
                            }
                            else
                            {
                                rowsToDelete.Add(row);
                            }
                        }
                    }
                    // New rows are added before any row is marked deleted, because AddRecord reads
                    // every row's Id to find the maximum, and reading a column of a Deleted row
                    // throws in ADO.NET.
                    pending.ForEach(dataSet.AddRecord);
                    rowsToDelete.ForEach(deletedRow => deletedRow.Delete());
                    // One Update sends modified, deleted and added rows together; Commit runs only
                    // if it returns without throwing.
                    _tableAdapter.Update(dataSet, transaction);
                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // The transaction is still null when BeginTransaction itself threw, so there is
                // nothing to roll back.
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw ex;
            }
        }
    }

    public static class RecordExtensions
    {
        /// <summary>
        /// FullName and ShortName both come from Code, Address and FullAddress both from
        /// ReferenceAlternate, and Region is empty; Id and Okpo are not set.
        /// </summary>
        public static CompanyDetails ToRecord(this DetailedRecord record)
        {
            return new CompanyDetails
            {
                FullName = record.Code,
                ShortName = record.Code,
                Inn = record.Category, // Реестровый номер представителя 
                Ogrn = record.CategoryAlternate, // Дата регистрации
                Bik = record.CodeAlternate,
                PersonName = record.Notes,
                Address = record.ReferenceAlternate,
                FullAddress = record.ReferenceAlternate,
                Region = string.Empty
            };
        }

        /// <summary>
        /// Address is joined from postal code, region, city and street; FullAddress and PersonName
        /// are left unset.
        /// </summary>
        public static CompanyDetails ToRecordFromEntity(this global::CreditorRegistry.BankContactCollection.ContactRow contact)
        {
            return new CompanyDetails
            {
                Id = contact.Id.ToString(),
                FullName = contact.Inn, // Инн
                ShortName = contact.IsIndividual() || string.IsNullOrEmpty(contact.Ogrnip) ? contact.Inn : contact.Ogrnip,// ОГРНИП. Если ОГРНИП не указан или физическое лицо - берем Инн
                Inn = contact.RegistryNumber, // Номер РСУ
                Ogrn = contact.Ogrn,
                Region = contact.Region,
                Address = TextUtils.JoinParts(contact.PostalCode, contact.Region, contact.City, contact.Street, TextUtils.JoinMode.Standard),
                Bik = contact.Bik,
                CorrespondentAccount = contact.CorrespondentAccount
            };
        }

        /// <summary>
        /// Метод добавления представителя. Идентификатор генерируется автоматически. Так как добавление происходит каждый раз в один экземпляр, таблица умеет обновлять Max.
        /// </summary>
        public static void AddRecord(this RepresentativeDataSet dataSet, CompanyDetails record)
        {
            // The id is the largest existing Id plus one, or 1 for an empty table; with ids 3 and
            // 7 the new row gets 8, and since the row joins the table the next call gives 9.
            RepresentativeDataSet.RepresentativeRow row = dataSet.Representatives.NewRepresentativeRow();
            row.Id = dataSet.Representatives.Select(existing => existing.Id).DefaultIfEmpty(0).Max() + 1;
            row.FullName = record.FullName;
            row.ShortName = record.ShortName;
            row.Inn = record.Inn;
            row.Ogrn = record.Ogrn;
            row.Okpo = record.Okpo;
            row.PersonName = record.PersonName;
            row.Address = record.Address;
            row.FullAddress = record.FullAddress;
            row.Region = record.Region;
            row.Bik = record.Bik;
            // The row enters the table in the Added state, which is what makes the adapter's
            // insert command send it.
            dataSet.Representatives.AddRepresentativeRow(row);
        }
    }
}
