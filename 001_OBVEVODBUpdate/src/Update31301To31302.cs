/*
 * Moves one document between document groups inside the caller's transaction. It deletes the
 * document's link to one group if that link exists and adds a link to another group if that link
 * is missing. Both checks read a single DocumentGroupValuesDS, loaded once by
 * GetDocumentGroupValuesAll before either write. The delete therefore cannot affect the insert
 * check, and the two pairs never collide because their group ids differ. GetDocumentGroupValuesAll
 * fills the typed set through the adapter that DBUpdateFactory picks for the connection type, so
 * only Npgsql and OleDb connections work. Every command is enlisted in the passed transaction.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update31301To31302
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update31301To31302));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction tr)
        {
            logger.InfoFormat("Start update documentGroupValues {0}", "3.130.1 -- 3.130.2");
            UpdateDocumentGroupValues(connection, tr);
        }

        /// <summary>
        /// Выполняет обновление групп документов
        /// </summary>
        /// <param name="connection"></param>
        private static void UpdateDocumentGroupValues(IDbConnection connection, IDbTransaction tr)
        {
            try
            {
                // This is the snapshot used for both checks below. It is read on the same
                // connection and transaction as the writes.
                DocumentGroupValuesDS dt = GetDocumentGroupValuesAll(connection, tr);
                string sqlCommandDel = "DELETE FROM DocumentGroupValues WHERE document_id=@document_id AND documentgroup_id=@documentgroup_id;";
                //документ Выбытия и перемещения оборудования требующего специального разрешения
                if (deleteDocument != null)
                {
                    // The field is overwritten with the quote-free text. Split yields the document
                    // id, the group id and an empty part.
                    deleteDocument = deleteDocument.Replace("'", "");
                    string[] del = deleteDocument.Split(';');
                    var deletedValue = dt.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>().FirstOrDefault(d => d.document_id == new Guid(del[0]) && d.documentgroup_id == new Guid(del[1]));
                    // The DELETE is sent only when the pair appears in the snapshot. The statement
                    // removes every row with that pair, not just the one that was found.
                    if (deletedValue != null)
                    {
                        using (IDbCommand command = connection.CreateCommand())
                        {
                            command.CommandText = sqlCommandDel;
                            // OleDb rejects a command whose Transaction is unset while the
                            // connection has a pending local transaction, so each command is
                            // enlisted.
                            command.Transaction = tr;
                            command.AddWithValue("@document_id", new Guid(del[0]));
                            command.AddWithValue("@documentgroup_id", new Guid(del[1]));
                            command.ExecuteNonQuery();
                        }
                    }
                }

                string sqlCommand = "INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@document_id, @documentgroup_id);";
                //документ Выбытия и перемещения оборудования требующего специального разрешения
                if (documentAll != null)
                {
                    // This pair has the same document id as deleteDocument but a different group
                    // id, parsed the same way.
                    documentAll = documentAll.Replace("'", "");
                    string[] doc = documentAll.Split(';');
                    var value = dt.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>()
                                            .FirstOrDefault(d => d.document_id == new Guid(doc[0])
                                                                 && d.documentgroup_id == new Guid(doc[1]));
                    // The insert runs only when the snapshot has no row for this document and
                    // group pair.
                    if (value == null)
                    {
                        using (IDbCommand command = connection.CreateCommand())
                        {
                            command.CommandText = sqlCommand;
                            command.Transaction = tr;
                            command.AddWithValue("@document_id", new Guid(doc[0]));
                            command.AddWithValue("@documentgroup_id", new Guid(doc[1]));
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // A BOException raised while loading the snapshot is caught here too and wrapped a
                // second time.
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }
        /// <summary>
        /// Выбирает из БД все группы документов
        /// </summary>
        /// <returns></returns>
        private static DocumentGroupValuesDS GetDocumentGroupValuesAll(IDbConnection conn, IDbTransaction tr)
        {
            // Inner joins limit the rows to links whose document and group exist; ActionDocument and
            // ActionList are outer-joined so links without them are kept. Repeated document ids across actions give repeated rows.
            // The joins are nested in parentheses, as MS Access requires.
            string strSql = "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id AS procedure_id, AD.action_id AS action_id, D.name AS documentname, D.custom AS customdoc, A.name AS actionname, D.extend AS extend, D.template AS template, D.description AS docdescription, D.excluded as excluded, D.ref_document_id as ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority FROM (((DocumentGroupValues As DG INNER JOIN Document AS D ON DG.document_id=D.document_id) INNER JOIN DocumentGroup AS G ON DG.documentgroup_id=G.documentgroup_id) LEFT OUTER JOIN ActionDocument AS AD ON DG.document_id=AD.document_id) LEFT OUTER JOIN ActionList AS A ON A.action_id = AD.action_id "; 
            // Failures in the query or in filling the set become a BOException with the cause
            // attached.
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = strSql;
                    cmd.Transaction = tr;
                    // NotImplementedException is thrown here for connection types other than
                    // Npgsql or OleDb, and it turns into the BOException below.
                    IDbDataAdapter da = DBUpdateFactory.GetAdapter(conn);
                    da.SelectCommand = cmd;
                    // Maps the adapter's default source table name "Table" to the typed
                    // DocumentGroupValues table, so Fill loads rows into that table instead of
                    // adding a new one.
                    da.TableMappings.Add("Table", "DocumentGroupValues");
                    DocumentGroupValuesDS dt = new DocumentGroupValuesDS();
                    // Joined rows can repeat a document and group pair. The callers only need
                    // FirstOrDefault to find one of them.
                    da.Fill(dt);
                    return dt;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка документов", ex);
            }
        }

        /// <summary>
        /// Target link: the document id followed by the group id the document should gain.
        /// </summary>
        private static string documentAll =
            @"'{0000293D-0000-0000-0000-000000000000}';'{0000000B-0000-0000-0000-000000000000}';";
        /// <summary>
        /// Link to remove: the same document id with the group id it should lose.
        /// </summary>
        private static string deleteDocument =
            @"'{0000293D-0000-0000-0000-000000000000}';'{00000011-0000-0000-0000-000000000000}';";
    }
}
