/*
 * Searches banks by name on a background task and hands the results to a caller through events and
 * a list. BankRepository combines rows from a database lookup with codes from a records client,
 * mapping each remote record into an RbnkBank. The generic AsyncLoader base owns one cancellation
 * token source at a time. SetDataItem cancels and replaces that source before starting a new
 * Search, ClearDataSet cancels the current one, and Dispose releases it.
 */
namespace App.Data5
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using GARTARO.Data.CS.DebtorWorkers.Models;
    using Addresses;
    using AmaCore;

    public class BankRepository : AsyncLoader<string, Bank, BankViewModel>
    {
        /// <summary>
        /// Created from the connection given to the constructor.
        /// </summary>
        private BankLookup refenceDao;
        private RecordsClient bankProvider = new RecordsClient(AppConfig.Instance().SupportFax);

        public BankRepository(IDbConnection dbConnection)
        {
            refenceDao = new BankLookup(dbConnection);
        }

        /// <summary>
        /// Lazy iterator: neither source is queried until enumeration. Database matches come first,
        /// then remote codes, and duplicates across the two are not removed.
        /// </summary>
        private IEnumerable<Bank> FindBanks(string name)
        {
            foreach (var item in refenceDao.SearchBanks(name))
            {
                yield return item;
            }

            foreach (var item in bankProvider.FindCodes(name, 0).Select(model => GetFromTo(model)))
            {
                yield return item;
            }
        }

        /// <summary>
        /// Copies fields across by position rather than by name. For example, the record's Code
        /// becomes the Label and its Description becomes the AccountNumber.
        /// </summary>
        private RbnkBank GetFromTo(DetailedRecord bank2)
        {
            var banko = new RbnkBank();

            banko.Label = bank2.Code;
            banko.Code = bank2.CodeAlternate;
            banko.AccountNumber = bank2.Description;

            banko.SortCode = bank2.Category;
            banko.Branch = bank2.CategoryAlternate;
            banko.City = bank2.Reference;

            banko.Country = bank2.ReferenceAlternate;
            return banko;
        }
    }

    public abstract partial class AsyncLoader<T0, T1, T2> : IDataSet<T0>, IDisposable
        where T2 : class, IChangeTracker<T1>, new()
    {
        protected CancellationTokenSource cancellation;
        protected int timeOfWaiting;
        /// <summary>
        /// Backing field for DataItems; stays null until first read.
        /// </summary>
        private IReadOnlyList<object> result;

        public event ItemEventHandler ItemFounded;

        public event CompletedEventHandler Completed;

        public IReadOnlyList<object> DataItems
        {
            get
            {
                // Creates an empty list on first read, so callers never get null.
                if (result == null)
                {
                    result = new List<object>();
                }

                return result;
            }

            private set { result = value; }
        }

        public virtual void Dispose()
        {
            cancellation.Dispose();
        }

        public void SetDataItem(T0 pattern)
        {
            // Each search gets a fresh token source, so ClearDataSet cancels only the latest
            // search; the earlier search is cancelled and its source disposed before replacement.
            cancellation.Cancel();
            cancellation.Dispose();
            cancellation = new CancellationTokenSource();
            var token = cancellation.Token;

            // The token goes to both Search and Task.Run, so a cancel before the task starts skips
            // Search entirely. The task is not awaited, so exceptions inside Search do not surface
            // here.
            var task = Task.Run(() => Search(token, pattern), token);
        }

        public void ClearDataSet()
        {
            // Cancels without disposing or replacing the source; the next SetDataItem does that.
            cancellation.Cancel();
        }

        public void LoadDataSet()
        {
            // Raises Completed synchronously on the caller's thread; no search is started or
            // awaited.
            Completed?.Invoke(this);
        }

        protected AsyncLoader()
        {
            cancellation = new CancellationTokenSource();
            timeOfWaiting = 600;
        }

        public delegate void ItemEventHandler(object sender, T2 e);
        public delegate void CompletedEventHandler(object sender);
    }
}
