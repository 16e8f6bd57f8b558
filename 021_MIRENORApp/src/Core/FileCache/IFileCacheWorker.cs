/*
 * Adds a disposal flag and cache file path to the data worker.
 */
using MIRENOR.App.Core.Data;
using System;

namespace MIRENOR.App.Core.FileCache
{
    public interface IFileCacheWorker<T> : IDataWorker<T>, IDisposable
    {
        bool IsDisposed { get; }
        string CacheFilePath { get; }

    }
}
