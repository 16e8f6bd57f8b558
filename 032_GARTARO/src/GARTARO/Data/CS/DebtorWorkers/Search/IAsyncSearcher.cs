using GARTARO.Data.CS.DebtorWorkers.Search;
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    /// <summary>
    /// Runs searches in the background; Cancel stops the current one and Clear resets the results.
    /// </summary>
    public interface IAsyncSearcher<TSearchParams> : IDisposable
    {
        /// <summary>
        /// Holds the results found so far.
        /// </summary>
        IReadOnlyList<Object> CurrentResults { get; }
        void Search(TSearchParams searchParams);
        void Cancel();
        void Clear();
    }

    // Объект с результатом поиска.
    // Результат(ы) доступны ТОЛЬКО после выполнения IsDone.
    // Необходима связка с CancellationTokenSource, чтобы была возможность отменить поиск по кнопке.
    public interface ISearchResult<TResult>
    {
        bool IsDone { get; set; }
        IEnumerable<TResult> Results { get; set; }
    }
}
