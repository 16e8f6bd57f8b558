/*
 * Keeps the MajorBank table in step with the list of major banks returned by the rbnk service
 * client, and offers bank lookups. The constructor loads that list into a static cache shared by
 * all instances. RefreshMajorBanks matches the stored rows to the cached list inside one
 * transaction. It rewrites matched rows, adds rows for banks not yet stored and deletes the rest,
 * then saves everything through the table adapter's Update. GetBankInfoForRequest reads the stored
 * rows, while FindBankByQuery asks the service directly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using log4net;
using gartaro.valvinia.rbnk;
using OBVEVO.Data;
using GARTARO.Data.CS.MajorBank.Model;
using OBVEVO.Common;

namespace GARTARO.Data.CS.MajorBank.BO
{
    public class MajorBankBO
    {
        private readonly IDbConnection _connection;

        private readonly BuildingData.MajorBankTableAdapter _tableAdapter;

        private const int MaxSearchResults = 10;

        /// <summary>
        /// Static, so one load serves every instance; it stays null until a service call succeeds.
        /// </summary>
        private static IEnumerable<Кредитная_организация> _majorBanks;

        private Client _client = new Client(OBVEVO.Common.Settings.Instance.RbnkLink);

        private readonly ILog _log = LogManager.GetLogger(typeof(MajorBankBO));

        public MajorBankBO(IDbConnection connection)
        {
            _connection = connection;
            _tableAdapter = new BuildingData.MajorBankTableAdapter(_connection);
            // The load is retried on each construction while the cache is empty. A service failure
            // is only logged, so construction still succeeds and RefreshMajorBanks then returns
            // without doing anything.
            if (_majorBanks == null || _majorBanks.Count() == 0)
            {
                try
                {
                    _majorBanks = _client.Получить_список_крупных_банков_РФ();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при получении списка крупных банков от сервиса rbnk: ", ex);
                }
            }
        }

        public IEnumerable<MajorBankModel> GetBankInfoForRequest()
        {
            // Fetch runs when this method is called, but the conversion to models runs each time
            // the result is enumerated. OGRN, OKPO, FIO and Region are not copied into the models.
            return _tableAdapter.Fetch().MajorBank.Select((MajorBankDS.MajorBankRow g) => new MajorBankModel
            {
                Id = g.major_bank_id.ToString(),
                FullName = g.fullname,
                ShortName = g.shortname,
                BIK = g.bik,
                INN = g.inn,
                AddressFull = g.address_full,
                Address = g.address
            });
        }

        /// <summary>
        /// As an iterator this makes no service call until enumerated, and it repeats the calls on
        /// every enumeration. It yields up to MaxSearchResults banks and then, when withBranches is
        /// true, up to MaxSearchResults branches, so at most 20 models.
        /// </summary>
        public IEnumerable<MajorBankModel> FindBankByQuery(string query, bool withBranches = true)
        {
            Кредитная_организация[] array = _client.Найти_банки_по_строке_поиска(query, MaxSearchResults);
            foreach (Кредитная_организация bank in array)
            {
                yield return bank.GetBankModel();
            }

            if (withBranches)
            {
                Кредитная_организация[] array2 = _client.Найти_филиалы_банка_по_строке_поиска(query, "", MaxSearchResults);
                Кредитная_организация[] array3 = array2;
                foreach (Кредитная_организация branch in array3)
                {
                    yield return branch.GetBankModel();
                }
            }
        }

        public void RefreshMajorBanks()
        {
            // With no cached list there is nothing to compare against, and the table is left
            // untouched.
            if (_majorBanks == null || _majorBanks.Count() <= 0)
            {
                return;
            }

            IDbTransaction transaction = null;
            try
            {
                transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                {
                    // The rows are read inside the same transaction that later writes them.
                    MajorBankDS ds = _tableAdapter.Fetch(transaction);
                    List<MajorBankModel> modelsToUpdate = _majorBanks.Select((Кредитная_организация g) => g.GetBankModel()).ToList();
                    List<DataRow> list = new List<DataRow>();
                    foreach (MajorBankDS.MajorBankRow row in ds.MajorBank)
                    {
                        // If either side has an empty BIK, the rows match only on INN; otherwise a
                        // match on BIK or on INN is enough. For example, a row with an empty BIK
                        // and INN "X" matches the first model whose INN is "X", whatever that
                        // model's BIK is.
                        MajorBankModel majorBankModel = modelsToUpdate.FirstOrDefault((MajorBankModel bank) => string.IsNullOrEmpty(row.bik) || string.IsNullOrEmpty(bank.BIK)
                            ? bank.INN == row.inn : bank.BIK == row.bik || bank.INN == row.inn);
                        if (majorBankModel != null)
                        {
                            row.fullname = majorBankModel.FullName;
                            row.shortname = majorBankModel.ShortName;
                            row.inn = majorBankModel.INN;
                            row.ogrn = majorBankModel.OGRN;
                            row.okpo = majorBankModel.OKPO;
                            row.fio = majorBankModel.FIO;
                            row.address = majorBankModel.Address;
                            row.address_full = majorBankModel.AddressFull;
                            row.region = majorBankModel.Region;
                            row.bik = majorBankModel.BIK;
                            // Removing the matched model lets each service entry claim at most one
                            // row, so a second stored row with the same BIK or INN ends up in the
                            // delete list.
                            modelsToUpdate.Remove(majorBankModel);
                        }
                        else
                        {
                            list.Add(row);
                        }
                    }

                    // New rows are created before any row is deleted. CreateNewBank reads
                    // major_bank_id from every row to find the maximum, and reading a current
                    // value from a row already marked Deleted throws.
                    modelsToUpdate.ForEach(ds.CreateNewBank);
                    list.ForEach(delegate (DataRow g)
                    {
                        g.Delete();
                    });
                    // The adapter's Update builds the update, delete and insert commands needed
                    // and sends all three kinds of change within this transaction.
                    _tableAdapter.Update(ds, transaction);
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // Rollback runs before the finally block disposes the transaction.
                transaction?.Rollback();
                throw ex;
            }
            finally
            {
                transaction?.Dispose();
            }
        }
    }
}
