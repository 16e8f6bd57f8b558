using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using PersonalPropertyReports;

namespace App.Formats2
{
    /// <summary>
    /// Connection, DataAdapter and ParamExtension come from DataAccessBase. The DataAdapter is one
    /// object per instance. Save assigns its InsertCommand, LoadAll and LoadList assign its
    /// SelectCommand, and Exists assigns its UpdateCommand, each replacing whatever an earlier call
    /// left there. Concurrent calls on one instance would therefore overwrite each other's
    /// commands.
    /// </summary>
    public class PersonalPropertyRepository : DataAccessBase, IPropertyStore
    {
        private static readonly log4net.ILog logger = log4net.LogManager.GetLogger(typeof(PersonalPropertyRepository));

        /// <summary>
        /// Initializes a new instance of the <see cref = "PersonalPropertyRepository" /> class.
        /// </summary>
        /// <param name="connection">Объект соединения</param>
        public PersonalPropertyRepository(IDbConnection connection)
            : base(connection)
        {
            // With this mapping, Fill and Update(DataSet), which work on the adapter's default
            // source table "Table", read into and write from the dataset table named ITM_ITEMS.
            DataAdapter.TableMappings.Add("Table", "ITM_ITEMS");
        }

        #region IPropertyStore Members

        /// <summary>
        /// Вставляет запись в БД
        /// </summary>
        /// <param name="personalPropertyItem">Объект данных</param>
        /// <returns>Идентификатор вставленной записи</returns>
        public System.Guid Save(PersonalPropertyItem personalPropertyItem, IDbTransaction transaction, bool isMessageFile = false)
        {
            // The column list and the VALUES list both name the same 24 columns in the same order,
            // and each ?`name` placeholder must match, by name, one of the parameters added below.
            // A column added to one list needs a matching entry in the other list and a parameter.
            // Without one, the provider cannot bind the placeholder.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("INSERT INTO `ITM_ITEMS` (");
            strSQLBuilder.Append("`MAN_PROC_ID`,");
            strSQLBuilder.Append("`ITEM_ID`,");
            strSQLBuilder.Append("`GROUP_ID`,");
            strSQLBuilder.Append("`group_item_number`,");
            strSQLBuilder.Append("`name`,");
            strSQLBuilder.Append("`double_field`,");
            strSQLBuilder.Append("`text_blob_field`,");
            strSQLBuilder.Append("`enabled`,");
            strSQLBuilder.Append("`double_field1`,");
            strSQLBuilder.Append("`double_field2`,");
            strSQLBuilder.Append("`double_field3`,");
            strSQLBuilder.Append("`report_string`,");
            strSQLBuilder.Append("`report_blob`,");
            strSQLBuilder.Append("`double_field4`,");
            strSQLBuilder.Append("`integer_field1`,");
            strSQLBuilder.Append("`double_field5`,");
            strSQLBuilder.Append("`is_message_file`,");
            strSQLBuilder.Append("`bool_field1`,");
            strSQLBuilder.Append("`CLAIM_ID`,");
            strSQLBuilder.Append("`is_excluded`,");
            strSQLBuilder.Append("`reason_for_excluded`,");
            strSQLBuilder.Append("`has_pinned_file`,");
            strSQLBuilder.Append("`method_implementation`,");
            strSQLBuilder.Append("`is_sale_paid`)");
            strSQLBuilder.Append(" VALUES (");
            strSQLBuilder.Append("?`MAN_PROC_ID`,");
            strSQLBuilder.Append("?`ITEM_ID`,");
            strSQLBuilder.Append("?`GROUP_ID`,");
            strSQLBuilder.Append("?`group_item_number`,");
            strSQLBuilder.Append("?`name`,");
            strSQLBuilder.Append("?`double_field`,");
            strSQLBuilder.Append("?`text_blob_field`,");
            strSQLBuilder.Append("?`enabled`,");
            strSQLBuilder.Append("?`double_field1`,");
            strSQLBuilder.Append("?`double_field2`,");
            strSQLBuilder.Append("?`double_field3`,");
            strSQLBuilder.Append("?`report_string`,");
            strSQLBuilder.Append("?`report_blob`,");
            strSQLBuilder.Append("?`double_field4`,");
            strSQLBuilder.Append("?`integer_field1`,");
            strSQLBuilder.Append("?`double_field5`,");
            strSQLBuilder.Append("?`is_message_file`,");
            strSQLBuilder.Append("?`bool_field1`,");
            strSQLBuilder.Append("?`CLAIM_ID`,");
            strSQLBuilder.Append("?`is_excluded`,");
            strSQLBuilder.Append("?`reason_for_excluded`,");
            strSQLBuilder.Append("?`has_pinned_file`,");
            strSQLBuilder.Append("?`method_implementation`,");
            strSQLBuilder.Append("?`is_sale_paid`)");

            // A fresh typed dataset per call holds exactly the one row that this insert sends.
            PersonalPropertyDataSet ds = new PersonalPropertyDataSet();

            try
            {
                IDbCommand cmd;
                // The same command object is both the adapter's InsertCommand and the local cmd,
                // so the using block disposes it once Update has run.
                DataAdapter.InsertCommand = cmd = Connection.CreateCommand();
                using (cmd)
                {
                    PersonalPropertyDataSet.PersonalPropertyDataTable row = ds.Items.NewItemRow();
                    // A new key is generated every time, replacing any ItemId the caller had
                    // already set. This same value is returned at the end.
                    personalPropertyItem.ItemId = Guid.NewGuid();
                    // The row is filled by ItemMapping.ApplyDomainItem before it is added to
                    // ds.Items. Adding it is what makes DataAdapter.Update treat it as a new row
                    // and run InsertCommand for it.
                    ItemMapping.ApplyDomainItem(row, personalPropertyItem);

                    DataAdapter.InsertCommand.CommandText = strSQLBuilder.ToString();

                    ds.Items.AddItemRow(row);

                    DataAdapter.InsertCommand.Transaction = transaction;

                    // Parameters added with AddParameterWithSize carry no value of their own. They
                    // name a SourceColumn, so the adapter copies that column's value from the row
                    // when Update executes. The size passed is 0.
                    DataAdapter.InsertCommand.AddParameterWithSize("ITEM_ID", DbType.Guid, 0, "ITEM_ID", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("MAN_PROC_ID", DbType.Guid, 0, "MAN_PROC_ID", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("GROUP_ID", DbType.Guid, 0, "GROUP_ID", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("name", DbType.String, 0, "name", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("report_string", DbType.String, 0, "report_string", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("report_blob", DbType.String, 0, "report_blob", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("enabled", DbType.Boolean, 0, "enabled", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("group_item_number", DbType.Int32, 0, "group_item_number", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field1", DbType.Double, 0, "double_field1", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field2", DbType.Double, 0, "double_field2", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field3", DbType.Double, 0, "double_field3", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field4", DbType.Double, 0, "double_field4", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("text_blob_field", DbType.String, 0, "text_blob_field", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field", DbType.Double, 0, "double_field", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("integer_field1", DbType.Int32, 0, "integer_field1", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("double_field5", DbType.Double, 0, "double_field5", ParamExtension);
                    // is_message_file is bound to the method argument, not to a row column, so the
                    // dataset row's value for it is not what gets written.
                    DataAdapter.InsertCommand.AddParameter("is_message_file", DbType.Boolean, isMessageFile, ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("bool_field1", DbType.Boolean, 0, "bool_field1", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("CLAIM_ID", DbType.Guid, 0, "CLAIM_ID", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("is_excluded", DbType.Boolean, 0, "is_excluded", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("reason_for_excluded", DbType.String, 0, "reason_for_excluded", ParamExtension);
                    DataAdapter.InsertCommand.AddParameterWithSize("has_pinned_file", DbType.Boolean, 0, "has_pinned_file", ParamExtension);
                    // A null MethodImplementation is sent as DBNull.Value, so the column is stored
                    // as NULL rather than given a null parameter value.
                    if (personalPropertyItem.MethodImplementation == null)
                        DataAdapter.InsertCommand.AddParameter("method_implementation", DbType.String, DBNull.Value, ParamExtension);
                    else
                        DataAdapter.InsertCommand.AddParameter("method_implementation", DbType.String, personalPropertyItem.MethodImplementation, ParamExtension);
                    // is_sale_paid is also taken straight from the domain object rather than from
                    // the row.
                    DataAdapter.InsertCommand.AddParameter("is_sale_paid", DbType.Boolean, personalPropertyItem.IsSalePaid, ParamExtension);

                    // Update sends every added row in ds through InsertCommand. Here that is the
                    // single row created above, inside the caller's transaction.
                    DataAdapter.Update(ds);
                }
            }
            catch (Exception ex)
            {
                // The failure is logged and then rethrown as a generic Exception, keeping the
                // provider error as InnerException. The return below is reached only when the
                // insert succeeded.
                logger.ErrorFormat("PropertyItemsAdapter.Insert(request) method failed.", ex);
                throw new Exception("Insertion of the record in the database failed.", ex);
            }

            return personalPropertyItem.ItemId;

        }

        /// <summary>
        /// Возвращает список записей об имуществе должника с назначенным свойством «Груповой идентификатор» или «Характеристика»
        /// </summary>
        /// <param name="id">Идентификатор конкурсного производства</param>
        /// <returns>Список найденных объектов данных</returns>
        public IList<PersonalPropertyItem> LoadAll(Guid id)
        {
            // Selects only rows of the given procedure id whose enabled flag is true, ordered by
            // group_item_number. The AS aliases keep result column names equal to the dataset's
            // column names. work_string is read here although Save does not write it.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("SELECT `MAN_PROC_ID` AS `MAN_PROC_ID`,");
            strSQLBuilder.Append("`ITEM_ID` AS `ITEM_ID`,");
            strSQLBuilder.Append("`GROUP_ID` AS `GROUP_ID`,");
            strSQLBuilder.Append("`group_item_number`,");
            strSQLBuilder.Append("`name` AS `name`,");
            strSQLBuilder.Append("`double_field` AS `double_field`,");
            strSQLBuilder.Append("`work_string` AS `work_string`,");
            strSQLBuilder.Append("`text_blob_field` AS `text_blob_field`,");
            strSQLBuilder.Append("`double_field1` AS `double_field1`,");
            strSQLBuilder.Append("`double_field2` AS `double_field2`,");
            strSQLBuilder.Append("`double_field3` AS `double_field3`,");
            strSQLBuilder.Append("`report_string` AS `report_string`,");
            strSQLBuilder.Append("`report_blob` AS `report_blob`,");
            strSQLBuilder.Append("`double_field4` AS `double_field4`,");
            strSQLBuilder.Append("`integer_field1` AS `integer_field1`,");
            strSQLBuilder.Append("`double_field5` AS `double_field5`,");
            strSQLBuilder.Append("`bool_field1` AS `bool_field1`,");
            strSQLBuilder.Append("`CLAIM_ID` AS `CLAIM_ID`, `is_excluded` AS `is_excluded`,`reason_for_excluded` AS `reason_for_excluded`");
            strSQLBuilder.Append(",`method_implementation` AS `method_implementation`,`has_pinned_file` AS `has_pinned_file`,`is_sale_paid` AS `is_sale_paid` ");
            strSQLBuilder.Append("FROM `ITM_ITEMS` ");
            strSQLBuilder.Append("WHERE ");
            strSQLBuilder.Append("`MAN_PROC_ID` = ?MAN_PROC_ID AND `enabled` = ?enabled ");
            strSQLBuilder.Append("ORDER BY `group_item_number`");

            List<PersonalPropertyItem> targetSet = new List<PersonalPropertyItem>();
            PersonalPropertyDataSet ds = new PersonalPropertyDataSet();

            try
            {
                IDbCommand cmd;
                // The command becomes the adapter's SelectCommand because Fill executes
                // SelectCommand. It is disposed when the using block ends.
                DataAdapter.SelectCommand = cmd = Connection.CreateCommand();
                using (cmd)
                {
                    cmd.CommandText = strSQLBuilder.ToString();

                    cmd.AddParameter("MAN_PROC_ID", DbType.Guid, id, ParamExtension);
                    cmd.AddParameter("enabled", DbType.Boolean, true, ParamExtension);

                    // Fill loads the result into the ITM_ITEMS table of ds through the mapping set
                    // in the constructor.
                    DataAdapter.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.Select(procId) method failed.", ex);
                throw new Exception("Get person property returns failed.", ex);
            }

            foreach (PersonalPropertyDataSet.PersonalPropertyDataTable row in ds.Items)
            {
                targetSet.Add(ItemMapping.ToDomainItem(row));
            }

            return targetSet;
        }

        /// <summary>
        /// Reads a debtor's bank accounts with a DataReader rather than the adapter. Each account
        /// becomes an AccountItem whose bank name and type come from the joined WED_BANKS row. Only
        /// accounts not marked deleted are returned. The INNER JOIN drops any account whose BANK_ID
        /// has no row in WED_BANKS.
        /// </summary>
        public IList<AccountItem> LoadAccounts(Guid id)
        {
            List<AccountItem> retVal = new List<AccountItem>();
            StringBuilder sbQuery = new StringBuilder();

            // The reader below reads columns by position, so the order here (ACCOUNT_ID,
            // ACCOUNT_NUMBER, DATE_OPENING, NAME, ITEM_TYPE) must stay in step with ordinals 0 to
            // 4.
            sbQuery.Append("SELECT ");
            sbQuery.Append("WED_CASH_DEBTOR_ACCOUNTS.ACCOUNT_ID, ");
            sbQuery.Append("WED_CASH_DEBTOR_ACCOUNTS.ACCOUNT_NUMBER, ");
            sbQuery.Append("WED_CASH_DEBTOR_ACCOUNTS.DATE_OPENING, ");
            sbQuery.Append("WED_BANKS.NAME, ");
            sbQuery.Append("WED_BANKS.ITEM_TYPE ");
            sbQuery.Append("FROM ");
            sbQuery.Append("WED_CASH_DEBTOR_ACCOUNTS ");
            sbQuery.Append("INNER JOIN WED_BANKS ON WED_CASH_DEBTOR_ACCOUNTS.BANK_ID = WED_BANKS.BANK_ID ");
            sbQuery.Append("WHERE ");
            sbQuery.Append("WED_CASH_DEBTOR_ACCOUNTS.DELETED = ?DELETED ");
            sbQuery.Append("AND WED_CASH_DEBTOR_ACCOUNTS.MAN_PROC_ID = ?MAN_PROC_ID ");

            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();

                    // DELETED is bound to false, so soft-deleted accounts are excluded.
                    cmd.AddParameter("DELETED", DbType.Boolean, false, ParamExtension);
                    cmd.AddParameter("MAN_PROC_ID", DbType.Guid, id, ParamExtension);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var accountItem = new AccountItem();
                            // ACCOUNT_ID is read without a DBNull check, so a NULL in that column
                            // makes GetGuid throw, and the call fails with the wrapped exception.
                            accountItem.DebtorAccountId = reader.GetGuid(0);

                            if (!reader.IsDBNull(1))
                                accountItem.AccountNumber = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                accountItem.DateOpening = reader.GetDateTime(2).Date.ToShortDateString();

                            if (!reader.IsDBNull(3))
                                accountItem.Name = reader.GetString(3);

                            if (!reader.IsDBNull(4))
                                accountItem.ItemType = reader.GetString(4);

                            // These fields are not in the query and get fixed values.
                            // 0.0d.ToString() yields "0", the sub-group is 0 and the currency name
                            // is empty.
                            accountItem.Balance = 0.0d.ToString();
                            accountItem.AccountItemSubGroup = 0;
                            // The group id is the same fixed GUID that LoadList filters on.
                            accountItem.GroupId = new Guid("95DECDCE-18CC-4E52-B90D-BCA83520798F");
                            accountItem.CurrencyName = string.Empty;
                            retVal.Add(accountItem);
                        }
                    }
                }
                // The return sits inside the try block, so reader and command are both disposed
                // before the list is handed back. Any error, including one raised while reading
                // rows, is wrapped below.
                return retVal;
            }
            catch (Exception ex)
            {
                // Unlike the other methods, this one does not log before rethrowing.
                throw new Exception("Выполнить запрос для ПолучитьСписокСчетовДолжника() записи БД.", ex);
            }
        }

        /// <summary>
        /// Возвращает список записей об имуществе должника  с назначенным значением свойсва «Регистрационный номер»
        /// </summary>
        /// <param name="id">Идентификатор конкурсного производства</param>
        /// <returns>Список найденных объектов данных</returns>
        public IList<PersonalPropertyItem> LoadList(Guid id)
        {
            // Unlike LoadAll, this query does not filter on enabled, so disabled rows of the group
            // are returned too. It also reads a smaller column set: no text_blob_field,
            // report_blob, double_field4 or is_sale_paid.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("SELECT IIT.MAN_PROC_ID AS `MAN_PROC_ID`,");
            strSQLBuilder.Append(" IIT.ITEM_ID AS `ITEM_ID`,");
            strSQLBuilder.Append(" IIT.GROUP_ID AS `GROUP_ID`,");
            strSQLBuilder.Append(" IIT.`group_item_number`,");
            strSQLBuilder.Append(" IIT.name AS `name`,");
            strSQLBuilder.Append(" IIT.double_field AS `double_field`,");
            strSQLBuilder.Append(" IIT.work_string AS `work_string`,");
            strSQLBuilder.Append(" IIT.double_field1 AS `double_field1`,");
            strSQLBuilder.Append(" IIT.double_field2 AS `double_field2`,");
            strSQLBuilder.Append(" IIT.double_field3 AS `double_field3`,");
            strSQLBuilder.Append(" IIT.`report_string` AS `report_string`,");
            strSQLBuilder.Append(" IIT.`integer_field1` AS `integer_field1`,");
            strSQLBuilder.Append(" IIT.`double_field5` AS `double_field5`,");
            strSQLBuilder.Append(" IIT.`bool_field1` AS `bool_field1`,");
            strSQLBuilder.Append(" IIT.CLAIM_ID AS `CLAIM_ID`,");
            strSQLBuilder.Append(" IIT.is_excluded AS `is_excluded`,");
            strSQLBuilder.Append(" IIT.reason_for_excluded AS `reason_for_excluded`, ");
            strSQLBuilder.Append(" IIT.method_implementation AS `method_implementation`, ");
            strSQLBuilder.Append(" IIT.has_pinned_file AS `has_pinned_file` ");
            strSQLBuilder.Append(" FROM ITM_ITEMS IIT ");
            strSQLBuilder.Append(" WHERE `IIT`.`MAN_PROC_ID` = ?MAN_PROC_ID AND `IIT`.`GROUP_ID` = ?GROUP_ID ");
            strSQLBuilder.Append(" ORDER BY IIT.`group_item_number`");

            List<PersonalPropertyItem> targetSet = new List<PersonalPropertyItem>();
            PersonalPropertyDataSet ds = new PersonalPropertyDataSet();
            try
            {
                IDbCommand cmd;
                DataAdapter.SelectCommand = cmd = Connection.CreateCommand();
                using (cmd)
                {
                    // A fixed group id restricts the result to rows of one group. It is the same
                    // value LoadAccounts assigns to every account.
                    Guid reportNumberGroup = new Guid("95DECDCE-18CC-4E52-B90D-BCA83520798F");
                    cmd.CommandText = strSQLBuilder.ToString();

                    cmd.AddParameter("MAN_PROC_ID", DbType.Guid, id, ParamExtension);
                    //отделяем запись с полем НомерПубликации или ОтчетОПроделаннойРаботе
                    cmd.AddParameter("GROUP_ID", DbType.Guid, reportNumberGroup, ParamExtension);

                    DataAdapter.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.SelectPrivilegePropertyReport(procId) метод завершился с ошибкой.", ex);
                throw new Exception("Чтение отчетности предыдущего конкурсного управляющего завершилось с ошибкой.", ex);
            }

            // As in LoadAll, mapping runs outside the try block, and an empty result gives an
            // empty list.
            foreach (PersonalPropertyDataSet.PersonalPropertyDataTable row in ds.Items)
            {
                targetSet.Add(ItemMapping.ToDomainItem(row));
            }

            return targetSet;
        }

        /// <summary>
        /// Возвращает кол-во записей об имуществе должника
        /// </summary>
        /// <param name="id">Идентификатор конкурсного производства</param>
        /// <returns>Количество найденных записей</returns>
        public int CountFor(Guid id)
        {
            // Counts enabled rows of the given procedure id. It uses the same enabled filter as
            // LoadAll, so the count matches the number of items LoadAll returns for that id.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("SELECT count(IIT.ITEM_ID) AS `CountCollectorPersonPropertyGroupReportNumber`");
            strSQLBuilder.Append(" FROM ITM_ITEMS IIT ");
            strSQLBuilder.Append(" WHERE IIT.enabled = ?enabled AND `IIT`.`MAN_PROC_ID` = ?MAN_PROC_ID ");

            int output = 0;
            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    // This is the only method that passes its SQL through
                    // ParamExtension.FixCommandText before executing it.
                    cmd.CommandText = ParamExtension.FixCommandText(strSQLBuilder.ToString());

                    cmd.AddParameter("MAN_PROC_ID", DbType.Guid, id, ParamExtension);
                    cmd.AddParameter("enabled", DbType.Boolean, true, ParamExtension);

                    // A null or DBNull scalar leaves the result at 0. Otherwise Convert.ToInt32
                    // narrows the count, which may arrive as a 64-bit number. A count above
                    // Int32.MaxValue would throw OverflowException, and the catch block wraps it.
                    var result = cmd.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                        output = Convert.ToInt32(result);
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.GetCountPrivilegePropertyReport(procId) метод завершился с ошибкой.", ex);
                throw new Exception("Получение счетчика документа предыдущего конкурсного управляющего завершилось с ошибкой.", ex);
            }
            return output;
        }

        /// <summary>
        /// Обновляет запись в БД
        /// </summary>
        /// <param name="item">Объект данных</param>
        public bool Exists(PersonalPropertyItem item, IDbTransaction transaction, bool isMessageFile = false)
        {
            // Despite its name, this method overwrites every listed column of the row whose
            // ITEM_ID matches item.ItemId. The WHERE key is not in the SET list, so the id itself
            // never changes.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("UPDATE `ITM_ITEMS` ");
            strSQLBuilder.Append("SET `MAN_PROC_ID` = ?MAN_PROC_ID, ");
            strSQLBuilder.Append("`GROUP_ID` = ?GROUP_ID, ");
            strSQLBuilder.Append("`group_item_number` = ?group_item_number, ");
            strSQLBuilder.Append("`name` = ?name, ");
            strSQLBuilder.Append("`double_field` = ?double_field, ");
            strSQLBuilder.Append("`integer_field` = ?integer_field, ");
            strSQLBuilder.Append("`enabled` = ?enabled, ");
            strSQLBuilder.Append("`text_blob_field` = ?text_blob_field, ");
            strSQLBuilder.Append("`double_field1` = ?double_field1, ");
            strSQLBuilder.Append("`double_field2` = ?double_field2, ");
            strSQLBuilder.Append("`double_field3` = ?double_field3, ");
            strSQLBuilder.Append("`report_string` = ?report_string, ");
            strSQLBuilder.Append("`report_blob` = ?report_blob, ");
            strSQLBuilder.Append("`double_field4` = ?double_field4, ");
            strSQLBuilder.Append("`integer_field1` = ?integer_field1, ");
            strSQLBuilder.Append("`is_message_file` = ?is_message_file, ");
            strSQLBuilder.Append("`double_field5` = ?double_field5, ");
            strSQLBuilder.Append("`bool_field1` = ?bool_field1, ");
            strSQLBuilder.Append("`CLAIM_ID` = ?CLAIM_ID, ");
            strSQLBuilder.Append("`is_excluded` = ?is_excluded, ");
            strSQLBuilder.Append("`reason_for_excluded` = ?reason_for_excluded, ");
            strSQLBuilder.Append("`has_pinned_file` = ?has_pinned_file,");
            strSQLBuilder.Append("`method_implementation` = ?method_implementation, ");
            strSQLBuilder.Append("`is_sale_paid` = ?is_sale_paid ");
            strSQLBuilder.Append("WHERE `ITEM_ID` = ?ITEM_ID");


            try
            {
                IDbCommand cmd;
                // The command is set as the adapter's UpdateCommand but is executed directly with
                // ExecuteNonQuery. No dataset is involved.
                DataAdapter.UpdateCommand = cmd = Connection.CreateCommand();
                using (cmd)
                {
                    DataAdapter.UpdateCommand.CommandText = strSQLBuilder.ToString();
                    DataAdapter.UpdateCommand.Transaction = transaction;

                    DataAdapter.UpdateCommand.AddParameter("MAN_PROC_ID", DbType.Guid, item.ManProcId, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("GROUP_ID", DbType.Guid, item.GroupId, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("group_item_number", DbType.Int32, item.ItemNumber, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("name", DbType.String, item.Name, ParamExtension);
                    // integer_field, integer_field1, double_field, double_field1 and double_field2
                    // are always reset to 0 by this update, whatever they held before.
                    DataAdapter.UpdateCommand.AddParameter("integer_field", DbType.Int32, 0, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("text_blob_field", DbType.String, item.ItemInfo, ParamExtension);
                    // enabled is always written as true, so updating a disabled row enables it
                    // again.
                    DataAdapter.UpdateCommand.AddParameter("enabled", DbType.Boolean, true, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("report_string", DbType.String, item.ReportString, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("report_blob", DbType.String, item.InventoryReport, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("double_field1", DbType.Double, 0d, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("double_field2", DbType.Double, 0d, ParamExtension);
                    // Price values are cast to double before binding because the columns are bound
                    // as DbType.Double.
                    DataAdapter.UpdateCommand.AddParameter("double_field3", DbType.Double, (double)item.PriceByAppraisal, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("double_field4", DbType.Double, (double)item.PriceSold, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("double_field", DbType.Double, 0d, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("integer_field1", DbType.Int32, 0, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("double_field5", DbType.Double, (double)item.PriceByManager, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("is_message_file", DbType.Boolean, isMessageFile, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("bool_field1", DbType.Boolean, item.OwnedByMortgagee, ParamExtension);
                    // A ClaimId without a value is written as DBNull, which clears any claim link
                    // stored earlier.
                    if (item.ClaimId.HasValue)
                        DataAdapter.UpdateCommand.AddParameter("CLAIM_ID", DbType.Guid, item.ClaimId, ParamExtension);
                    else
                        DataAdapter.UpdateCommand.AddParameter("CLAIM_ID", DbType.Guid, DBNull.Value, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("is_excluded", DbType.Boolean, item.IsExcluded, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("reason_for_excluded", DbType.String, item.ReasonForExcluded, ParamExtension);
                    DataAdapter.UpdateCommand.AddParameter("has_pinned_file", DbType.Boolean, item.HasPinnedFile, ParamExtension);

                    if (item.MethodImplementation == null)
                        DataAdapter.UpdateCommand.AddParameter("method_implementation", DbType.String, DBNull.Value, ParamExtension);
                    else
                        DataAdapter.UpdateCommand.AddParameter("method_implementation", DbType.String, item.MethodImplementation, ParamExtension);

                    DataAdapter.UpdateCommand.AddParameter("is_sale_paid", DbType.Boolean, item.IsSalePaid, ParamExtension);

                    // ITEM_ID feeds only the WHERE clause.
                    DataAdapter.UpdateCommand.AddParameter("ITEM_ID", DbType.Guid, item.ItemId, ParamExtension);
                    
                    DataAdapter.UpdateCommand.ExecuteNonQuery();

                    // True is returned whenever ExecuteNonQuery completes, even when no row
                    // matched the id and nothing changed. Failures surface as exceptions, never as
                    // false.
                    return true;
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.Update(value) method failed.", ex);
                throw new Exception("Updating of the record in the database failed.", ex);
            }
        }
        
        /// <summary>
        /// Удаляет запись из БД
        /// </summary>
        /// <param name="id">Идентификатор записи</param>
        public void Delete(System.Guid id, IDbTransaction transaction)
        {
            // Removes the single row whose ITEM_ID equals id.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("DELETE");
            strSQLBuilder.Append(" FROM `ITM_ITEMS`");
            strSQLBuilder.Append(" WHERE `ITEM_ID` = ?ITEM_ID");

            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    // The command joins the caller's transaction, so the delete is committed or
                    // rolled back with the caller's other work.
                    cmd.Transaction = transaction;
                    cmd.CommandText = strSQLBuilder.ToString();

                    cmd.AddParameter("ITEM_ID", DbType.Guid, id, ParamExtension);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.Delete(id) method failed.", ex);
                throw new Exception("Deleting of the record from the database failed.", ex);
            }
        }

        /// <summary>
        /// Удаляет запись из БД
        /// </summary>
        /// <param name="id">Идентификатор записи</param>
        public void DeleteAll(Guid id, IDbTransaction transaction)
        {
            // Runs the same statement as Delete: the id is compared with ITEM_ID, so at most the
            // row with that key is removed.
            StringBuilder strSQLBuilder = new StringBuilder();
            strSQLBuilder.Append("delete from `ITM_ITEMS`");
            strSQLBuilder.Append(" WHERE `ITEM_ID` = ?ITEM_ID");

            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.Transaction = transaction;
                    cmd.CommandText = strSQLBuilder.ToString();

                    cmd.AddParameter("ITEM_ID", DbType.Guid, id, ParamExtension);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("PropertyItemsAdapter.Delete(id) method failed.", ex);
                throw new Exception("Deleting of the record from the database failed.", ex);
            }
        }

        #endregion
    }
}
