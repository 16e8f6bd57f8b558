/*
 * Links one document to one document group in DocumentGroupValues when the links returned by
 * DocumentGroupValuesBO.GetAll do not already hold that pair. Update logs the step and calls
 * UpdateDocumentGroupValues. That method decodes the pair from a static quoted string, checks for
 * it in memory and inserts it through a command built on the connection with no transaction.
 * Errors are wrapped in an Exception that keeps the cause.
 */
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace OBVEVO.DBUpdate
{
    public class Update31101To31102
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(Update31101To31102));
        /// <summary>
        /// Выполняет обновление
        /// </summary>
        public void Update(IDbConnection connection)
        {
            logger.InfoFormat("Start update documentGroupValues {0}", "3.110.1 -- 3.110.2");
            UpdateDocumentGroupValues(connection);
        }

        /// <summary>
        /// Выполняет обновление групп документов
        /// </summary>
        /// <param name="connection"></param>
        private static void UpdateDocumentGroupValues(IDbConnection connection)
        {
            try
            {
                DocumentGroupValuesDS dt = DocumentGroupValuesBO.GetAll();
                string sqlCommand = "INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@document_id, @documentgroup_id);";
                //документ Выбытия и перемещения оборудования требующего специального разрешения
                if (documentEquipment != null)
                {
                    // The stripped text replaces the static field, so later calls find it already
                    // unquoted. Split on "'a';'b';" with quotes removed gives a, b and an empty
                    // third part.
                    documentEquipment = documentEquipment.Replace("'", "");
                    string[] doc = documentEquipment.Split(';');
                    // The match needs both the document id and the group id. A link to any other
                    // group does not block the insert.
                    var value = dt.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>()
                                            .FirstOrDefault(d => d.document_id == new Guid(doc[0])
                                                                 && d.documentgroup_id == new Guid(doc[1]));
                    if (value == null)
                    {
                        IDbCommand command = connection.CreateCommand();
                        command.CommandText = sqlCommand;
                        // AddWithValue passes the Guid itself, so the provider infers the
                        // parameter type.
                        command.AddWithValue("@document_id", new Guid(doc[0]));
                        command.AddWithValue("@documentgroup_id", new Guid(doc[1]));
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }

        /// <summary>
        /// Holds the document id and then the group id, quoted and ending with ';'.
        /// </summary>
        private static string documentEquipment =
            @"'{0000004C-0000-0000-0000-000000000000}';'{0000000A-0000-0000-0000-000000000000}';";
    }
}
