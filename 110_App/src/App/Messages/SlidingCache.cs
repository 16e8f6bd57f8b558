/*
 * Caches values per key in a MemoryCache with a sliding expiration, loading a missing value
 * through a caller-supplied function.
 */
using System;
using System.Runtime.Caching;

namespace App.Messages
{
    /// <summary>
    /// Кеширует произвольный список записей
    /// </summary>
    /// <typeparam name="TSourceType">Тип, который необходимо закешировать</typeparam>
    public class SlidingCache<TSourceType>
    {
        private readonly TimeSpan _slidingExpiration;
        private const string RegionName = "MeetingCache";
        /// <summary>
        /// Each instance creates its own MemoryCache under a fixed name, so entries are not shared
        /// between separate SlidingCache instances.
        /// </summary>
        MemoryCache cashe;
        public SlidingCache(TimeSpan slidingExpiration)
        {
            cashe = new MemoryCache("DataTransfer_Project_ExecDoc.Project.Meetings.CreditorMeetings.Repository.Cache.CashClaimGroup");
            _slidingExpiration = slidingExpiration;
        }

        /// <summary>
        /// On a miss the loader is called with argum and the result is stored with the sliding
        /// expiration and returned; on a hit the stored object is cast back. argum is not part of
        /// the key, so a later call with the same key and a different date gets the earlier value.
        /// </summary>
        public TSourceType GetOrAdd(string key, DateTime? argum, Func<DateTime?, TSourceType> getItemImplementer)
        {
            if (!cashe.Contains(key))
            {
                var loadItem = getItemImplementer.Invoke(argum);
                cashe.Add(key, loadItem, new CacheItemPolicy
                {
                    SlidingExpiration = _slidingExpiration
                });
                return loadItem;
            }
            else
            {
                return (TSourceType)cashe[key];
            }
        }
    }
}
