/*
 * Moves one document from one document group to another inside the caller's transaction. It
 * deletes the old link when the snapshot shows it and inserts the new link when the snapshot lacks
 * it. GetDocumentGroupValuesAll loads the snapshot once, before either write, through the adapter
 * DBUpdateFactory picks for Npgsql or OleDb. Every command is enlisted in the given transaction.
 * Errors are wrapped in a general Exception, and snapshot errors are first wrapped in a
 * BOException.
 */
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Data;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update31303To3140
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update31303To3140));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            logger.InfoFormat("Start update documentGroupValues {0}", "3.130.3 -- 3.140");
            UpdateDocumentGroupValues(connection, updateTrans);
        }

        /// <summary>
        /// Выполняет обновление групп документов
        /// </summary>
        /// <param name="connection"></param>
        private static void UpdateDocumentGroupValues(IDbConnection connection, IDbTransaction tr)
        {
            try
            {
                // Both the delete check and the insert check read this one snapshot, so the delete
                // made below is not reflected in it.
                DocumentGroupValuesDS dt = GetDocumentGroupValuesAll(connection, tr);
                string sqlCommandDel = "DELETE FROM DocumentGroupValues WHERE document_id=@document_id AND documentgroup_id=@documentgroup_id;";
                //документ Выбытия и перемещения оборудования требующего специального разрешения
                if (deleteDocument != null)
                {
                    // The quote-free text replaces the static field. Split on ';' gives the
                    // document id, the group id and an empty trailing part.
                    deleteDocument = deleteDocument.Replace("'", "");
                    string[] del = deleteDocument.Split(';');
                    var deletedValue = dt.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>().FirstOrDefault(d => d.document_id == new Guid(del[0]) && d.documentgroup_id == new Guid(del[1]));
                    // A DELETE with this pair removes every matching row, however many exist.
                    if (deletedValue != null)
                    {
                        using (IDbCommand command = connection.CreateCommand())
                        {
                            command.CommandText = sqlCommandDel;
                            // The command joins the caller's transaction, so the delete and the
                            // insert commit or roll back together.
                            command.Transaction = tr;
                            command.AddWithValue("@document_id", new Guid(del[0]));
                            command.AddWithValue("@documentgroup_id", new Guid(del[1]));
                            command.ExecuteNonQuery();
                        }
                    }
                }
            
	            // The insert pair shares the document id with the delete pair but names another
	            // group, so the two operations never touch the same row.
	            string sqlCommand = "INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@document_id, @documentgroup_id);";
                //документ Выбытия и перемещения оборудования требующего специального разрешения
                if (documentAll != null)
                {
                    documentAll = documentAll.Replace("'", "");
                    string[] doc = documentAll.Split(';');
                    var value = dt.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>()
                                            .FirstOrDefault(d => d.document_id == new Guid(doc[0])
                                                                 && d.documentgroup_id == new Guid(doc[1]));
                    // The insert runs only when no snapshot row has both ids.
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
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }
        /// <summary>
        /// Выбирает из БД все группы документов
        /// </summary>
        /// <returns></returns>
        private static DocumentGroupValuesDS GetDocumentGroupValuesAll(IDbConnection conn, IDbTransaction tr)
        {
            // The comma joins with WHERE conditions act as inner joins across all five tables. A
            // link therefore appears only if its document has an ActionDocument row whose action
            // exists in ActionList, and the checks above see only such links. A document with
            // several actions repeats its link rows.
            string strSql = "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id AS procedure_id, AD.action_id AS action_id, D.name AS documentname, D.custom AS customdoc, A.name AS actionname, D.extend AS extend, D.template AS template, D.description AS docdescription, D.excluded as excluded, D.ref_document_id as ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority FROM DocumentGroupValues As DG, Document AS D, DocumentGroup AS G, ActionDocument AS AD, ActionList AS A WHERE DG.document_id=D.document_id AND DG.document_id=AD.document_id AND DG.documentgroup_id=G.documentgroup_id AND A.action_id = AD.action_id "; 
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = strSql;
                    cmd.Transaction = tr;
                    // The adapter type follows the connection type. Connections other than Npgsql
                    // or OleDb raise NotImplementedException, which becomes a BOException below.
                    IDbDataAdapter da = DBUpdateFactory.GetAdapter(conn);
                    da.SelectCommand = cmd;
                    // Routes the default "Table" result into the typed DocumentGroupValues table.
                    da.TableMappings.Add("Table", "DocumentGroupValues");
                    DocumentGroupValuesDS dt = new DocumentGroupValuesDS();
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
        /// The link to add: the document id followed by the new group id.
        /// </summary>
        private static string documentAll =
            @"'{0000293B-0000-0000-0000-000000000000}';'{0000000B-0000-0000-0000-000000000000}';";
        /// <summary>
        /// The link to remove: the same document id with the group id it leaves.
        /// </summary>
        private static string deleteDocument =
            @"'{0000293B-0000-0000-0000-000000000000}';'{00000011-0000-0000-0000-000000000000}';";
    }
}
