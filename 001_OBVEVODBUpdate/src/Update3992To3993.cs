/*
 * Adds one DocumentParams row linking a document to a parameter under a given parent, unless
 * ParamBO.GetAll already returns a row with all three ids. Update logs the step and calls
 * UpdateDocumentParams. That method strips the quotes from a static id string, splits it and
 * inserts with parent_action_id set to NULL. The command gets no transaction, and every failure is
 * rethrown as an Exception wrapping the cause.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update3992To3993
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update3992To3993));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection)
        {
            logger.InfoFormat("Start update documentParams {0}", "3.99.2 -- 3.99.3");
            UpdateDocumentParams(connection);
        }

        /// <summary>
        /// Выполняет обновление атрибутов документа
        /// </summary>
        /// <param name="connection"></param>
        private static void UpdateDocumentParams(IDbConnection connection)
        {
            try
            {
                ParamsDS pm = ParamBO.GetAll();
                string sqlComm =
                    @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                //в мероприятии Составить перечень имущества для оценки, по которому планируются торги» 
                //должен быть параметр «Цена продажи за единицу оборудования» процедуры «Конкурсное производство»
                if (actionDocumentParam012F != null)
                {
                    // The unquoted text replaces the static field. Split yields the document,
                    // parameter and parent ids, then an empty part.
                    actionDocumentParam012F = actionDocumentParam012F.Replace("'", "");
                    string[] doc = actionDocumentParam012F.Split(';');
                    // Only a row matching all three ids prevents the insert. A Guid parse error
                    // goes to the catch below.
                    var value = pm.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(
                        r => r.document_id == new Guid(doc[0])
                             && r.param_id == new Guid(doc[1])
                             && r.parent_id == new Guid(doc[2]));
                    if (value == null)
                    {
                        // DBUpdateFactory only sets the command text. The parameters carry an
                        // explicit DbType.Guid.
                        IDbCommand comm = DBUpdateFactory.CreateDbCommand(sqlComm, connection);
                        comm.AddParameterWithValue("@document_id", new Guid(doc[0]), DbType.Guid);
                        comm.AddParameterWithValue("@param_id", new Guid(doc[1]), DbType.Guid);
                        comm.AddParameterWithValue("@parent_id", new Guid(doc[2]), DbType.Guid);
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
        /// The ids are the document, then the parameter, then the parent, each in braces and single
        /// quotes.
        /// </summary>
        private static string actionDocumentParam012F =
            @"'{00000038-0000-0000-0000-000000000000}';'{0000013D-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";
    }
}
