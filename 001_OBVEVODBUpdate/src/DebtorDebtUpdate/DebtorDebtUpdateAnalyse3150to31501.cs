/*
 * Reloads every DeptorsDebt row inside the caller's transaction and fills columns from data
 * already stored. Rows that carry debt_sale JSON get item_sold and price_sold from its IsSold and
 * SoldSum. NULL ExactSumm, sum_repaid_debtor and sum_debited become 0. Modified rows are then
 * written back with an UPDATE that sets every column from the typed DeptorsDebtDS row, matched by
 * ID. Failures surface as an Exception wrapping the cause.
 */
using System;
using System.Data;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Domain.DebtorDebt;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorDebtUpdate
{
    public class DebtorDebtUpdateAnalyse3150to31501
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdateAnalyse3150to31501));
        /// <summary>
        /// This serializer is shared across all rows and reads the debt_sale JSON back into
        /// DebtSaleData.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        /// <summary>
        /// The caller owns the transaction; this class neither commits nor rolls back.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.log.InfoFormat("Start update debtor debt verson {0}", "3.150.0 -- 3.150.1");
            this.UpdateDeptorsDebt(connection, updateTrans);
        }

        /// <summary>
        /// Обновление ДЗ
        /// </summary>
        private void UpdateDeptorsDebt(IDbConnection conn, IDbTransaction updateTrans)
        {
            try
            {
                // The full table is loaded so the UPDATE can write every column of each changed
                // row.
                DeptorsDebtDS ds = GetDeptorsDebtDataSet(conn, updateTrans);

                foreach (DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow in ds.DeptorsDebt)
                {
                    // Only rows with non-null debt_sale are read, since reading the typed property
                    // on DBNull throws StrongTypingException. Text that is not valid JSON for
                    // DebtSaleData makes Deserialize throw, which aborts the whole run through the
                    // catch below.
                    if (!deptorsDebtRow.Isdebt_saleNull())
                    {
                        var deptorsDebtSale = serializer.Deserialize<DebtSaleData>(deptorsDebtRow.debt_sale);
                        // item_sold is copied for every row that has debt_sale, sold or not, so a
                        // record with IsSold false sets it false.
                        deptorsDebtRow.item_sold = deptorsDebtSale.IsSold;
                        if (deptorsDebtSale.IsSold && deptorsDebtSale.SoldSum != "")
                            deptorsDebtRow.price_sold = Convert.ToDouble(deptorsDebtSale.SoldSum);
                        // This runs whether or not the item is sold: an empty or "0" SoldSum sets
                        // price_sold to 0. An unsold record with another SoldSum, for example
                        // "750", leaves price_sold as loaded.
                        if (deptorsDebtSale.SoldSum == "" || deptorsDebtSale.SoldSum == "0")  
                            deptorsDebtRow.price_sold = 0;
                    }

                    // After this pass these three columns are non-null in every loaded row. NULL
                    // becomes 0, and existing values, such as a sum_debited of 300, stay as they
                    // are.
                    if (deptorsDebtRow.IsExactSummNull()) deptorsDebtRow.ExactSumm = 0;
                    if (deptorsDebtRow.Issum_repaid_debtorNull()) deptorsDebtRow.sum_repaid_debtor = 0;
                    if (deptorsDebtRow.Issum_debitedNull()) deptorsDebtRow.sum_debited = 0;
                }

                // Nothing is written when the table is empty or no row was touched. Otherwise only
                // Modified rows reach the database.
                if (ds.DeptorsDebt.Count > 0 && ds.HasChanges(DataRowState.Modified))
                    UpdateDeptorsDebt(conn, updateTrans, ds);
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении данных дебиторской задолженности", exception);
            }
        }

        /// <summary>
        /// Получение ДЗ
        /// </summary>
        private DeptorsDebtDS GetDeptorsDebtDataSet(IDbConnection conn, IDbTransaction updateTrans)
        {
            // IsExact and IsWriteOff are computed from DebtStatus and exist only in the loaded
            // data; the UPDATE below does not include them.
            const string sqlText = @"SELECT *, DebtStatus=1 AS IsExact, DebtStatus=2 AS IsWriteOff FROM DeptorsDebt";

            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = updateTrans;

                    DeptorsDebtDS result = new DeptorsDebtDS();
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
                throw new Exception("Ошибка при получении задолженности", exception);
            }
        }

        /// <summary>
        /// Обновление записи о ДЗ
        /// </summary>
        private void UpdateDeptorsDebt(IDbConnection conn, IDbTransaction updateTrans, DeptorsDebtDS ds)
        {
            // Every column is set from the row's current values, so unchanged fields are rewritten
            // with the values just loaded; the row is matched by ID.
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
                    // for each modified row; @id reads ID for the WHERE clause.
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

                    // Only UpdateCommand is needed because filled rows stay Unchanged until
                    // edited, and none are added or deleted. The "Table" mapping points Update(ds)
                    // at DeptorsDebt.
                    var adapter = conn.GetAdapter();
                    adapter.UpdateCommand = command;
                    adapter.TableMappings.Add("Table", "DeptorsDebt");
                    adapter.Update(ds);
                }
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении записи о дебиторской задолженности", exception);
            }
        }
    }
}
