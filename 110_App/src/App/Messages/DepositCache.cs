/*
 * Keeps an in-memory list of ProcedureItem records loaded through DepositRecordRepository, filters
 * and pages it for callers, and keeps cached items in step with deposit updates. The list and a
 * dictionary keyed by ManProcId are built together on the first Query or on Reload. SetInfo and
 * MarkReceived change items through that dictionary. Because the dictionary holds the same objects
 * as the list, those changes appear in later Query results. Loading, updates and database calls
 * run under lockCacheObj, while Query filters its snapshot of the list outside the lock.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.Shared;
using OBVEVO.Domain.ManagerProcedure;

namespace App.Messages
{
    internal class DepositCache
    {
        /// <summary>
        /// Shared with the repository created in the constructor. MarkReceived opens its
        /// transaction on it, so repository calls made with that transaction run on the same
        /// connection. The class never opens or closes it.
        /// </summary>
        private IDbConnection spramConnection;
        private DepositRecordRepository managerProcedureData;

        /// <summary>
        /// Null until the first load and briefly during Reload. It keeps the order GetAllRecords
        /// returns, which is the order Query pages through.
        /// </summary>
        private List<ProcedureItem> cache;
        private object lockCacheObj = new object();

        /// <summary>
        /// Holds the same ProcedureItem objects as cache, keyed by ManProcId, so a change made
        /// through it also shows in the list. Only the first item per id is kept.
        /// </summary>
        private Dictionary<Guid, ProcedureItem> _cachedpersonsDictionary;

        private Guid? _regionCode;

        public DepositCache(IDbConnection spramConnection, Guid? regionCode)
        {
            this.spramConnection = spramConnection;
            this.managerProcedureData = new DepositRecordRepository(spramConnection);
            _regionCode = regionCode;
            
        }

        /// <summary>
        /// Сначала загружает вклады в кэш <see cref="DownloadDataToCache"/>.
        /// Поиск в кэш.
        /// </summary>
        public ProcedureListResponse Query(ProcedureFilter parameters)
        {
            // The first call loads lazily; the check and the read of the list run under the lock.
            List<ProcedureItem> currentCache;
            lock (lockCacheObj)
            {
                if (cache == null)
                {
                    this.DownloadDataToCache();
                }
                currentCache = cache;
            }
            // Negative paging values are clamped to zero, and the clamped values are written back
            // into the caller's filter object. With Count -5 the page is empty but TotalCount is
            // still computed.
            parameters.Offset = parameters.Offset < 0 ? 0 : parameters.Offset;
            parameters.Count = parameters.Count < 0 ? 0 : parameters.Count;

            IEnumerable<ProcedureItem> filteredResult = null;
            if (!string.IsNullOrEmpty(parameters.ProcedureNameFilter))
            {
                // Case-insensitive substring match: the filter 'abc' matches the name 'xABCy'.
                filteredResult = currentCache.Where(i => i.ProcedureName.IndexOf(parameters.ProcedureNameFilter, StringComparison.OrdinalIgnoreCase) != -1);
            }
            else
            {
                filteredResult = currentCache;
            }

            if (!parameters.ShowIsReceivedAlsoFilter)
            {
                filteredResult = filteredResult.Where(i => !i.IsReceived);
            }

            ProcedureListResponse result = new ProcedureListResponse()
            {
                ProcedureList = new List<ProcedureItem>(),
                TotalCount = 0,
                Offset = 0
            };

            // filteredResult is a deferred query, so it is enumerated here and again for the page
            // and for Any. Example: 30 matches, Offset 20 and Count 15 give TotalCount 30 and 10
            // items.
            result.TotalCount = filteredResult.Count();

            result.ProcedureList = filteredResult.Skip(parameters.Offset).Take(parameters.Count).ToList();

            // With no match the reported Offset is 0. A too-large offset over a non-empty result
            // is echoed as given with an empty page, e.g. 30 matches and Offset 50.
            result.Offset = filteredResult.Any() ? parameters.Offset : 0;
            return result;
        }

        /// <summary>
        /// Загрузка всех с <see cref="DepositRecordRepository.GetAllRecords"/> + созание dict по айдишникам:
        /// если таких нет.
        /// </summary>
        private void DownloadDataToCache()
        {
            lock (lockCacheObj)
            {
                // The lock is re-entrant for the same thread, so calls from Query and Reload,
                // which already hold it, proceed without blocking.
                cache = managerProcedureData.GetAllRecords(_regionCode, null);
                _cachedpersonsDictionary = new Dictionary<Guid, ProcedureItem>();
                foreach (var item in cache)
                {
                    if (!_cachedpersonsDictionary.ContainsKey(item.ManProcId))
                    {
                        _cachedpersonsDictionary.Add(item.ManProcId, item);
                    }
                }
            }
        }

        /// <summary>
        /// Reads from the database, not from the cache. The lock keeps this call from using the
        /// shared connection at the same time as loads or MarkReceived.
        /// </summary>
        public InfoAboutDeposit GetInfo(Guid depositCode)
        {
            InfoAboutDeposit result = null;
            lock (lockCacheObj)
            {
                result = managerProcedureData.GetDepositInfo(depositCode, null);
            }

            return result;
        }

        public void SetInfo(Guid depositCode, InfoAboutDeposit newInfoAboutDeposit)
        {
            // Touches the cache only, not the database; it does nothing before the first load.
            lock (lockCacheObj)
            {
                if (_cachedpersonsDictionary == null || !_cachedpersonsDictionary.ContainsKey(depositCode))
                    return;

                ProcedureItem managerProcedureDataModel = null;

                _cachedpersonsDictionary.TryGetValue(depositCode, out managerProcedureDataModel);

                if (managerProcedureDataModel != null)
                {
                    managerProcedureDataModel.SumOnDeposit = newInfoAboutDeposit.TransferredToDeposit;
                    managerProcedureDataModel.IsReceived = newInfoAboutDeposit.IsReceived;
                }
            }
        }

        /// <summary>
        /// Within one ReadCommitted transaction, marks each listed deposit that is not yet fully
        /// received: IsReceived becomes true and ReceivedSum becomes TransferredToDeposit. It then
        /// flags the matching cached item. Example: ReceivedSum 100, TransferredToDeposit 250 and
        /// IsReceived true, so the record is rewritten with ReceivedSum 250. With ReceivedSum 250
        /// and IsReceived true the deposit is skipped.
        /// </summary>
        public void MarkReceived(IEnumerable<Guid> depositsCodes)
        {
            if (depositsCodes == null || !depositsCodes.Any())
                return;

            lock (lockCacheObj)
            {
                IDbTransaction transaction = null;
                try
                {
                    transaction = spramConnection.BeginTransaction(IsolationLevel.ReadCommitted);

                    foreach (var code in depositsCodes)
                    {
                        var infoAboutDeposit = managerProcedureData.GetDepositInfo(code, transaction);
                        if ((infoAboutDeposit.ReceivedSum < infoAboutDeposit.TransferredToDeposit) || !infoAboutDeposit.IsReceived)
                        {
                            infoAboutDeposit.IsReceived = true;
                            infoAboutDeposit.ReceivedSum = infoAboutDeposit.TransferredToDeposit;

                            managerProcedureData.UpdateDepositInfo(code, infoAboutDeposit, transaction);

                            if (_cachedpersonsDictionary.ContainsKey(code))
                            {
                                _cachedpersonsDictionary[code].IsReceived=true;
                            }
                        }
                    }
                    transaction.Commit();
                }
                catch (Exception)
                {
                    // transaction is null only when BeginTransaction itself failed. Otherwise all
                    // updates made so far are rolled back, and the original exception is rethrown.
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }

                    throw;
                }
            }
        }

        /// <summary>
        /// Меняет <see cref="cache"/> на null,то есть новый кеш,а затем начинает его заполнение.
        /// </summary>
        public void Reload()
        {
            lock (lockCacheObj)
            {
                // Both are cleared first so that, if the load throws, cache stays null and the
                // next Query retries the load.
                this.cache = null;
                _cachedpersonsDictionary = null;

                this.DownloadDataToCache();
            }
        }

    }
}
