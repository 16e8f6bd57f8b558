/*
 * Holds items in a MemoryCache under string keys and builds a missing item with the caller's
 * function. Each item stays as long as it is read within the sliding expiry.
 */
using System;
using System.Runtime.Caching;

namespace GARTARO.CreditorMeetings.Core
{
  public class MeetingCache<TData>
  {
    private const string CACHE_NAME = "MeetingCache";

    /// <summary>
    /// Each MeetingCache creates its own MemoryCache, so instances share no entries even though
    /// they use the same name.
    /// </summary>
    private MemoryCache _cache = new MemoryCache(CACHE_NAME);
    private readonly TimeSpan _slidingExpiration;

    public MeetingCache(TimeSpan slidingExpiration)
    {
      this._slidingExpiration = slidingExpiration;
    }

    /// <summary>
    /// The date is not part of the lookup. It is passed to the create function only when the key is
    /// missing, so callers must put the date into the key themselves.
    /// </summary>
    public TData GetOrCreate(String key, DateTime? date, Func<DateTime?, TData> createItemFunc)
    {
      if (!_cache.Contains(key))
      {
        var item = createItemFunc(date);
        var cacheItemPolicy = new CacheItemPolicy()
        {
          SlidingExpiration = _slidingExpiration
        };
        _cache.Add(key, item, cacheItemPolicy);
        return item;
      }
      else
      {
        return (TData)this._cache[key];
      }
    }
  }
}
