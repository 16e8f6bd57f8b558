/*
 * Runs two fixed data steps in order. First it links a document to an action through
 * ActionDocumentBO.AddDocumentToAction, using three hard-coded ids. It then inserts one
 * DocumentParams row built from insert_docs, unless a param row with the same document, param and
 * parent ids already exists. Each step wraps any failure in an exception with its own message.
 */
namespace OBVEVO.DBUpdate
{
    #region

    using System;
    using System.Data;
    using System.Linq;

    using log4net;

    using OBVEVO.Data;
    using OBVEVO.Data.BO;

    #endregion

    /// <summary>
    /// Обновление документов в мероприятиях 3.96.3->3.97
    /// </summary>
    public class UpdateActionDocument3963To3970
    {
        /// <summary>
        /// The logger.
        /// </summary>
        private readonly ILog _logger = LogManager.GetLogger(typeof(UpdateActionDocument3963To3970));

        /// <summary>
        /// Three quoted GUIDs separated by semicolons, in the order document_id, param_id,
        /// parent_id. The trailing separator yields an empty fourth element, which is never read.
        /// </summary>
        private static string insert_docs = "'{000001A8-0000-0000-0000-000000000000}';'{00000001-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";

        public void Update(IDbConnection connection)
        {
            this._logger.InfoFormat("Start update action documents verson {0}", "3.96.3 -- 3.97.0");
            //Добавление корневого документа
            AddRootDoc(connection);
            //Добавление недостающего параметра
            DeleteParams(connection);
        }

        /// <summary>
        /// Дадбавление корневого документа.
        /// </summary>
        /// <param name="d">IDbConnection.</param>
        private static void AddRootDoc(IDbConnection d)
        {
            try
            {
                var actionDocs = ActionDocumentBO.GetAll();
                string messageError = string.Empty;
                // The error text returned through messageError is not checked here.
                ActionDocumentBO.AddDocumentToAction(
                    new Guid("{00000005-0000-0000-0000-000000000000}"),
                    new Guid("{00000403-0000-0000-0000-000000000000}"),
                    new Guid("{00002742-0000-0000-0000-000000000000}"),
                    ref messageError);
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении спика документов в мероприятиях", exception);
            }
        }

        /// <summary>
        /// Добавление недостающих параметров.
        /// </summary>
        /// <param name="d">IDbConnection.</param>
        private static void DeleteParams(IDbConnection d)
        {
            try
            {
                var paramsDS = ParamBO.GetAll();
                // parent_action_id is always written as NULL for this row.
                string sqlCommand = "INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";

                if (insert_docs != null)
                {
                    // The static field is overwritten with its unquoted form so each part can be
                    // parsed as a Guid. A later call finds no quotes left and parses the same
                    // three values.
                    insert_docs = insert_docs.Replace("'", "");
                    string[] par = insert_docs.Split(';');
                    // The lookup against all loaded params makes the insert happen only once.
                    // Running the update again finds the existing row and skips the INSERT.
                    var figurp = paramsDS.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(x => x.document_id == new Guid(par[0]) && x.param_id == new Guid(par[1]) && x.parent_id == new Guid(par[2]));
                    if (figurp == null)
                    {
                        IDbCommand dbCommand = d.CreateCommand();
                        dbCommand.CommandText = sqlCommand;
                        dbCommand.AddWithValue("@document_id", new Guid(par[0]));
                        dbCommand.AddWithValue("@param_id", new Guid(par[1]));
                        dbCommand.AddWithValue("@parent_id", new Guid(par[2]));
                        dbCommand.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении параметров документа", exception);
            }
        }
    }

}
