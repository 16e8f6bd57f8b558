/*
 * Applies two separate data fixes, each skipped when its row is already present. One adds a
 * DocumentParams row for a document, parameter and parent triple. The other adds an ActionDocument
 * row for a procedure, action and document triple. Update runs them in that order, and each has
 * its own try. A failure in the first ends the update before the second runs. Neither fix sets a
 * transaction on its command, and each decodes its ids from a quoted, semicolon-separated static
 * string.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update3962To3963
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update3962To3963));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection)
        {
            logger.InfoFormat("Start update documentParams {0}", "3.96.2 -- 3.66.3");
            UpdateDocumentParams(connection);
            UpdateActionDocument(connection);
        }

        /// <summary>
        /// Выполняет обновление атрибутов документа
        /// </summary>
        /// <param name="connection"></param>
        private static void UpdateDocumentParams(IDbConnection connection)
        {
            try
            {
                // The DocumentParams duplicate check below reads this set, not the table directly.
                ParamsDS pm = ParamBO.GetAll();
                string sqlComm =
                    @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                //00AC - Инициирование_процедуры_финансового-оздоровления - Временный управляющий
                if (documentParamTempUprBalKap != null)
                {
                    // Stripping writes back to the static field. The trailing ';' gives a fourth,
                    // empty part that is not read.
                    documentParamTempUprBalKap = documentParamTempUprBalKap.Replace("'", "");
                    string[] menId = documentParamTempUprBalKap.Split(';');
                    // A row blocks the insert only when the document, parameter and parent ids all
                    // match.
                    var value = pm.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(
                        p => p.document_id == new Guid(menId[0])
                             && p.param_id == new Guid(menId[1])
                             && p.parent_id == new Guid(menId[2]));
                    if (value == null)
                    {
                        // The command comes from DBUpdateFactory with the text set, and each Guid
                        // is typed explicitly as DbType.Guid.
                        IDbCommand comm = DBUpdateFactory.CreateDbCommand(sqlComm, connection);
                        comm.AddParameterWithValue("@document_id", new Guid(menId[0]), DbType.Guid);
                        comm.AddParameterWithValue("@param_id", new Guid(menId[1]), DbType.Guid);
                        comm.AddParameterWithValue("@parent_id", new Guid(menId[2]), DbType.Guid);
                        comm.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении параметров документа", ex);
            }
        }

        /// <summary>
        /// Inserts one ActionDocument link unless the set from ActionDocumentBO.GetAll already has
        /// the same procedure, action and document. Errors are wrapped with the cause kept.
        /// </summary>
        private static void UpdateActionDocument(IDbConnection connection)
        {
            try
            {
                //в мероприятии Подготовка_материалов_к_совещанию - созыв заседания должен быть включен в список документов процедуры - Повестка собрания кредиторов
                ActionDocumentDS adDS = ActionDocumentBO.GetAll();
                string sqlComm =
                    @"INSERT INTO ActionDocument (procedure_id,action_id,document_id) VALUES (@procedure_id,@action_id,@document_id);";
                if (actionDocumentBal != null)
                {
                    // After the quotes are removed, Split gives five parts: three Guids, the text
                    // False and an empty part. Only the first three are read.
                    actionDocumentBal = actionDocumentBal.Replace("'", "");
                    string[] doc = actionDocumentBal.Split(';');
                    // The duplicate test compares the procedure, action and document ids, in the
                    // same order as the insert parameters.
                    var value = adDS.ActionDocument.Cast<ActionDocumentDS.ActionDocumentRow>().FirstOrDefault(
                        r => r.procedure_id == new Guid(doc[0])
                             && r.action_id == new Guid(doc[1])
                             && r.document_id == new Guid(doc[2]));
                    if (value == null)
                    {
                        IDbCommand comm = connection.CreateCommand();
                        comm.CommandText = sqlComm;
                        comm.AddWithValue("@procedure_id", new Guid(doc[0]));
                        comm.AddWithValue("@action_id", new Guid(doc[1]));
                        comm.AddWithValue("@document_id", new Guid(doc[2]));
                        // Only those three columns are given, so any other ActionDocument columns
                        // take their database defaults.
                        comm.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении спика документов в мероприятиях", ex);
            }
        }

        /// <summary>
        /// Ids are listed as document, parameter and then parent, each quoted, with a trailing ';'.
        /// </summary>
        private static string documentParamTempUprBalKap =
            @"'{000001BD-0000-0000-0000-000000000000}';'{00000285-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";
        /// <summary>
        /// Ids are listed as procedure, action and document, followed by a quoted flag.
        /// </summary>
        private static string actionDocumentBal =
            @"'{00000006-0000-0000-0000-000000000000}';'{00000476-0000-0000-0000-000000000000}';'{00002813-0000-0000-0000-000000000000}';'False';";
    }
}
