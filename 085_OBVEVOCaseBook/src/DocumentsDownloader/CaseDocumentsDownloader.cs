/*
 * Turns CaseBook case records into court document entries, downloads their PDFs or a whole case
 * archive to disk, and inserts or updates those entries in the database. The public methods all
 * take and return CourtDocInfo collections keyed logically by CaseBookDocId, so the output of one
 * can feed the next: built entries, then those new or newer than what is stored, then those
 * actually downloaded, then those saved. The only instance state is the API service and the event
 * subscribers. Per-document failures are logged or reported through the three events, and the
 * document is left out of the result instead of stopping the run.
 */
using System;
using System.IO;
using System.Linq;
using log4net;
using OBVEVO.CaseBook.Events;
using System.Net;
using OBVEVO.CaseBook.Utility;
using System.Collections.Generic;
using System.ServiceModel;
using GARTARO.Domain;
using OBVEVO.Data;

namespace OBVEVO.CaseBook.DocumentsDownloader
{
    public class CaseDocumentsDownloader
    {
        /// <summary>
        /// Source of PDF streams and case archives; set once in the constructor and used by SaveDoc
        /// and PerformDownloadCaseDocumentsArbitr.
        /// </summary>
        private readonly CaseBookAPIService _caseBookApiService;
        private static readonly ILog _log = LogManager.GetLogger(typeof(CaseDocumentsDownloader));

        /// <summary>
        /// Raised with a wrapped exception carrying a user-readable message when a document or the
        /// archive cannot be fetched over the connection.
        /// </summary>
        public event EventHandler<CaseBookImportExceptionEventArgs> CaseBookImportExceptionCaught;
        /// <summary>
        /// Raised after each file is stored, with the file name and the file store id returned by
        /// FileService.SaveFile.
        /// </summary>
        public event EventHandler<BytesLoadedEventArgs> DocumentLoadedBytes;
        /// <summary>
        /// Raised with the target path when writing a file fails with an IO or access error.
        /// </summary>
        public event EventHandler<FileLoadFailedEventArgs> DocumentLoadFailed;

        public CaseDocumentsDownloader(CaseBookAPIService apiService)
        {
            _caseBookApiService = apiService;
        }

        /// <summary>
        /// Inserts or updates each downloaded document: if an existing Included document has the
        /// same CaseBook id, the new entry takes its database ID and updates that row; otherwise a
        /// new row is created and its ID is written back. Existing documents of any other inclusion
        /// type are not matched, so they lead to a new row. A document whose save throws is logged
        /// and left out, so the returned list holds only stored entries.
        /// </summary>
        public IEnumerable<CourtDocInfo> SaveCourtDocsToDB(IEnumerable<CourtDocInfo> courtDocs, IEnumerable<CourtDocInfo> existingDocs, string saveDir)
        {
            IEnumerable<CourtDocInfo> importantCourtDocs = existingDocs.Where(x => x.IncludeType == (int)CourtDocInclusionTypes.Included);
            List<CourtDocInfo> saveDocs = new List<CourtDocInfo>();
            Dictionary<Guid, CourtDocInfo> importantDocsDictionary = DictionaryBuilder.BuildDictionaryByCaseBookID(importantCourtDocs);
            foreach (var doc in courtDocs)
            {
                try
                {
                    if (importantDocsDictionary.Keys.Contains(doc.CaseBookDocId))
                    {
                        doc.ID = importantDocsDictionary[doc.CaseBookDocId].ID;
                        // Only the file name of the download path is kept under a fixed relative
                        // folder, e.g. C:\Save\A1.pdf becomes that folder plus A1.pdf.
                        doc.FilePath = Path.Combine("Определения суда", Path.GetFileName(doc.FilePath));
                        CourtDocumentsBO.UpdateCourtDocById(doc);
                        saveDocs.Add(doc);
                    }
                    else
                    {
                        doc.FilePath = Path.Combine("Определения суда", Path.GetFileName(doc.FilePath));
                        doc.ID = CourtDocumentsBO.Create(doc);
                        saveDocs.Add(doc);
                    }
                }
                catch (Exception ex)
                {
                    string message = string.Format("Ошибка при сохранении/обновлении судебного акта, загруженного во время обмена данными. CaseBookID: {0},\\r\n{1}", doc.CaseBookDocId, ex);
                    _log.Error(message);
                }
            }
            return saveDocs;
        }

        /// <summary>
        /// Builds one Included entry per CaseBook record that has a file path and, when FromDate is
        /// set, a date on or after it; records with an empty path or an earlier date are skipped.
        /// Each path is joined to SaveDirectory, and the final list is passed through
        /// DocConflictsResolver so no two entries share a file path.
        /// </summary>
        public List<CourtDocInfo> GetAvailableDocuments(IEnumerable<CaseBookInfo> caseBookInfoList, DownloadSettings downloadSettings)
        {
            string caseNumber = downloadSettings.CaseNo;
            string saveDirectory = downloadSettings.SaveDirectory;

            List<CourtDocInfo> docList = new List<CourtDocInfo>();
            foreach (var info in caseBookInfoList)
            {
                if (string.IsNullOrEmpty(info.FilePath))
                    continue;

                if (downloadSettings.FromDate.HasValue && info.Date < downloadSettings.FromDate.Value)
                    continue;

                CourtDocInfo doc = new CourtDocInfo();
                doc.CaseNumber = downloadSettings.CaseNo;
                doc.FilePath = Path.Combine(saveDirectory, info.FilePath);
                doc.CaseBookDocId = info.Id;
                doc.PublishDate = info.Date;
                doc.Type = info.Type.GetTypeId();

                // Content names A and B give the name "A; B"; with no content names, the type and
                // the date as dd.MM.yyyy are used instead.
                if (info.ContentNames.Count > 0)
                    doc.Name = string.Join("; ", info.ContentNames.ToArray());
                else
                    doc.Name = string.Format("{0} от {1}", info.Type, info.Date.ToString("dd.MM.yyyy"));

                doc.IncludeType = (int)CourtDocInclusionTypes.Included;
                doc.InFileStorage = true;
                docList.Add(doc);
            }

            var documents = DocConflictsResolver.GetArrayWithNoDuplicateFilePath(docList);
            docList = documents.ToList();

            return docList;
        }        

        /// <summary>
        /// Keeps, in input order, the documents whose names
        /// CourtDocNameParser.IsAboutProcedureStart accepts.
        /// </summary>
        public List<CourtDocInfo> GetAboutProcedureDocs(List<CourtDocInfo> courtDocs)
        {
            List<CourtDocInfo> aboutProcedureDocList = new List<CourtDocInfo>();
            foreach (var doc in courtDocs)
            {
                bool isAboutProcedure = CourtDocNameParser.IsAboutProcedureStart(doc.Name);
                if (isAboutProcedure)
                {
                    aboutProcedureDocList.Add(doc);
                }
            }
            return aboutProcedureDocList;
        }

        /// <summary>
        /// Downloads the whole case archive and unzips it into saveDirectory, returning docs as
        /// given on success. On a CommunicationException, the wrapped error goes to
        /// CaseBookImportExceptionCaught if it has a handler, and null is returned, so callers must
        /// check for null; other exceptions propagate.
        /// </summary>
        public IEnumerable<CourtDocInfo> DownloadDocsArchieve(string caseNumber, IEnumerable<CourtDocInfo> docs, string saveDirectory)
        {
            try
            {
                PerformDownloadCaseDocumentsArbitr(caseNumber, saveDirectory, docs);
                return docs;
            }
            catch (CommunicationException ex)
            {
                if (CaseBookImportExceptionCaught != null)
                {
                    Exception exception = new Exception("Не удалось загрузить архив с документами", ex);
                    CaseBookImportExceptionCaught(this, new CaseBookImportExceptionEventArgs(exception));
                }
                return null;
            }
        }

        /// <summary>
        /// Fetches each document's PDF to its FilePath through SaveDoc and returns the entries that
        /// succeeded. A failure on one document does not stop the loop: the document is marked
        /// failed and reported by event. Only DataTransferCancelledException ends the whole run.
        /// </summary>
        public IEnumerable<CourtDocInfo> DownloadDocs(string caseNumber, IEnumerable<CourtDocInfo> docs, string saveDirectory = null)
        {
            _log.DebugFormat("Начинаю загрузку документов по делу {0}.", caseNumber);
            List<CourtDocInfo> fileNotSavedOrNotLoaded = new List<CourtDocInfo>();

            foreach (var doc in docs)
            {
                try
                {
                    SaveDoc(doc);
                }
                catch (WebException ex)
                {
                    if (CaseBookImportExceptionCaught != null)
                    {
                        _log.Error(string.Format("Не удалось загрузить документ {0} по причине разрыва соединения", doc.CaseBookDocId), ex);

                        string errorMessage = string.Format("Не удалось загрузить документ {0} по причине разрыва соединения.\n\rПопробуйте загрузить его в следующий раз.", doc.Name);
                        Exception exception = new Exception(errorMessage, ex);
                        CaseBookImportExceptionCaught(this, new CaseBookImportExceptionEventArgs(exception));
                    }
                    fileNotSavedOrNotLoaded.Add(doc);
                }
                catch (DataTransferCancelledException)
                {
                    throw;
                }
                catch (Exception ex)
                {
                    string message = string.Format("Ошибка при сохранении файла судебного акта. CaseBookID: {0}", doc.CaseBookDocId);
                    _log.Error(message, ex);
                    // Only IO and access errors are reported as file failures; an access error is
                    // replaced by a message naming the file path and saying it may be in use.
                    if (ex is IOException || ex is UnauthorizedAccessException)
                    {
                        Exception innerException = null;
                        // saveDirectory defaults to null, and the ?? keeps Path.Combine from
                        // throwing. When doc.FilePath is already absolute, as
                        // GetAvailableDocuments makes it, Path.Combine returns it unchanged.
                        string filePath = Path.Combine(saveDirectory ?? string.Empty, doc.FilePath);
                        if (ex is UnauthorizedAccessException)
                        {
                            string msg = string.Format("Отказано в доступе к файлу {0}, возможно он используется другой программой.", filePath);
                            innerException = new Exception(msg);
                        }
                        else
                        {
                            innerException = ex;
                        }
                        if (DocumentLoadFailed != null)
                            DocumentLoadFailed(this, new FileLoadFailedEventArgs(filePath, innerException));
                    }
                    fileNotSavedOrNotLoaded.Add(doc);
                }
            }
            _log.DebugFormat("Закончил загрузку документов по делу {0}.", caseNumber);

            // The result is rebuilt from all input docs minus the failed ones, e.g. three docs
            // with one failure give two entries. Its order follows the dictionary, not necessarily
            // the input.
            Dictionary<Guid, CourtDocInfo> docDictionary = DictionaryBuilder.BuildDictionaryByCaseBookID(docs);
            foreach (CourtDocInfo doc in fileNotSavedOrNotLoaded)
            {
                docDictionary.Remove(doc.CaseBookDocId);
            }
            return docDictionary.Values;
        }

        /// <summary>
        /// Returns the candidates that have no stored Included counterpart with the same CaseBook
        /// id, or whose counterpart has an earlier PublishDate, i.e. entries that are new or newer
        /// than what is stored.
        /// </summary>
        public List<CourtDocInfo> GetNotDownloadedDocsList(IEnumerable<CourtDocInfo> docList, IEnumerable<CourtDocInfo> existingDocs)
        {
            Dictionary<Guid, CourtDocInfo> documentsDictionary = DictionaryBuilder.BuildDictionaryByCaseBookID(docList);
            IEnumerable<CourtDocInfo> importantCourtDocs = existingDocs.Where(x => x.IncludeType == (int)CourtDocInclusionTypes.Included);
            Dictionary<Guid, CourtDocInfo> importantDocsDictionary = DictionaryBuilder.BuildDictionaryByCaseBookID(importantCourtDocs);
            Dictionary<Guid, CourtDocInfo> notDownloadedDocs = Diff(documentsDictionary, importantDocsDictionary);
            return notDownloadedDocs.Values.ToList();
        }

        /// <summary>
        /// Passes the candidates together with only the existing Excluded documents to
        /// DocConflictsResolver; Included documents take no part in the path check.
        /// </summary>
        public List<CourtDocInfo> RenameConflictDocumentInfo(IEnumerable<CourtDocInfo> docList, IEnumerable<CourtDocInfo> existingDocs)
        {
            IEnumerable<CourtDocInfo> unimportantCourtDocs = existingDocs.Where(x => x.IncludeType == (int)CourtDocInclusionTypes.Excluded);
            return DocConflictsResolver.GetArrayWithNoDuplicateFilePath(docList, unimportantCourtDocs).ToList();
        }

        /// <summary>
        /// Keeps the baseDict entries whose key is missing from newDict or whose newDict entry has
        /// an older PublishDate. The result is keyed by each entry's CaseBookDocId.
        /// </summary>
        private Dictionary<Guid, CourtDocInfo> Diff(Dictionary<Guid, CourtDocInfo> baseDict, Dictionary<Guid, CourtDocInfo> newDict)
        {
            Dictionary<Guid, CourtDocInfo> diff = new Dictionary<Guid, CourtDocInfo>();
            foreach (Guid key in baseDict.Keys)
            {
                // E.g. a candidate published on day 10 against a stored copy from day 5 is kept;
                // with a stored copy from day 10 or later, it is dropped.
                if (!newDict.ContainsKey(key) || newDict[key].PublishDate < baseDict[key].PublishDate)
                    diff.Add(baseDict[key].CaseBookDocId, baseDict[key]);
            }
            return diff;
        }

        /// <summary>
        /// Creates the parent folder of doc.FilePath if needed, streams the PDF from the API into
        /// FileService.SaveFile at that path, then raises DocumentLoadedBytes. Every error is
        /// rethrown so DownloadDocs counts the document as failed; the events here only add
        /// reporting.
        /// </summary>
        private void SaveDoc(CourtDocInfo doc)
        {
            string saveDir = doc.FilePath;
            string dirName = Path.GetDirectoryName(saveDir);
            if (!Directory.Exists(Path.GetDirectoryName(saveDir)))
                Directory.CreateDirectory(dirName);

            Guid docId = doc.CaseBookDocId;
            try
            {
                _log.DebugFormat("Загрузка документа CaseBookID: {0}..", doc.CaseBookDocId);
                using (Stream stream = _caseBookApiService.GetPdfDocument(docId))
                {
                    _log.Debug("..успешно завершена");
                    _log.DebugFormat("Сохранение документа CaseBookID: {0} в ФХ..", doc.CaseBookDocId);
                    long fileStoreId = FileService.SaveFile(stream, saveDir);
                    _log.Debug("..успешно завершено");
                    if (DocumentLoadedBytes != null)
                        DocumentLoadedBytes(this, new BytesLoadedEventArgs(Path.GetFileName(saveDir), fileStoreId));
                    stream.Close();
                }
            }
            catch (CaseBookException ex)
            {
                if (CaseBookImportExceptionCaught != null)
                {
                    _log.Error(string.Format("Не удалось загрузить документ {0} по причине разрыва соединения", doc.CaseBookDocId), ex);

                    string errorMessage = string.Format("Не удалось загрузить документ {0} по причине разрыва соединения.\r\nПопробуйте загрузить его в следующий раз.", doc.Name);
                    Exception exception = new Exception(errorMessage, ex);
                    CaseBookImportExceptionCaught(this, new CaseBookImportExceptionEventArgs(exception));
                    throw;
                }
                else
                {
                    throw;
                }
            }
            catch (IOException ex)
            {
                if (DocumentLoadFailed != null)
                {
                    DocumentLoadFailed(this, new FileLoadFailedEventArgs(saveDir, ex));
                    // With a handler attached, the IOException is rethrown wrapped in a plain
                    // Exception, so the IOException branch in DownloadDocs does not raise
                    // DocumentLoadFailed a second time.
                    throw new Exception(ex.Message, ex);
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// fromDate and toDate go straight to the API, and the only caller here leaves both null.
        /// The archive stream is disposed once UnZipFile has extracted it.
        /// </summary>
        private void PerformDownloadCaseDocumentsArbitr(string caseNumber, string saveDirectory, IEnumerable<CourtDocInfo> docs, DateTime? fromDate = null, DateTime? toDate = null)
        {
            using (Stream stream = _caseBookApiService.GetCaseDocumentsArbitr(caseNumber, fromDate, toDate))
            {
                FileService.UnZipFile(stream, saveDirectory);
            }
        }

    }//class CaseDocumentsDownloader
}
