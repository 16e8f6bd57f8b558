using System;
using System.Collections;
using System.IO;
using Lucene.Net.Index;

namespace OBVEVO.Search
{
    /// <summary>
    /// Документ для индексации
    /// </summary>
    public abstract class IndexDocument
    {
        /// <summary>
        /// Откуда берем документ для индексации
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private DirectoryIndex _dirRoot;
        /// <summary>
        /// Путь к файлу
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _path;
        /// <summary>
        /// Путь относительной директории
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _relPath;

        /// <summary>
        /// вывод отладочных данных
        /// </summary>
        protected bool _isTestLog;

        protected IndexWriter _writer;

        protected Hashtable _docs;
        /// <summary>
        /// Директрия для индексации
        /// </summary>
        public DirectoryIndex DirRoot
        {
            get { return _dirRoot; }
            protected set { _dirRoot = value; }
        }
        /// <summary>
        /// Путь к файлу(папке)
        /// </summary>
        public string Path
        {
            get { return _path; }
            protected set { _path = value; }
        }
        /// <summary>
        /// Путь относительной директории
        /// </summary>
        public string RelativePath
        {
            get { return _relPath; }
            protected set { _relPath = value; }
        }

        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(IndexDocument));

        /// <summary>
        /// Создание документа для индексации
        /// </summary>
        /// <param name="dirRoot"></param>
        /// <param name="path"></param>
        protected IndexDocument(DirectoryIndex dirRoot, string path)
        {
            DirRoot = dirRoot;
            Path = path;
            // Lowercased so that it can be compared with DocumentBase.PathLower as a hashtable
            // key.
            RelativePath = GetRelativePath(Path, DirRoot.Path).ToLower();
        }

        /// <summary>
        /// Добавление документа к индексу
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="docs"></param>
        /// <param name="isTestLog"></param>
        public void Index(IndexWriter writer, Hashtable docs, bool isTestLog)
        {
            // Per-item failures are caught here, so one bad file does not stop the loop in
            // RunIndex. Missing, denied or too-long paths are skipped without logging.
            try
            {
                _writer = writer;
                _docs = docs;
                _isTestLog = isTestLog;

                DoIndex(DirRoot, Path);
            }
            catch (UnauthorizedAccessException) { }
            catch (DirectoryNotFoundException) { }
            catch (FileNotFoundException) { }
            catch (PathTooLongException) { }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при индексировании {0}\r\n{1}", Path, ex.ToString());
            }
        }

        /// <summary>
        /// Обработка индексации
        /// </summary>
        /// <param name="_dirRoot"> </param>
        /// <param name="_path"></param>
        protected abstract void DoIndex(DirectoryIndex _dirRoot, string _path);

        /// <summary>
        /// Добавление документа к индексу
        /// </summary>
        /// <param name="doc"></param>
        protected virtual void AddIndex(DocumentBase doc)
        {
            _writer.AddDocument(doc.Document);
        }

        /// <summary>
        /// Проверка нового документа
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        protected bool IsNew(DocumentBase doc)
        {
            // Looks up the snapshot taken before the writer was opened. Documents added during
            // this run are not in it.
            return !_docs.Contains(doc.PathLower);
        }

        /// <summary>
        /// Относительный путь файла(без разднйней папки )
        /// </summary>
        /// <param name="file"></param>
        /// <param name="dir"></param>
        /// <returns></returns>
        protected string GetRelativePath(string file, string dir)
        {
            return file.Replace(dir, "").Trim('\\');
        }

        /// <summary>
        /// Логирование
        /// </summary>
        protected void Log(string txt)
        {
            if (_isTestLog) _log.Info(txt);
        }
    }

    /// <summary>
    /// Файл для индексации
    /// </summary>
    public class IndexFile : IndexDocument
    {
        /// <summary>
        /// Создание обьекта
        /// </summary>
        /// <param name="_dirRoot"> </param>
        /// <param name="_path"></param>
        public IndexFile(DirectoryIndex _dirRoot, string _path)
            : base(_dirRoot, _path)
        {
        }

        /// <summary>
        /// Обработка индексации
        /// </summary>
        /// <param name="_dirRoot"> </param>
        /// <param name="_path"></param>
        protected override void DoIndex(DirectoryIndex _dirRoot, string _path)
        {
            FileInfo fi = new FileInfo(_path);
            FileDocument newDoc = FileDocument.CreateDocument(_dirRoot, fi);

            if (IsNew(newDoc))
            {
                Log(string.Format("Индексируем документ {0}", newDoc.Path));
                AddIndex(newDoc);
            }
            else
            {
                if (IsModify(newDoc))
                {
                    Log(string.Format("Переиндексируем документ {0}", newDoc.Path));
                    // Delete-then-add runs on the same writer. Both take effect at commit, so a
                    // crash between them leaves the old entry in place.
                    _writer.DeleteDocuments(new Term(DocumentBase.PATH, newDoc.Path));
                    AddIndex(newDoc);
                }
            }
        }


        /// <summary>
        /// Добавление документа к индексу
        /// </summary>
        /// <param name="doc"></param>
        protected override void AddIndex(DocumentBase doc)
        {
            // Extraction happens only for new or changed files, which keeps unchanged files from
            // being read again.
            FileDocument.LoadContent((FileDocument)doc);
            _writer.AddDocument(doc.Document);
        }

        /// <summary>
        /// документ требует обновления
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        private bool IsModify(FileDocument doc)
        {
            var obDoc = _docs[doc.PathLower];

            // If the cached entry for this path is a folder, the file is never re-indexed.
            return obDoc is FileDocument ? ((FileDocument)obDoc).IsModify(doc) : false;
        }
    }

    /// <summary>
    /// Папка для индексации
    /// </summary>
    public class IndexFolder : IndexDocument
    {
        /// <summary>
        /// Создание обьекта
        /// </summary>
        /// <param name="_dirRoot"> </param>
        /// <param name="_path"></param>
        public IndexFolder(DirectoryIndex _dirRoot, string _path)
            : base(_dirRoot, _path)
        {
        }

        /// <summary>
        /// Обработка индексации
        /// </summary>
        /// <param name="_dirRoot"> </param>
        /// <param name="_path"></param>
        protected override void DoIndex(DirectoryIndex _dirRoot, string _path)
        {
            DirectoryInfo di = new DirectoryInfo(_path);
            FolderDocument newDoc = FolderDocument.CreateDocument(_dirRoot, di);

            // Folders are only ever added. A renamed folder is removed by DocumentsDelete and then
            // added again under its new path.
            if (IsNew(newDoc))
            {
                Log(string.Format("Индексируем папку {0}", newDoc.Path));
                AddIndex(newDoc);
            }
        }
    }

    /// <summary>
    /// Директория для индексации
    /// </summary>
    public class DirectoryIndex
    {
        /// <summary>
        /// тип папки (файл или папка)
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private SearchResultGroup _group;
        /// <summary>
        /// путь к файлу (папке)
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _path;

        private DirectoryInfo _info;

        /// <summary>
        /// тип папки (файл или папка)
        /// </summary>
        public SearchResultGroup Group
        {
            get { return _group; }
            protected set { _group = value; }
        }
        /// <summary>
        /// путь к файлу (папке)
        /// </summary>
        public string Path
        {
            get { return _path; }
            protected set { _path = value; }
        }

        /// <summary>
        /// Является ли экземпляр файлом
        /// </summary>
        public bool IsFile
        {
            get { return GetIsFile(Group); }
        }

        public DirectoryInfo Info
        {
            // Created lazily and cached. DirectoryInfo caches Exists and the attributes as of its
            // first use.
            get
            {
                if (_info == null)
                    _info = new DirectoryInfo(Path);
                return _info;
            }
        }

        /// <summary>
        /// Создание обьекта
        /// </summary>
        /// <param name="group"></param>
        /// <param name="path"></param>
        public DirectoryIndex(SearchResultGroup group, string path)
        {
            Group = group;
            Path = path;
        }

        /// <summary>
        /// Является ли экземпляр файлом
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        public static bool GetIsFile(SearchResultGroup group)
        {
            // Only the Documents group indexes files, and every other group indexes folders. This
            // also decides which DocumentBase subclass is read back from the index.
            return group == SearchResultGroup.Documents;
        }
    }
}
