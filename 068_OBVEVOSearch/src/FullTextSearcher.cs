/*
 * Runs keyword searches on a BackgroundWorker thread over two Lucene indexes: file texts through
 * FileSearcher and objects through ObjectSearcher. It then groups the hits for display. Enqueue
 * replaces any waiting request with the new SearchArgs. While a request is queued, OnDoWork waits
 * for 700 ms without new input, takes the request, raises StartSearch, builds Result from each
 * requested group and raises EndSearch. Error flags are reset for each group search and set from
 * the exception type. Any exception escaping the loop is logged and raised as ErrorSearch.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;

namespace OBVEVO.Search
{
    /// <summary>
    /// Search by keyword to full text
    /// </summary>
    public class FullTextSearcher : BackgroundWorker
    {
        private static ILog _log = LogManager.GetLogger(typeof(FullTextSearcher));

        /// <summary>
        /// Результаты поиска
        /// </summary>
        public List<SearchGroup> Result { get; private set; }


        /// <summary>
        /// Зафиксирована некорректность запроса
        /// </summary>
        public bool IsNotValidRequest { get; private set; }

        /// <summary>
        /// Зафиксиррована ошибка при работе с индексными файлами
        /// </summary>
        public bool IsFSError { get; private set; }

        /// <summary>
        /// Зафиксированная ошибка БД при работе с объектами
        /// </summary>
        public bool IsDBError { get; private set; }

        /// <summary>
        /// Зафиксирована ошибка
        /// </summary>
        public bool IsError
        {
            get
            {
                return IsFSError && IsDBError;
            }
        }

        /// <summary>
        /// Backing delegate for StartSearch. OnStartSearch invokes it from OnDoWork, so handlers
        /// run on the worker thread.
        /// </summary>
        event EventHandler _StartSearch;
        /// <summary>
        /// Начало поиска
        /// </summary>
        public event EventHandler StartSearch
        {
            add { _StartSearch = (EventHandler)Delegate.Combine(_StartSearch, value); }
            remove { _StartSearch = (EventHandler)Delegate.Remove(_StartSearch, value); }
        }

        event EventHandler _EndSearch;
        /// <summary>
        /// Конец поиска
        /// </summary>
        public event EventHandler EndSearch
        {
            add { _EndSearch = (EventHandler)Delegate.Combine(_EndSearch, value); }
            remove { _EndSearch = (EventHandler)Delegate.Remove(_EndSearch, value); }
        }

        event EventHandler _ErrorSearch;
        /// <summary>
        /// Ошибка при поиске
        /// </summary>
        public event EventHandler ErrorSearch
        {
            add { _ErrorSearch = (EventHandler)Delegate.Combine(_ErrorSearch, value); }
            remove { _ErrorSearch = (EventHandler)Delegate.Remove(_ErrorSearch, value); }
        }

        /// <summary>
        /// Очередь параметров для запроса
        /// </summary>
        private Queue<SearchArgs> _args = new Queue<SearchArgs>();
        /// <summary>
        /// The last request taken from the queue; IsSearchEmptyOrRetry compares the waiting query
        /// to it to decide whether to skip the delay.
        /// </summary>
        private SearchArgs _lastArgs = null;
        /// <summary>
        /// Debounce interval: a request runs only once 700 ms have passed since the latest Enqueue,
        /// polled in 100 ms steps.
        /// </summary>
        private const int _waitMilliSeconds = 700;
        /// <summary>
        /// Время последнего запроса
        /// </summary>
        private DateTime _lastTime = DateTime.Now;
        /// <summary>
        /// Папка с полными текстами прикрепленных материалов
        /// </summary>
        private string _fullTextFilesFolder;
        /// <summary>
        /// Поисковик по индексным файлам
        /// </summary>
        private FileSearcher _searcherFileText;

        /// <summary>
        /// Поисковик по объектам
        /// </summary>
        private ObjectSearcher _searcherObjectText;

        /// <summary>
        /// Data base search
        /// </summary>
        /// <param name="dir_fm">Working direcory DataFull Files</param>
        /// <param name="dir_index">Working direcory Index Files</param>
        public FullTextSearcher(string dir_fm, string dir_index)
        {
            _fullTextFilesFolder = dir_fm;
            this._searcherFileText = new FileSearcher(dir_index);
            // The object index is read from an Objects folder beside the index folder: index
            // folder X gives X\..\Objects.
            this._searcherObjectText = new ObjectSearcher(dir_index + @"\..\Objects");
        }

        /// <summary>
        /// Поставить в очередь на запрос
        /// </summary>
        public void Enqueue(SearchArgs arg)
        {
            lock (_args)
            {
                // Clearing first keeps at most one request waiting, so rapid input runs only the
                // newest query. Resetting _lastTime restarts the debounce wait.
                _args.Clear();
                _args.Enqueue(arg);
                _lastTime = DateTime.Now;
            }
        }

        /// <summary>
        /// Получить параметры для запроса
        /// </summary>
        private SearchArgs Dequeue()
        {
            lock (_args)
            {
                // Queue.Dequeue throws on an empty queue. OnDoWork calls this only after IsSearch
                // has seen an item, and only the worker removes items.
                _lastArgs = _args.Dequeue();
                return _lastArgs;
            }
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // Raises the DoWork event for any attached handlers before the search loop starts.
                base.OnDoWork(e);

                while (IsSearch)
                {
                    // An empty query, or one equal to the previous run, skips the wait. Example:
                    // an Enqueue at 0 ms means a check at 300 ms sleeps until about 700 ms.
                    // Another Enqueue at 500 ms pushes that to about 1200 ms and replaces the
                    // waiting request.
                    if (!IsSearchEmptyOrRetry)
                        while ((DateTime.Now - _lastTime).TotalMilliseconds < _waitMilliSeconds)
                            Thread.Sleep(100);

                    SearchArgs args = Dequeue();
                    if (args != null)
                    {
                        OnStartSearch();
                        var result = new List<SearchGroup>();
                        // Each group is searched separately, and its groups are appended in the
                        // order of args.Groups. Result is replaced only after every group has
                        // finished.
                        foreach (var group in args.Groups)
                            result.AddRange(CreateResult(args.Query, group));
                        Result = result;
                    }
                    // EndSearch is raised after each request. The loop then ends unless a newer
                    // request was queued meanwhile.
                    OnEndSearch();
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one thrown by an event handler, ends the loop, and any
                // request still queued stays in the queue.
                _log.Error(ex);
                OnErrorSearch();
            }
        }

        /// <summary>
        /// Получить результат поиска
        /// </summary>
        private List<SearchGroup> CreateResult(string query, SearchResultGroup resultGroup)
        {
            // Flags are reset on each call, so with several groups they describe only the last
            // group searched.
            IsFSError = IsDBError = IsNotValidRequest = false;

            if (string.IsNullOrEmpty(query))
                return new List<SearchGroup>();

            var dtStart = DateTime.Now;
            List<ISearchResult> resFileText = null;
            List<ISearchResult> resObject = null;
            try
            {
                // If the file search throws, the object search is skipped. Null lists become empty
                // lists below, so a failed search still returns groups from whatever completed.
                resFileText = GetFileTextResult(query, resultGroup);
                resObject = _searcherObjectText.Find(query, resultGroup);
            }
            catch (Lucene.Net.QueryParsers.ParseException pex)
            {
                // A malformed Lucene query counts as an invalid request; every other exception
                // counts as a file-store error.
                _log.Error("Некорректный запрос", pex);
                IsNotValidRequest = true;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при поиске по ФХ", ex);
                IsFSError = true;
            }
            DateTime timeQuery = DateTime.Now;            
            _log.DebugFormat("Search count docs {0}", resFileText == null ? 0 : resFileText.Count);
            _log.DebugFormat("Search times: {0} ({1})", timeQuery - dtStart, query);
            DateTime timeCreateStart = DateTime.Now;
            var res = CreateResultGroups((resFileText ?? new List<ISearchResult>()).Concat(resObject ?? new List<ISearchResult>()).ToList(), resultGroup);
            DateTime timeCreate = DateTime.Now;
            _log.DebugFormat("Create results: {0}", timeCreate - timeCreateStart);
            return res;
        }

        private List<SearchGroup> CreateResultGroups(List<ISearchResult> results, SearchResultGroup resultGroup)
        {
            var groups = CreateResultGroups(results);
            // The Best group is prepended only when hits fall into two or more visibility groups.
            if (groups.Count > 1)
            {
                var best = CreateBestGroup(results, resultGroup);
                return best.Concat(groups).ToList();
            }

            return groups;
        }

        /// <summary>
        /// Получить результаты по поисковому запросу
        /// </summary>
        private List<ISearchResult> GetFileTextResult(string query, SearchResultGroup resultGroup)
        {
            List<DocumentBase> documents = null;
            // For All, the file index is searched twice, once limited to Public and once to
            // Private, and the lists are joined. Each FileSearcher.Find returns at most 100 hits,
            // so up to 200 come back here. The FileSearcher is then left holding the Private
            // query, which its highlighting uses.
            if (resultGroup != SearchResultGroup.All)
            {
                documents = _searcherFileText.Find(query, resultGroup);
            }
            else
            {
                documents = new List<DocumentBase>();
                documents.AddRange(_searcherFileText.Find(query, SearchResultGroup.Public));
                documents.AddRange(_searcherFileText.Find(query, SearchResultGroup.Private));
            }

            return documents.Cast<ISearchResult>().ToList();
        }

        /// <summary>
        /// Получить наилучшие совпаденя поисковой строки
        /// </summary>
        private List<SearchGroup> CreateBestGroup(List<ISearchResult> results, SearchResultGroup resultGroup)
        {
            if (resultGroup != SearchResultGroup.All)
                return new List<SearchGroup>();

            // Takes the top five hits by score across files and objects; scores 0.9, 0.8, 0.7,
            // 0.6, 0.5 and 0.4 keep all but 0.4. These hits also stay in their own visibility
            // groups.
            var objects = results.OrderByDescending(r => r.Score).Take(5).ToList();
            if (objects.Count > 0)
                return CreateResGroups(objects, SearchResultGroup.Best);
            else
                return new List<SearchGroup>();
        }

        /// <summary>
        /// Собрать результаты, сгруппировать по группам видимости файла (Best, Public, Private)
        /// </summary>
        private List<SearchGroup> CreateResultGroups(List<ISearchResult> results)
        {
            var ret = new List<SearchGroup>();

            if (results != null)
            {
                // Группировка по группе видимости
                var grouped = results.GroupBy(r => r.Group).OrderBy(g => g.Key);
                foreach (var res in grouped)
                {
                    ret.AddRange(CreateResGroups(res.ToList(), res.Key));
                }
            }

            return ret;
        }
        /// <summary>
        /// Собрать результаты, в одну группу
        /// </summary>
        private List<SearchGroup> CreateResGroups(List<ISearchResult> results, SearchResultGroup group)
        {
            var ret = new List<SearchGroup>();
            var dbresults = new List<SearchResultBase>();
            foreach (var res in results)
            {
                // Items that are neither DocumentBase nor ObjectBase are dropped. The SearchGroup
                // is still created if its list ends up empty.
                if (res is DocumentBase)
                    dbresults.Add(CreateResult((DocumentBase)res));
                if (res is ObjectBase)
                    dbresults.Add(CreateResult((ObjectBase)res));
            }

            ret.Add(new SearchGroup(group, dbresults));

            return ret;
        }

        /// <summary>
        /// Преобразование документа в результат поиска
        /// </summary>
        private SearchResult CreateResult(DocumentBase doc)
        {
            // Each file result keeps the shared FileSearcher and the full-text folder.
            return new SearchResult(this._searcherFileText, doc, this._fullTextFilesFolder);
        }
        /// <summary>
        /// Преобразование документа в результат поиска
        /// </summary>
        private SearchObjectResult CreateResult(ObjectBase doc)
        {
            // The object document must carry stored ShowField, TypeField and IdField values; with
            // the score, they make up the result.
            return new SearchObjectResult(doc.Document.GetField(LuceneBaseWorker.ShowField).StringValue(), doc.Document.GetField(LuceneBaseWorker.TypeField).StringValue(), doc.Document.GetField(LuceneBaseWorker.IdField).StringValue(), doc.Score);
        }

        /// <summary>
        /// Произошло событие StartSearch
        /// </summary>
        private void OnStartSearch()
        {
            if (this._StartSearch != null)
                this._StartSearch(this, new EventArgs());
        }
        /// <summary>
        /// Произошло событие EndSearch
        /// </summary>
        private void OnEndSearch()
        {
            if (this._EndSearch != null)
                this._EndSearch(this, new EventArgs());
        }
        /// <summary>
        /// Произошло событие OnErrorSearch
        /// </summary>
        private void OnErrorSearch()
        {
            if (this._ErrorSearch != null)
                this._ErrorSearch(this, new EventArgs());
        }

        /// <summary>
        /// В очереди есть не обработанные запросы 
        /// </summary>
        private bool IsSearch
        {
            get
            {
                lock (_args)
                {
                    return _args.Count > 0;
                }
            }
        }

        /// <summary>
        /// В очереди есть пустой запрос или запрос совпадающий с ранее выполяющимся
        /// </summary>
        private bool IsSearchEmptyOrRetry
        {
            get
            {
                lock (_args)
                {
                    SearchArgs args = _args.Peek();
                    // Peek needs a non-empty queue, which OnDoWork ensures by checking IsSearch
                    // first.
                    return string.IsNullOrEmpty(args.Query) || (_lastArgs != null && args.Query == _lastArgs.Query);
                }
            }
        }
    }
}
