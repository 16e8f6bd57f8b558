/*
 * Event-argument types for notifications: the court documents available for download together with
 * a save directory, the bytes loaded into a saved file, and an import error. A file-load failure
 * adds the failing file path to the import-error type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain;

namespace OBVEVO.CaseBook.Events
{
    public class ActualDocumentsInfoEventArgs : EventArgs
    {
        public IEnumerable<CourtDocInfo> AvailableDocs { get; set; }

        public string SaveDirectory { get; set; }

        /// <summary>
        /// The count is taken by enumerating AvailableDocs on every read, so a lazy sequence is
        /// evaluated again each time; a null list gives 0.
        /// </summary>
        public int DocsCount
        {
            get
            {
                if (this.AvailableDocs != null)
                    return this.AvailableDocs.Count();
                else
                    return 0;
            }
        }

        public ActualDocumentsInfoEventArgs(IEnumerable<CourtDocInfo> docList, string saveDir)
        {
            this.AvailableDocs = docList;
            this.SaveDirectory = saveDir;
        }
    }

    public class BytesLoadedEventArgs : EventArgs
    {
        /// <summary>
        /// Путь до сохранённого файла.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Количество загруженных байтов.
        /// </summary>
        public Int64 LoadedCount { get; set; }

        public BytesLoadedEventArgs(string path, long bytesCount)
        {
            this.Path = path;
            this.LoadedCount = bytesCount;
        }
    }

    public class CaseBookImportExceptionEventArgs : EventArgs
    {
        public Exception Error { get; set; }

        public CaseBookImportExceptionEventArgs(Exception err)
        {
            this.Error = err;
        }
    }

    /// <summary>
    /// Derives from the import-error type, so handlers written for that type also receive file-load
    /// failures, with the path added.
    /// </summary>
    public class FileLoadFailedEventArgs : CaseBookImportExceptionEventArgs
    {
        public string FilePath { get; set; }

        public FileLoadFailedEventArgs(string filepath, Exception error) : base(error)
        {
            this.FilePath = filepath;
            this.Error = error;
        }
    }
}
