/*
 * Declares an index-addressed, disposable collection of T with single and batch reads, writes,
 * removals and inserts.
 */
using System;
using System.Collections.Generic;

namespace MIRENOR.App.Core.Data
{
    public interface IDataWorker<T> : IDisposable
    {
        int Count { get; }
        T GetByIndex(int index);
        IEnumerable<T> GetRange(int index, int length);
        void Update(int index, T dataItem);
        /// <summary>
        /// Each pair's key is the target index and its value the new item.
        /// </summary>
        void UpdateRange(IEnumerable<KeyValuePair<int, T>> dataAndIndices);
        void RemoveAt(int index);
        void RemoveRange(IEnumerable<int> indices);
        void Add(T dataItem);
        void AddRange(IEnumerable<T> dataItems);
        void InsertTo(int index, T dataItem);
        IEnumerable<T> GetYieldItem();
        void UpdateAll(Action<T> dataItemUpdateAction);
    }
}
