/*
 * Maps court document records between CourtDocInfo objects and CourtDocRow rows of a
 * DocumentResult set, and runs their insert, load, update, delete, count and date queries through
 * CaseBookDocumentAdapter on the shared DbConnectionManager connection. The three writers build or
 * bind a single record, open a ReadCommitted transaction and enlist the command the adapter will
 * run. Most readers bind a parameter to a chosen adapter command, fill a fresh set and convert
 * rows with RowToDocument. A Guid.Empty CaseBookDocId is stored as NULL and read back as the
 * default value, so that field round-trips. Two path helpers turn a stored file path into a usable
 * one, depending on whether the document lives in file storage.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Accounts;
using GARTARO.Domain;
using App.Data2;
using App.Data4;
using DataAccess;

namespace DataSync
{
    /// <summary>
    /// Доступ к данным по информации о судебных актах по делу
    /// </summary>
    [ComVisibleAttribute(true)]

    public class CourtDocRepository
    {

        #region public
        /// <summary>
        /// Сохранение нового судебного акта
        /// </summary>
        /// <param name="bookDoc">Сохраняемый судебный акт</param>
        /// <returns>Идентификатор сохранённого судебного акта</returns>
        public static Guid InsertDocument(CourtDocInfo bookDoc)
        {
            CourtDocRow tempDataRow;

            DocumentResult cds = new DocumentResult();

            tempDataRow = cds.CourtDocInfo.NewCourtDocInfoRow();

            // The id is generated here rather than by the database, and it is what the method
            // returns on success.
            tempDataRow.ID = Guid.NewGuid();//Идентификатор
            tempDataRow.DocType = bookDoc.Type;//Тип судебного акта
            tempDataRow.DocName = bookDoc.Name;//Название документа
            // .Date drops the time, so a publish time of 14:30 is stored as midnight of the same
            // day. UpdateDocument does the same.
            tempDataRow.PublicationDate = bookDoc.PublishDate.Date;//Датавремя публикации
            tempDataRow.IncludeType = bookDoc.IncludeType;
            tempDataRow.FilePath = bookDoc.FilePath;//Путь до файла
            tempDataRow.ManprocId = bookDoc.ManprocId;//Идентификатор дела
            tempDataRow.CaseNumber = bookDoc.CaseNumber;
            tempDataRow.InFileStorage = bookDoc.InFileStorage;

            // Guid.Empty means there is no case book document and is stored as NULL. RowToDocument
            // leaves CaseBookDocId at its default for NULL, so the value round-trips.
            if (bookDoc.CaseBookDocId != Guid.Empty)
                tempDataRow.CaseBookDocId = bookDoc.CaseBookDocId;
            //Идентификатор таблицы судебных актов
            else
                tempDataRow.SetCaseBookDocIdNull();
            tempDataRow.IsClaimsSaved = bookDoc.IsClaimsSaved;

            CaseBookDocumentAdapter db = null;

            try
            {
                db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                db.DataAdapter.InsertCommand.Transaction = db.Transaction;
                // The row is added only after the transaction is open. It is then in the Added
                // state when Update runs, so it goes through the enlisted InsertCommand.
                cds.CourtDocInfo.AddCourtDocInfoRow(tempDataRow);
                db.DataAdapter.Update(cds);
                db.Transaction.Commit();
                return tempDataRow.ID;
            }
            catch (Exception ex)
            {
                // Rollback runs only if the adapter was created. The exception is then rethrown
                // wrapped, with the original as the inner exception.
                if (db != null) db.Transaction.Rollback();
                throw new DataAccessException("Ошибка сохранения нового судебного акта", ex);
            }
        }

        /// <summary>
        /// Получить данные по всем судебным аактам во всех делах
        /// </summary>
        public static DocumentResult LoadAllDocuments()
        {

            try
            {
                CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);

                DocumentResult cds = new DocumentResult();

                // No parameter is bound, so SecondaryCommand fills the set with every row it
                // returns.
                db.DataAdapter.SelectCommand = db.SecondaryCommand;
                db.DataAdapter.Fill(cds);

                return cds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка выборки документов", ex);
            }
        }

        /// <summary>
        /// Returns the first row of LoadDocumentsByCase for this id as a CourtDocInfo, or null when
        /// no row comes back. The CourtDocInfo created first is replaced by that result.
        /// </summary>
        public static CourtDocInfo GetDocumentById(Guid Id)
        {
            
                CourtDocInfo doc = new CourtDocInfo();
                
                doc = FirstDocument(LoadDocumentsByCase(Id));
                return doc;
            
        }

        private static CourtDocInfo FirstDocument(DocumentResult cds)
        {
            // An empty set yields null rather than an exception, so callers must check the result.
            if (cds.CourtDocInfo.Count == 0)
                return null;

            return RowToDocument(cds.CourtDocInfo[0]);
        }

        /// <summary>
        /// Получения судебного акта по Id
        /// </summary>
        /// <param name="Id">Идентификатор судебного акта по Id</param>
        /// <returns></returns>
        public static DocumentResult LoadDocumentsByCase(Guid Id)
        {
            try
            {
                CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);

                DocumentResult cds = new DocumentResult();
                // The cast reads SelectCommand as declared on AdapterBase, unlike
                // LoadDocumentList, which reads it without a cast.
                db.DataAdapter.SelectCommand = ((AdapterBase)db).SelectCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, CourtDocInfoHelper.GLOBALID, RecordHelper.ToDbValue(Id));
                db.DataAdapter.Fill(cds);


                return cds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения документа по id", ex);
            }
        }

        public static DocumentResult LoadDocumentsByKey(Guid Id)
        {
            try
            {
                CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);

                DocumentResult cds = new DocumentResult();
                db.DataAdapter.SelectCommand = db.InsertCommand;
                // Unlike the other loaders, this one binds the guid as it is, without
                // RecordHelper.ToDbValue, to the command exposed as InsertCommand.
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, CourtDocInfoHelper.CASEBOOKDOC_ID, Id);
                db.DataAdapter.Fill(cds);

                return cds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения документа по id", ex);
            }
        }

        /// <summary>
        /// Получить все судебные акты одного дела
        /// </summary>
        /// <param name="Id">Идентификатор дела</param>
        /// <returns>Все документы дела</returns>
        public static List<CourtDocInfo> LoadDocumentList(Guid Id, bool allowDiff = false)
        {
            // The list is created before the query, so an empty result returns an empty list
            // rather than null.
            List<CourtDocInfo> docs = new List<CourtDocInfo>();

            try
            {
                CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);

                DocumentResult cds = new DocumentResult();

                db.DataAdapter.SelectCommand = db.SelectCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, CourtDocInfoHelper.MANPROC_ID, RecordHelper.ToDbValue(Id));
                db.DataAdapter.Fill(cds);

                IEnumerable<CourtDocRow> query = null;

                // With allowDiff set, only rows that have a CaseBookDocId are kept. Otherwise
                // every row for the case is returned.
                if (allowDiff)
                    query = from courtdocInfos in cds.CourtDocInfo
                            where !courtdocInfos.IsCaseBookDocIdNull()
                            select courtdocInfos;
                else
                    query = from courtdocInfos in cds.CourtDocInfo
                            select courtdocInfos;



                foreach (CourtDocRow row in query.ToList())
                {
                    CourtDocInfo doc = RowToDocument(row);
                    if (doc != null)
                        docs.Add(doc);
                }

                return docs;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения записей о судебных актах", ex);
            }
        }

        /// <summary>
        /// Получить судебный акт для дела по дате публикации
        /// </summary>
        /// <param name="date">Дата публикации</param>
        /// <param name="caseId">Идентификатор дела</param>
        /// <returns>Найденный документ или null</returns>
        public static CourtDocInfo FindDocumentByDateAndCase(DateTime date, Guid caseId)
        {
            try
            {
                CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);

                DocumentResult cds = new DocumentResult();
                // Date and case id are bound, in that order, to the command exposed as
                // UpdateCommand. The date is passed as given, including any time part.
                db.DataAdapter.SelectCommand = db.UpdateCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, CourtDocInfoHelper.PUBLICATION_DATE, RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, CourtDocInfoHelper.MANPROC_ID, RecordHelper.ToDbValue(caseId));
                db.DataAdapter.Fill(cds);

                // When several documents share the date, only the first row returned is used.
                if (cds.CourtDocInfo.Count > 0)
                {
                    CourtDocInfo docInfo = RowToDocument(cds.CourtDocInfo[0]);
                    if (docInfo != null)
                        return docInfo;
                }
                return null;

            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения даты публикации", ex);
            }
        }

        /// <summary>
        /// Редактирование судебного акта
        /// </summary>
        /// <param name="docInfo">Редактируемый судебный акт</param>
        public static void UpdateDocument(CourtDocInfo docInfo)
        {

            CourtDocRow tempDataRow;

            DocumentResult cds = new DocumentResult();
            // Set the global ID
            tempDataRow = cds.CourtDocInfo.NewCourtDocInfoRow();
            // The row keeps the caller's ID so that the update targets the existing record. The
            // other columns are copied the same way as in InsertDocument.
            tempDataRow.ID = docInfo.ID;
            tempDataRow.DocType = docInfo.Type;
            tempDataRow.DocName = docInfo.Name;
            tempDataRow.PublicationDate = docInfo.PublishDate.Date;
            tempDataRow.IncludeType = docInfo.IncludeType;
            tempDataRow.FilePath = docInfo.FilePath;
            tempDataRow.ManprocId = docInfo.ManprocId;
            tempDataRow.CaseNumber = docInfo.CaseNumber;
            tempDataRow.InFileStorage = docInfo.InFileStorage;
            if (docInfo.CaseBookDocId != Guid.Empty)
                tempDataRow.CaseBookDocId = docInfo.CaseBookDocId;
            else
                tempDataRow.SetCaseBookDocIdNull();
            tempDataRow.IsClaimsSaved = docInfo.IsClaimsSaved;
            cds.CourtDocInfo.AddCourtDocInfoRow(tempDataRow);
            // AcceptChanges turns the new row from Added into Unchanged, and SetModified then
            // marks it Modified. Without this pair, the adapter would see an Added row and run an
            // insert instead of an update.
            cds.CourtDocInfo.AcceptChanges();
            cds.CourtDocInfo[0].SetModified();


            CaseBookDocumentAdapter db = null;

            try
            {
                db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                db.DataAdapter.UpdateCommand.Transaction = db.Transaction;
                // ID and case id are bound directly on UpdateCommand before the update runs.
                DbAdapterHelper.AddValueParameter(db.DataAdapter.UpdateCommand, CourtDocInfoHelper.GLOBALID, docInfo.ID);
                DbAdapterHelper.AddValueParameter(db.DataAdapter.UpdateCommand, CourtDocInfoHelper.MANPROC_ID, docInfo.ManprocId);

                // GetChanges yields the single Modified row; the null and count checks skip
                // UpdateTable when no change set is returned.
                DataTable toUpdateChange = cds.CourtDocInfo.GetChanges(DataRowState.Modified);
                if (toUpdateChange != null &&
                    toUpdateChange.Rows.Count > 0)
                    DbAdapterHelper.UpdateTable(db.DataAdapter, toUpdateChange);

                db.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (db != null)
                {
                    db.Transaction.Rollback();
                    throw new DataAccessException("Ошибка сохранения структуры документов", ex);
                }
            }
            
        }

        /// <summary>
        /// Удаление судебного акта
        /// </summary>
        /// <param name="bookDocId">Идентификатор удаляемого документа</param>
        public static void DeleteDocument(Guid bookDocId)
        {
            CaseBookDocumentAdapter db = null;

            try
            {
                db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)db).DeleteCommand.Transaction = db.Transaction;
                // Binds the id to DeleteCommand and runs it directly inside the transaction. The
                // affected-row count is not checked, so an unknown id commits with nothing
                // removed.
                DbAdapterHelper.AddValueParameter(((AdapterBase)db).DeleteCommand, CourtDocInfoHelper.GLOBALID, RecordHelper.ToDbValue(bookDocId));
                ((AdapterBase)db).DeleteCommand.ExecuteNonQuery();
                db.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (db != null)
                    db.Transaction.Rollback();
                throw new DataAccessException("Ошибка удаления документа", ex);
            }

        }

        /// <summary>
        /// Получение судебного акта
        /// </summary>
        /// <param name="dataRow">Выбранный документ</param>
        /// <returns>Документ типа CourtDocInfo</returns>
        public static CourtDocInfo RowToDocument(CourtDocRow dataRow)
        {
            CourtDocInfo docInfo = new CourtDocInfo();

            docInfo.ID = dataRow.ID;
            // StringValue maps DBNull to an empty string, and Convert.ToInt32 throws
            // FormatException on an empty string. A NULL DocType therefore fails here, and a NULL
            // IncludeType fails the same way.
            docInfo.Type = Convert.ToInt32(StringValue(dataRow, CourtDocInfoHelper.DOCTYPE));
            docInfo.Name = StringValue(dataRow, CourtDocInfoHelper.DOCNAME);
            docInfo.PublishDate = Convert.ToDateTime(Interaction.IIf(Convert.IsDBNull(dataRow[CourtDocInfoHelper.PUBLICATIONDATE]), string.Empty, dataRow.PublicationDate));
            docInfo.IncludeType = Convert.ToInt32(StringValue(dataRow, CourtDocInfoHelper.INCLUDETYPE));
            docInfo.FilePath = StringValue(dataRow, CourtDocInfoHelper.FILEPATH);
            docInfo.ManprocId = dataRow.ManprocId;
            docInfo.CaseNumber = StringValue(dataRow, CourtDocInfoHelper.CASENUMBER);
            docInfo.InFileStorage = dataRow.InFileStorage;
            docInfo.IsClaimsSaved = dataRow.IsClaimsSaved;
            // A NULL CaseBookDocId leaves the property at its default, matching how InsertDocument
            // and UpdateDocument store Guid.Empty as NULL.
            if (!dataRow.IsCaseBookDocIdNull())
                docInfo.CaseBookDocId = dataRow.CaseBookDocId;

            return docInfo;
        }

        public static DateTime? GetDocumentDate(Guid manprocId)
        {
            try
            {
                // Runs the command exposed as DeleteCommand as a scalar query with the case id,
                // reading the first column of the first row.
                var command = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection).DeleteCommand;

                DbAdapterHelper.AddValueParameter(command, CourtDocInfoHelper.MANPROC_ID, RecordHelper.ToDbValue(manprocId));

                var result = command.ExecuteScalar();
                // No row gives null and a NULL value gives DBNull; both cases return null instead
                // of a date.
                if ((result != null) && (! result.Equals(DBNull.Value)))
                    return Convert.ToDateTime(result);
                return null;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения даты публикации", ex);
            }
        }
        private static string StringValue(CourtDocRow dataRow, string columnName)
        {
            // Reads a column by name and returns an empty string for DBNull. Other values go
            // through Convert.ToString.
            return Convert.ToString(Interaction.IIf(Convert.IsDBNull(dataRow[columnName]), string.Empty, dataRow[columnName]));
        }

        /// <summary>
        /// получить число судебных актов для дела
        /// </summary>
        /// <param name="Id">Id дела</param>
        /// <returns>число судебных актов для дела</returns>
        public static int CountDocumentsForCase(Guid Id)
        {
            try
            {
                IDbCommand sqlc = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection).SelectCountByManprocIdCommand;

                // The using block disposes the command after the scalar read, including when the
                // read fails.
                using (sqlc)
                {
                    DbAdapterHelper.AddParameter(sqlc, CourtDocInfoHelper.MANPROC_ID, Id, DbType.Guid);

                    object result = sqlc.ExecuteScalar();

                    // ExecuteScalar returns null when no row comes back. Convert.ToInt32(null) is
                    // 0, so no row and a NULL value both give 0.
                    if (!Convert.IsDBNull(result))
                        return Convert.ToInt32(result);
                    else
                        return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения записи о судебных актах", ex);
            }
        }

        public static IEnumerable<Guid> GetDocumentIds(Guid manprocId)
        {
            CaseBookDocumentAdapter db = new CaseBookDocumentAdapter(ref DbConnectionManager.Connection);
            List<Guid> mpid = new List<Guid>();
            try
            {
                // The command comes already bound with manprocId. Each row's first column must be
                // a Guid, or GetGuid throws and the error is wrapped.
                IDbCommand trm_list = db.CreateSelectByCaseBookCommand(manprocId);

                using (trm_list)
                {

                    IDataReader dr = trm_list.ExecuteReader();

                    using (dr)
                    {
                        while (dr.Read())
                        {
                            mpid.Add(dr.GetGuid(0));
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка получения записи о судебных актах", ex);
            }

            // Returns the list even when it is empty. Ids appear in the order the reader yields
            // them.
            return mpid;
        }

        /// <summary>
        /// Documents in file storage keep a path relative to the case folder from DocumentPaths,
        /// while others keep the path as stored. Path.Combine returns FilePath alone when FilePath
        /// is itself rooted.
        /// </summary>
        public static string ResolveFullPath(CourtDocInfo doc)
        {
            if (doc.InFileStorage)
            {
                return Path.Combine(DocumentPaths.GetDocumentFolder(doc.ManprocId, null), doc.FilePath);
            }
            else
            {
                return doc.FilePath;
            }
        }

        /// <summary>
        /// Applies the same rule as ResolveFullPath to a row directly, so no CourtDocInfo has to be
        /// built.
        /// </summary>
        public static string ResolveRowPath(CourtDocRow doc)
        {
            if (doc.InFileStorage)
            {
                return Path.Combine(DocumentPaths.GetDocumentFolder(doc.ManprocId, null), doc.FilePath);
            }
            else
            {
                return doc.FilePath;
            }
        }


        /// <summary>
        /// Returns true only when the root is more than a bare separator. On Windows,
        /// "C:\docs\a.pdf" has root "C:\" and gives true, while "\docs\a.pdf" has root "\" and
        /// gives false. "docs\a.pdf" or null has no root and also gives false.
        /// </summary>
        public static bool IsRootedPath(string path) 
        {
            string root = Path.GetPathRoot(path);
            if (!string.IsNullOrEmpty(root))
            {
                if (root != Path.DirectorySeparatorChar.ToString())
                    return true;
                else
                    return false;
            }
            return false;
        }

        #endregion


    }
}
