/*
 * Runs on a BackgroundWorker thread and brings a Lucene index directory in line with files and
 * folders found under configured roots. RunIndex sets the order: open the directory and stop if it
 * is write-locked, then scan disk with LoadDoc. Next, DocumentsDelete drops indexed entries whose
 * paths were not found, and only then is the IndexWriter opened. The existing entries are loaded
 * into a hashtable keyed by lowercase path, and each IndexDocument receives the writer and that
 * table to add new or changed entries. _fsDir and _writer are shared across these steps, and
 * CloseWriter always runs at the end to optimize, commit and release them.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.RU;
using Lucene.Net.Index;
using Lucene.Net.Store;
using Lucene.Net.Util;

namespace OBVEVO.Search
{
    /// <summary>
    /// Файл индексации документов
    /// </summary>
    public class FileIndexer : BackgroundWorker
    {
        /// <summary>
        /// Папка индексов
        /// </summary>
        private DirectoryInfo _dirIndex;
        /// <summary>
        /// Директории для индексации
        /// </summary>
        private List<DirectoryIndex> _dirs;

        /// <summary>
        /// Created only after deletions are done and released in CloseWriter, so it is non-null
        /// only during the add loop.
        /// </summary>
        private IndexWriter _writer;
        private FSDirectory _fsDir;

        /// <summary>
        /// Log only writes to this logger when IsTestLog is set, while errors are logged
        /// regardless.
        /// </summary>
        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(FileIndexer));

        /// <summary>
        /// Анализатор индекса
        /// </summary>
        public static Analyzer Analyzer = new RussianAnalyzer();

        /// <summary>
        /// When set, this flag enables informational progress logging both here and inside each
        /// IndexDocument.Index call.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsTestLog;
        public bool IsTestLog
        {
            get { return _IsTestLog; }
            set { _IsTestLog = value; }
        }

        /// <summary>
        /// Создание обьекта индексации
        /// </summary>
        /// <param name="dirIndex"></param>
        /// <param name="dirs"></param>
        public FileIndexer(string dirIndex, List<DirectoryIndex> dirs)
        {
            // ReportProgress throws InvalidOperationException unless progress reporting is
            // enabled. Cancellation support lets CancelAsync set CancellationPending, which is
            // polled between stages.
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;
            this._dirIndex = new DirectoryInfo(dirIndex);
            this._dirs = dirs;
        }

        /// <summary>
        /// Запуск индексации в другом потоке
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            DateTime dt = DateTime.Now;
            // The base call raises the DoWork event first, so any subscribers run before indexing
            // starts.
            base.OnDoWork(e);
            _log.Debug("Start indexing");
            ReportProgress(0);
            // A cancellation requested before start skips RunIndex, and then progress 100 and the
            // timing line are still reported.
            if (CancellationPending) return;

            RunIndex();

            ReportProgress(100);
            _log.DebugFormat("create index for files: {0}", DateTime.Now - dt);
        }

        private void CloseWriter()
        {
            try
            {
                // Optimize merges segments before Commit and Close persist the additions and
                // release the write lock.
                if (_writer != null)
                {
                    _log.Debug("Оптимизация");
                    _writer.Optimize();
                    _writer.Commit();
                    _writer.Close();
                }
                // The directory is closed only if still open, and both fields are then nulled so a
                // later RunIndex starts from scratch.
                if (_fsDir != null && _fsDir.isOpen_ForNUnit) _fsDir.Close();

                _writer = null;
                _fsDir = null;
            }
            catch (Exception exx)
            {
                // Errors while closing are logged and not rethrown, so the worker still completes.
                _log.Error("Ошибка при закрытии индексации", exx);
            }
            finally
            {
                GC.Collect();
            }
        }

        /// <summary>
        /// Запуск индексации
        /// </summary>
        public void RunIndex()
        {
            try
            {
                Log(string.Format("Индексы записываем в директорию {0}", _dirIndex.Name));
                // The directory is kept in a field because IsLocked, DocumentsDelete, the writer
                // and GetDoc all use it.
                _fsDir = FSDirectory.Open(_dirIndex);

                // If another writer holds the lock, the method returns early, and the finally
                // block still runs CloseWriter.
                if (IsLocked()) return;

                var docs = LoadDoc();
                // LoadDoc returns null when cancelled, so the cancellation check must come before
                // docs is used.
                if (CancellationPending || IsLocked()) return;

                // Deletions go through a writable IndexReader that is closed before the
                // IndexWriter is created, since both need the index write lock.
                DocumentsDelete(docs);
                if (CancellationPending || IsLocked()) return;

                // The index is created fresh only when the index folder does not exist. LIMITED
                // caps the indexed terms per field at Lucene's default maximum.
                _writer = new IndexWriter(_fsDir, Analyzer, !_dirIndex.Exists, IndexWriter.MaxFieldLength.LIMITED);

                // Existing entries are loaded with their fields so that IndexFile can compare
                // modify time and size. Paths deleted a moment earlier are no longer present in
                // this table.
                Hashtable ht = GetDoc(true);
                if (CancellationPending) return;

                int i = 0;
                int count = docs.Count;

                // The list is consumed from the front and each processed item is removed, dropping
                // references to finished items.
                while (docs.Count > 0)
                {
                    if (CancellationPending) return;

                    IndexDocument curDoc = docs[0];
                    curDoc.Index(_writer, ht, IsTestLog);

                    docs.Remove(curDoc);
                    curDoc = null;

                    // With count 4, this reports 0, 25, 50 and 75, and OnDoWork then reports 100.
                    // With count 0 the loop never runs, so there is no division by zero.
                    ReportProgress((int)((double)i * 100 / count));
                    i++;
                }
            }
            catch (Exception ex)
            {
                _log.Error(ex);
            }
            finally
            {
                CloseWriter();
            }
        }

        /// <summary>
        /// Проверка индекса на занятость.
        /// </summary>
        /// <returns></returns>
        private bool IsLocked()
        {
            // IndexWriter.IsLocked reports whether the directory's write lock is held. With no
            // directory opened the result is false.
            bool isLocked = _fsDir != null && IndexWriter.IsLocked(_fsDir);
            if (isLocked) _log.Info("LOCKED FS");
            return isLocked;
        }

        /// <summary>
        /// Удаление неактуальных 
        /// </summary>
        private void DocumentsDelete(List<IndexDocument> docs)
        {
            // With no index folder there is nothing to delete, and opening a reader would fail.
            if (!_dirIndex.Exists) return;

            using (var ir = IndexReader.Open(_fsDir, false))
            {
                // Fields are not loaded because only the path keys are needed here.
                var inCach = GetDoc(ir, false);

                var dic = new Hashtable();
                foreach (var doc in docs)
                {
                    // The keys are the lowercased paths relative to each root, which is the same
                    // form as PathLower of the indexed entries.
                    if (!dic.Contains(doc.RelativePath))
                        dic.Add(doc.RelativePath, null);
                }

                foreach (var doc in inCach)
                {
                    // Any indexed path not found in this scan is deleted. Matching is on the
                    // lowercase key, but the Term uses the stored Path, since PATH is indexed
                    // without analysis and with case kept.
                    if (!dic.Contains(doc.PathLower))
                    {
                        if (CancellationPending) return;
                        Log(string.Format("Удаляем документ из индекса {0}, т.к. нет на диске",
                             doc.Name));
                        ir.DeleteDocuments(new Term(DocumentBase.PATH, doc.Path));
                    }
                    
                }
            }
        }

        /// <summary>
        /// Получение файлов для индексации
        /// </summary>
        /// <returns></returns>
        private List<IndexDocument> LoadDoc()
        {
            var alldoc = new List<IndexDocument>();

            var alldirs = new Hashtable();
            var allfiles = new Hashtable();

            // Roots that share a Path are scanned only once. The cached lists let a file root and
            // a folder root on the same path reuse one disk walk.
            foreach (var dirindex in _dirs)
            {
                if (!alldirs.Contains(dirindex.Path) && !allfiles.Contains(dirindex.Path))
                {
                    //Искать только в папках, содержащих в названии "Документы", "Шаблоны" или "Вложения"
                    var namedDirs = new List<string>();
                    // Only immediate subfolders whose names contain one of these words are
                    // searched, so files directly in the root are never collected. A folder
                    // matching two patterns appears twice.
                    namedDirs.AddRange(System.IO.Directory.GetDirectories(dirindex.Path, "*Документы*"));
                    namedDirs.AddRange(System.IO.Directory.GetDirectories(dirindex.Path, "*Шаблоны*"));
                    namedDirs.AddRange(System.IO.Directory.GetDirectories(dirindex.Path, "*Вложения*"));

                    var dirs = new List<string>();
                    var files = new List<string>();
                    foreach (var path in namedDirs)
                    {
                        dirs.Add(path);
                        LoadDirAndFiles(dirs, files, path);
                        // Cancellation during the walk returns null, which RunIndex checks before
                        // using the result.
                        if (CancellationPending) return null;
                    }
                    alldirs.Add(dirindex.Path, dirs);
                    allfiles.Add(dirindex.Path, files);
                }

                // A file root turns every collected file into an IndexFile. Otherwise every
                // collected folder, including the named top folders, becomes an IndexFolder.
                if (dirindex.IsFile)
                {
                    foreach (string path in (List<string>)allfiles[dirindex.Path])
                        alldoc.Add(new IndexFile(dirindex, path));
                }
                else
                {
                    foreach (string path in (List<string>)alldirs[dirindex.Path])
                        alldoc.Add(new IndexFolder(dirindex, path));
                }
            }
            return alldoc;
        }

        /// <summary>
        /// Поиск всех файлов и папок
        /// </summary>
        /// <param name="dirs"></param>
        /// <param name="files"></param>
        /// <param name="folder"></param>
        private void LoadDirAndFiles(List<string> dirs, List<string> files, string folder)
        {
            try
            {
                if (CancellationPending) return;
                // Files are added before subfolders are listed. If listing subfolders throws, the
                // files already found are kept and the rest of that branch is skipped.
                foreach (var ff in System.IO.Directory.GetFiles(folder))
                    files.Add(ff);
                var directorys = System.IO.Directory.GetDirectories(folder);
                foreach (var dir in directorys)
                    dirs.Add(dir);

                // The recursion runs depth-first after all direct subfolders have been recorded.
                foreach (var subdir in directorys)
                    LoadDirAndFiles(dirs, files, subdir);
            }
            catch (UnauthorizedAccessException) { }
            catch (DirectoryNotFoundException) { }
            catch (FileNotFoundException) { }
            catch (PathTooLongException) { }
            catch (Exception ex)
            {
                _log.Error(ex);
            }
        }

        /// <summary>
        /// Поиск документов в индексе
        /// </summary>
        /// <param name="ir"> </param>
        /// <param name="isLoadFields"> </param>
        /// <returns></returns>
        private List<DocumentBase> GetDoc(IndexReader ir, bool isLoadFields)
        {
            var docs = new List<DocumentBase>();
            // Slots up to MaxDoc may include deleted documents, and IsDeleted skips them so that
            // only live entries are wrapped.
            for (int i = 0; i < ir.MaxDoc; i++)
                if (!ir.IsDeleted(i))
                    docs.Add(DocumentBase.Create(ir.Document(i), isLoadFields, 0));
            return docs;
        }

        /// <summary>
        /// Поиск документов в индексе
        /// </summary>
        /// <returns></returns>
        private Hashtable GetDoc(bool isLoadFields)
        {
            var dic = new Hashtable();
            // A missing index folder yields an empty table, so every scanned item counts as new.
            if (!_dirIndex.Exists) return dic;

            using (var ir = IndexReader.Open(_fsDir, false))
            {
                var docs = GetDoc(ir, isLoadFields);
                foreach (var doc in docs)
                    if (!dic.Contains(doc.PathLower))
                        dic.Add(doc.PathLower, doc);
                return dic;
            }
        }

        private void Log(string txt)
        {
            // Informational messages are emitted only in test-log mode.
            if (IsTestLog) _log.Info(txt);
        }
    }
}
