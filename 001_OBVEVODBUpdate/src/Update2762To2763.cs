/*
 * Adds one row to DocumentParams for a fixed document, parameter and parent id triple, unless the
 * parameter set returned by ParamBO.GetAll already holds that triple. Update logs the version step
 * and calls UpdateDocumentParams. The triple is stored in a static field as quoted Guid texts
 * separated by semicolons, and it is unquoted and split just before use. Any failure, including
 * malformed Guid text, is rethrown as a general Exception that keeps the original as its inner
 * exception.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update2762To2763
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update2762To2763));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection)
        {
            logger.InfoFormat("Start update documentParams {0}", "2.76.2 -- 2.76.3");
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
                // The duplicate check below is made against this ParamsDS, so a matching row must
                // already be present in what GetAll returns.
                ParamsDS pm = ParamBO.GetAll();
                string sqlComm =
                    @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                //004C - Подготовка_материалов_к_совещанию - созыв заседания
                if (subjOrder004C != null)
                {
                    // The unquoted text is written back into the static field, so a later call
                    // strips nothing more. The trailing ';' makes Split return four parts, and
                    // only parts 0 to 2 are read.
                    subjOrder004C = subjOrder004C.Replace("'", "");
                    string[] menId = subjOrder004C.Split(';');
                    // A row counts as a duplicate only when all three ids match. new Guid throws
                    // FormatException on bad text, and the catch below wraps that.
                    var value = pm.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(
                        p => p.document_id == new Guid(menId[0])
                             && p.param_id == new Guid(menId[1])
                             && p.parent_id == new Guid(menId[2]));
                    if (value == null)
                    {
                        // The command comes from the connection with only CommandText set, and no
                        // transaction is attached to it. parent_action_id is always inserted as
                        // NULL.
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
        /// Format is 'document';'param';'parent'; with each Guid in braces and in single quotes.
        /// </summary>
        private static string subjOrder004C =
            @"'{000000A6-0000-0000-0000-000000000000}';'{000000FC-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";
    }
}
