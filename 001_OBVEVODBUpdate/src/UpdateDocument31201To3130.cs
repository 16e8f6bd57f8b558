/*
 * Within the caller's transaction, adds a type 4 Document row with a fixed id, name and template,
 * and then repoints one action's ActionDocument link. GetDocumentAll loads every Document row. If
 * none matches the id, type, name and template, the document is inserted first. After that the
 * action's link to document 293B is deleted and a link to 293D, the newly inserted document, is
 * added for the same procedure. The link rewrite happens only in the run that inserts the
 * document, so a repeat run after success changes nothing. All commands use the given transaction.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class UpdateDocument31201To3130
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update2762To2763));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction tr)
        {
            logger.InfoFormat("Start update Document {0}", "3.120.1 -- 3.130");
            UpdateDocument(connection, tr);
        }

        private static void UpdateDocument(IDbConnection connection, IDbTransaction tr)
        {
            try
            {
                // The snapshot comes from the same connection and transaction as the writes that
                // follow.
                DocumentDS dt = GetDocumentAll(connection, tr);
                // type, booleans and NULL columns are fixed in the SQL. Only the id, name,
                // template, extend and description are passed as parameters.
                string sqlCommandDocC4 =
                    "INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, r_name, r_addr, custom, extend, onblank, blank_id, description, excluded, ref_document_id, checksumm, elems, fields) VALUES (@document_id, 4, @name, @template, false, false, NULL, NULL, NULL, false, @extend, false, NULL, @description, false, NULL, NULL, NULL, NULL);";
                if (documentAllC4 != null)
                {
                    // The first part has no quotes and the string has no trailing ';', so Split
                    // gives exactly three parts: the id, the name and the template.
                    documentAllC4 = documentAllC4.Replace("'", "");
                    string[] doc = documentAllC4.Split(';');
                    // A row with this id but another type, name or template does not match, so the
                    // insert is still attempted.
                    var dr = dt.Document.Cast<DocumentDS.DocumentRow>()
                                            .FirstOrDefault(d => d.document_id == new Guid(doc[0])
                                                                && d.type == 4
                                                                && d.name == doc[1]
                                                                && d.template == doc[2]);
                    if (dr == null)
                    {
                        using (IDbCommand command = connection.CreateCommand())
                        {
                                    command.Transaction = tr;
                                        command.CommandText = sqlCommandDocC4;
                                            command.AddWithValue("@document_id", new Guid(doc[0]));
                                            command.AddWithValue("@name", doc[1]);
                                            command.AddWithValue("@template", doc[2]);
                                            // extend is always "word", and description is an empty
                                            // string rather than NULL.
                                            command.AddWithValue("@extend", "word");
                                            command.AddWithValue("@description", string.Empty);
                                        command.ExecuteNonQuery();
                        }
                        // The delete lists all three key columns, so only this procedure's link
                        // between the action and document 293B is removed.
                        string sqlCommandDelActDoc = "DELETE FROM ActionDocument WHERE action_id = @action_id AND document_id = @document_id AND procedure_id = @procedure_id;";
                        string sqlCommandInsActDoc =
                            "INSERT INTO ActionDocument (procedure_id, action_id, document_id) VALUES (@procedure_id, @action_id, @document_id);";
                        // These ids are hardcoded and do not come from documentAllC4, although
                        // documenIdDelDoc equals its first part.
                        Guid actionIdC4 = new Guid("{00000492-0000-0000-0000-000000000000}");
                        Guid documentIdC4 = new Guid("{0000293B-0000-0000-0000-000000000000}");
                        Guid documenIdDelDoc = new Guid("{0000293D-0000-0000-0000-000000000000}");
                        Guid procedureIdC4 = new Guid("{0000000A-0000-0000-0000-000000000000}");
                            // The delete runs before the insert. They touch different document ids
                            // under the same action and procedure.
                            using (IDbCommand command = connection.CreateCommand())
                            {
                                    command.Transaction = tr;
                                        command.CommandText = sqlCommandDelActDoc;
                                    command.AddWithValue("@action_id", actionIdC4);
                                    command.AddWithValue("@document_id", documentIdC4);
                                    command.AddWithValue("@procedure_id", procedureIdC4);
                                        command.ExecuteNonQuery();
                            }
                            using (IDbCommand command1 = connection.CreateCommand())
                            {
                                command1.Transaction = tr;
                                command1.CommandText = sqlCommandInsActDoc;
                            command1.AddWithValue("@procedure_id", procedureIdC4);
                            command1.AddWithValue("@action_id", actionIdC4);
                            // The new link points at the document inserted above. The Document row
                            // exists before this link is written.
                            command1.AddWithValue("@document_id", documenIdDelDoc);
                            command1.ExecuteNonQuery();
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors from GetDocumentAll are not wrapped there, so they surface here with only
                // this wrapper.
                throw new Exception("Ошибка при обновлении документов", ex);
            }
        }

        /// <summary>
        /// Выбирает документы из БД
        /// </summary>
        /// <returns></returns>
        private static DocumentDS GetDocumentAll(IDbConnection conn, IDbTransaction tr)
        {
            // All Document rows are read with no filter, and the match is done in memory above.
            string strSql = "SELECT document_id, type, name, template, copy_file, add_reports, mail_type, r_name, r_addr, custom, extend, onblank, blank_id, description, excluded, ref_document_id, checksumm, elems, fields FROM Document";
            using (IDbCommand cmd = conn.CreateCommand())
            {
            cmd.CommandText = strSql;
            cmd.Transaction = tr;
            IDbDataAdapter da = DBUpdateFactory.GetAdapter(conn);
            // The mapping sends the default "Table" result into the typed Document table of
            // DocumentDS.
            da.TableMappings.Clear();
            da.TableMappings.Add("Table", "Document");
            da.SelectCommand = cmd;
            DocumentDS dt = new DocumentDS();
            da.Fill(dt);
            return dt;
            }
        }

        /// <summary>
        /// Holds the id, the name and the template path separated by ';'. It is a verbatim string,
        /// so the backslash in the path is kept as written.
        /// </summary>
        private static string documentAllC4 =
           @"{0000293D-0000-0000-0000-000000000000};'Заключение о наличии (отсутствии) признаков преднамеренного и (или) фиктивного банкротства';'Реализация\Заключение о наличии признаков фиктивного и преднамеренного банкротства.doc'";
    }
}
