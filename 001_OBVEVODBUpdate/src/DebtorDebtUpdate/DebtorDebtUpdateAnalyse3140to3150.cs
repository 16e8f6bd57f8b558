/*
 * Runs two passes over DeptorsDebt inside the caller's transaction. The first pass reads each
 * row's analyse_data JSON into a dictionary keyed by row ID. It then rewrites that row so
 * analyse_data holds the short description, analyse_price the estimated value and analyse_url the
 * link, resets analyse_revision to 0 and sets a boolean flag column to true. The second pass
 * reloads the whole table into a typed DeptorsDebtDS, builds debt_pretenzion and debt_sale JSON
 * from has_request and the sale columns, and copies Summ into sum_debited for DebtStatus 2. It
 * then writes every modified row back with a full-column UPDATE. Both passes share one
 * JavaScriptSerializer and raise wrapped exceptions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Domain.DebtorDebt;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorDebtUpdate
{
    /// <summary>
    /// Обновление ДЗ до верисии 3.15
    /// </summary>
    public class DebtorDebtUpdateAnalyse3140to3150
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdateAnalyse3140to3150));
        /// <summary>
        /// A single serializer works in both directions: it parses stored analyse_data in the first
        /// pass and produces debt_pretenzion and debt_sale JSON in the second.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        /// <summary>
        /// All analyse_data is read into memory and the reader is disposed before any UPDATE runs
        /// on the same connection. Nothing here commits; the caller owns the transaction.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.log.InfoFormat("Start update debtor debt verson {0}", "3.140.0 -- 3.150");
            var deptorsDebt = this.GetDeptorsDebtWithJsonData(connection, updateTrans);
            this.Insert(connection, updateTrans, deptorsDebt);

            // The reload runs in the same transaction, so it sees the values Insert just wrote.
            // The full-row UPDATE then writes those values back unchanged.
            this.UpdateDeptorsDebt(connection, updateTrans);
        }

        /// <summary>
        /// Получение данных анализа ДЗ
        /// </summary>
        private Dictionary<Guid, Dictionary<string,object>> GetDeptorsDebtWithJsonData(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Rows whose analyse_data is NULL, empty or deserializes to null get no entry, so
            // Insert leaves them as they are.
            var result = new Dictionary<Guid, Dictionary<string,object>>();

            using (IDbCommand command = conn.CreateCommand())
            {
                command.CommandText = "SELECT ID, analyse_data FROM DeptorsDebt";
                command.Transaction = updateTrans;
                // The reader is declared outside the try so the catch can still reach it.
                IDataReader dataReader = null;
                try
                {
                    using (dataReader = command.ExecuteReader())
                    {
                        if (dataReader != null)
                        {
                            while (dataReader.Read())
                            {
                                // A database NULL arrives as DBNull.Value, which is not null, so
                                // it passes this test. Its ToString() is an empty string, so the
                                // next check skips the row.
                                if(dataReader[1] != null)
                                {
                                    string value = dataReader[1].ToString();
                                    if (String.IsNullOrEmpty(value))
                                    {
                                        continue;
                                    }

                                    // Text that cannot be read as a JSON object makes Deserialize
                                    // throw, which ends the whole read through the catch below.
                                    // The literal JSON null yields null and is skipped.
                                    var deptorsDebt = serializer.Deserialize<Dictionary<string, object>>(value);
                                    if (deptorsDebt != null)
                                    {
                                        // All three keys must be present: the dictionary indexer
                                        // throws on a missing key, which aborts the read. The ?.
                                        // operator only covers a key whose value is JSON null.
                                        string description = deptorsDebt["краткоеОписание"]?.ToString();
                                        string link = deptorsDebt["ссылкаНаСправку"]?.ToString();
                                        string price = deptorsDebt["оценочнаяСтоимостьЗадолженности"]?.ToString();

                                        // The ID is parsed from its string form. Dictionary.Add
                                        // throws if the same ID appears twice.
                                        Guid deptorsDebtId = new Guid(dataReader[0].ToString());
                                        result.Add(deptorsDebtId, deptorsDebt);
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    if (dataReader != null && !dataReader.IsClosed)
                        dataReader.Close();
                    throw new Exception("Ошибка при обновлении данных об анализе дебиторской задолженности", exception);
                }
            }

            return result;
        }

        /// <summary>
        /// Обновление анализ ДЗ
        /// </summary>
        private void Insert(IDbConnection conn, IDbTransaction updateTrans, Dictionary<Guid, Dictionary<string, object>> deptorsDebt)
        {
            // Each UPDATE runs immediately, one per collected row. A failure stops the loop, and
            // the rows already updated are left to the caller's transaction.
            foreach (Guid deptorsDebtId in deptorsDebt.Keys)
            {
                var item = deptorsDebt[deptorsDebtId];

                // For example,
                // {"краткоеОписание":"text","ссылкаНаСправку":null,"оценочнаяСтоимостьЗадолженности":1500}
                // gives description "text" and a null link. The price becomes "1500", because the
                // serializer turns the number into an int and its ToString is used.
                string description = item["краткоеОписание"]?.ToString();
                string link = item["ссылкаНаСправку"]?.ToString();
                string price = item["оценочнаяСтоимостьЗадолженности"]?.ToString();

                InsertToDb(deptorsDebtId, description, link, price, conn, updateTrans);
            }
        }

        /// <summary>
        /// Обновление анализ ДЗ
        /// </summary>
        private static void InsertToDb(Guid deptorsDebtId, string description, string link, string price, IDbConnection conn, IDbTransaction updateTrans)
        {
            // The statement text is fixed and every value goes through a parameter; only
            // analyse_revision is set to the literal 0.
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("UPDATE DeptorsDebt SET ");
            stringBuilder.Append("analyse_data = @analyse_data, ");
            stringBuilder.Append("analyse_price = @analyse_price, ");
            stringBuilder.Append("analyse_url = @analyse_url, ");
            stringBuilder.Append("allow_send_to_mimelio = @allow_send_to_mimelio, ");
            stringBuilder.Append("analyse_revision = 0 ");
            stringBuilder.Append("WHERE ID = @id");
            string sql = stringBuilder.ToString();
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = updateTrans;

                    // The price is bound as the string taken from the JSON, not as a number.
                    command.AddWithValue("@analyse_data", description);
                    command.AddWithValue("@analyse_price", price);
                    command.AddWithValue("@analyse_url", link);
                    command.AddWithValue("@allow_send_to_mimelio", true);
                    command.AddWithValue("@id", deptorsDebtId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении данных об анализе дебиторской задолженности", exception);
            }
        }

        /// <summary>
        /// Обновление ДЗ
        /// </summary>
        private void UpdateDeptorsDebt(IDbConnection conn, IDbTransaction updateTrans)
        {
            try
            {
                // The whole table is reloaded so the full-column UPDATE has every current value of
                // each row, including what Insert just wrote.
                DeptorsDebtDS ds = GetDeptorsDebtDataSet(conn, updateTrans);

                foreach (DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow in ds.DeptorsDebt)
                {
                    // The Is...Null test comes first because reading DBNull through a typed
                    // DataSet property throws StrongTypingException. A row with has_request true
                    // gets a new debt_pretenzion JSON marked sent with no answer and empty dates,
                    // sum and notes, replacing any earlier value.
                    if (!deptorsDebtRow.Ishas_requestNull() && deptorsDebtRow.has_request)
                    {
                        var debitorPretenzion = new DebitorPretenzionData();
                        debitorPretenzion.IsSend = true;
                        debitorPretenzion.IsAnswerReceived = false;
                        debitorPretenzion.SendDate = "";
                        debitorPretenzion.AnswerReceivedDate = "";
                        debitorPretenzion.SendDate = "";
                        debitorPretenzion.ApprovedSumm = "";
                        debitorPretenzion.Notes = "";
                        deptorsDebtRow.debt_pretenzion = serializer.Serialize(debitorPretenzion);
                    }

                    // For DebtStatus 2 the full Summ is copied into sum_debited; for example, Summ
                    // 12000 gives sum_debited 12000.
                    if (!deptorsDebtRow.IsDebtStatusNull() && deptorsDebtRow.DebtStatus == 2)
                    {
                        deptorsDebtRow.sum_debited = deptorsDebtRow.Summ;
                    }

                    // DebtStatus 3 builds new debt_sale JSON with IsSold true. Sum, date and
                    // contract number are set only from non-null columns; absent ones keep
                    // DebtSaleData's own initial values.
                    if (!deptorsDebtRow.IsDebtStatusNull() && deptorsDebtRow.DebtStatus == 3)
                    {
                        var debtSaleData = new DebtSaleData();
                        debtSaleData.IsSold = true;
                        // price_sold.ToString() and ToShortDateString() follow the current
                        // culture. For example, 1500.5 becomes "1500,5" under a culture with a
                        // comma decimal separator, so whatever parses this JSON must use a
                        // matching culture.
                        if (!deptorsDebtRow.Isprice_soldNull()) debtSaleData.SoldSum = deptorsDebtRow.price_sold.ToString();
                        if (!deptorsDebtRow.Isdate_soldNull()) debtSaleData.SoldDate = deptorsDebtRow.date_sold.ToShortDateString();
                        if (!deptorsDebtRow.Issold_contract_numberNull()) debtSaleData.SoldDocNum = deptorsDebtRow.sold_contract_number;
                        debtSaleData.Notes = "";
                        deptorsDebtRow.debt_sale = serializer.Serialize(debtSaleData); 
                    }
                }

                // The write is skipped when the table is empty or no row was touched. Otherwise
                // the adapter sends the UPDATE only for rows in the Modified state.
                if (ds.DeptorsDebt.Count > 0 && ds.HasChanges(DataRowState.Modified))
                    UpdateDeptorsDebt(conn, updateTrans, ds);
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении данных деботорской задолженности", exception);
            }
        }

        /// <summary>
        /// Получение ДЗ
        /// </summary>
        private DeptorsDebtDS GetDeptorsDebtDataSet(IDbConnection conn, IDbTransaction updateTrans)
        {
            // DebtStatus=1 AS IsExact and DebtStatus=2 AS IsWriteOff add two computed flag columns
            // to the result. Neither appears in the UPDATE, so they are never written back.
            const string sqlText = @"SELECT *, DebtStatus=1 AS IsExact, DebtStatus=2 AS IsWriteOff FROM DeptorsDebt";

            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = updateTrans;

                    var result = new DeptorsDebtDS();
                    IDbDataAdapter adapter = conn.GetAdapter();
                    // Fill names its first result set "Table", and this mapping routes it into the
                    // typed DeptorsDebt table.
                    adapter.TableMappings.Add("Table", "DeptorsDebt");
                    adapter.SelectCommand = command;
                    adapter.Fill(result);
                    return result;
                }
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при получении данных о дебиторской задолженности", exception);
            }
        }

        /// <summary>
        /// Обновление записи о ДЗ
        /// </summary>
        private void UpdateDeptorsDebt(IDbConnection conn, IDbTransaction updateTrans, DeptorsDebtDS ds)
        {
            // Every stored column is set, not only the ones edited above. Each value in a modified
            // DataSet row, edited or not, overwrites the database value for the row matched by ID.
            string sqlText = "UPDATE DeptorsDebt " +
                             "SET manproc_id=@manproc_id, " +
                             "DebtNumber=@DebtNumber, " +
                             "DebitorName=@DebitorName, " +
                             "DebitorAddress=@DebitorAddress, " +
                             "Summ=@Summ, " +
                             "DebtDate=@DebtDate, " +
                             "DebtValue=@DebtValue, " +
                             "ExactSumm=@ExactSumm, " +
                             "ExactDate=@ExactDate, " +
                             "WriteBase=@WriteBase, " +
                             "WriteDate=@WriteDate, " +
                             "DebtStatus=@DebtStatus, " +
                             "inn=@inn, " +
                             "debitor_ogrn=@debitor_ogrn, " +
                             "comment=@comment, " +
                             "author=@author, " +
                             "item_sold=@item_sold, " +
                             "price_sold=@price_sold, " +
                             "date_sold=@date_sold, " +
                             "sold_contract_number=@sold_contract_number, " +
                             "item_exclude=@item_exclude, " +
                             "has_request = @has_request, " +
                             "debt_document_reason = @debt_document_reason, " +
                             "debt_date_reason = @debt_date_reason, " +
                             "debt_number_reason = @debt_number_reason, " +
                             "analyse_request_hash = @analyse_request_hash, " +
                             "analyse_data = @analyse_data, " +
                             "analyse_revision = @analyse_revision, " +
                             "analyse_price = @analyse_price, " +
                             "analyse_url = @analyse_url, " +
                             "debitor_contact_id = @debitor_contact_id, " +
                             "debt_pretenzion = @debt_pretenzion, " +
                             "debt_court = @debt_court, " +
                             "debt_executive_documents = @debt_executive_documents, " +
                             "debtor_bankruptcy = @debtor_bankruptcy, " +
                             "debt_sale = @debt_sale, " +
                             "allow_send_to_mimelio = @allow_send_to_mimelio, " +
                             "sum_debited = @sum_debited, " +
                             "sum_exacted = @sum_exacted, " +
                             "sum_repaid_debtor = @sum_repaid_debtor " +
                             "WHERE ID=@id";
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = updateTrans;

                    // Each parameter's last argument names the DataSet column the adapter reads
                    // for every modified row; @id reads ID for the WHERE clause. Only
                    // UpdateCommand is set, since freshly filled rows are never added or deleted
                    // here.
                    command.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
                    command.AddParameterWithoutValue("@DebtNumber", DbType.Int32, 4, "DebtNumber");
                    command.AddParameterWithoutValue("@DebitorName", DbType.String, 255, "DebitorName");
                    command.AddParameterWithoutValue("@DebitorAddress", DbType.String, 255, "DebitorAddress");
                    command.AddParameterWithoutValue("@Summ", DbType.Double, 8, "Summ");
                    command.AddParameterWithoutValue("@DebtDate", DbType.DateTime, 0, "DebtDate");
                    command.AddParameterWithoutValue("@DebtValue", DbType.Double, 8, "DebtValue");
                    command.AddParameterWithoutValue("@ExactSumm", DbType.Double, 8, "ExactSumm");
                    command.AddParameterWithoutValue("@ExactDate", DbType.DateTime, 0, "ExactDate");
                    command.AddParameterWithoutValue("@WriteBase", DbType.String, 255, "WriteBase");
                    command.AddParameterWithoutValue("@WriteDate", DbType.DateTime, 0, "WriteDate");
                    command.AddParameterWithoutValue("@DebtStatus", DbType.Int32, 1, "DebtStatus");
                    command.AddParameterWithoutValue("@inn", DbType.String, 50, "inn");
                    command.AddParameterWithoutValue("@debitor_ogrn", DbType.String, 50, "debitor_ogrn");
                    command.AddParameterWithoutValue("@comment", DbType.String, 0, "comment");
                    command.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
                    command.AddParameterWithoutValue("@item_sold", DbType.Boolean, 1, "item_sold");
                    command.AddParameterWithoutValue("@price_sold", DbType.Double, 8, "price_sold");
                    command.AddParameterWithoutValue("@date_sold", DbType.DateTime, 0, "date_sold");
                    command.AddParameterWithoutValue("@sold_contract_number", DbType.String, 50, "sold_contract_number");
                    command.AddParameterWithoutValue("@item_exclude", DbType.Boolean, 1, "item_exclude");
                    command.AddParameterWithoutValue("@has_request", DbType.Boolean, 1, "has_request");
                    command.AddParameterWithoutValue("@debt_document_reason", DbType.String, 255, "debt_document_reason");
                    command.AddParameterWithoutValue("@debt_date_reason", DbType.DateTime, 0, "debt_date_reason");
                    command.AddParameterWithoutValue("@debt_number_reason", DbType.String, 255, "debt_number_reason");
                    command.AddParameterWithoutValue("@analyse_request_hash", DbType.String, 32, "analyse_request_hash");
                    command.AddParameterWithoutValue("@analyse_data", DbType.String, 0, "analyse_data");
                    command.AddParameterWithoutValue("@analyse_revision", DbType.String, 0, "analyse_revision");
                    command.AddParameterWithoutValue("@analyse_price", DbType.String, 0, "analyse_price");
                    command.AddParameterWithoutValue("@analyse_url", DbType.String, 0, "analyse_url");
                    command.AddParameterWithoutValue("@debitor_contact_id", DbType.Guid, 0, "debitor_contact_id");
                    command.AddParameterWithoutValue("@debt_pretenzion", DbType.String, 0, "debt_pretenzion");
                    command.AddParameterWithoutValue("@debt_court", DbType.String, 0, "debt_court");
                    command.AddParameterWithoutValue("@debt_executive_documents", DbType.String, 0, "debt_executive_documents");
                    command.AddParameterWithoutValue("@debtor_bankruptcy", DbType.String, 0, "debtor_bankruptcy");
                    command.AddParameterWithoutValue("@debt_sale", DbType.String, 0, "debt_sale");
                    command.AddParameterWithoutValue("@allow_send_to_mimelio", DbType.Boolean, 1, "allow_send_to_mimelio");
                    command.AddParameterWithoutValue("@sum_debited", DbType.Double, 8, "sum_debited");
                    command.AddParameterWithoutValue("@sum_exacted", DbType.Double, 8, "sum_exacted");
                    command.AddParameterWithoutValue("@sum_repaid_debtor", DbType.Double, 8, "sum_repaid_debtor");
                    command.AddParameterWithoutValue("@id", DbType.Guid, 0, "ID");

                    var adapter = conn.GetAdapter();
                    adapter.UpdateCommand = command;
                    adapter.TableMappings.Add("Table", "DeptorsDebt");
                    // Through the "Table" mapping, Update(ds) targets DeptorsDebt and runs the
                    // command once per Modified row inside the transaction set on the command.
                    adapter.Update(ds);
                }
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при обновлении дебиторской задолженности", exception);
            }
        }
    }
}
