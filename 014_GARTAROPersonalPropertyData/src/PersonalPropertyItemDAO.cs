/*
 * Reads and writes ItemList rows for one procedure, plus a read of that procedure's open debtor
 * accounts. Create goes through the typed PersonalPropertyDS: the mapper copies the item into a
 * new row, and the adapter's Update runs the insert with parameters bound to row columns. Update,
 * Delete and the account query execute their commands directly. Reads fill the DataSet through the
 * adapter and turn each ItemList row back into an item with the mapper. Writes run in the caller's
 * transaction, and each method wraps any failure in a new Exception, most of them after logging
 * it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.PersonalProperty.Data.DataSet;
using log4net;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using GARTARO.PersonalProperty.Data.Interfaces;

namespace GARTARO.PersonalProperty.Data
{
    public class PersonalPropertyItemDAO : BaseDAO, IPersonalPropertyItemDAO
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalPropertyItemDAO));

        public PersonalPropertyItemDAO(IDbConnection conn)
            : base(conn)
        {
            // Maps the adapter's default result table name "Table" to the DataSet's ItemList
            // table. Fill then loads query results into ds.ItemList, and Update(ds) finds its rows
            // there; without the mapping Fill would add a separate table named Table and the typed
            // ItemList would stay empty.
            this.da.TableMappings.Add("Table", "ItemList");
        }

        /// <summary>
        /// Inserts the item as a new row and returns the id generated for it. The item is changed
        /// in place: ItemId is set before the insert, so it carries the new id even if the insert
        /// then fails. inMortgagee is what gets written to item_deposit.
        /// </summary>
        public Guid Create(PersonalPropertyItem item, IDbTransaction tr, bool inMortgagee = false)
        {
            // Column list and placeholder list are in the same order, and the parameters below are
            // added in that order too. A provider that binds parameters by position rather than by
            // name still pairs each value with its column.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO ItemList (");
            sb.Append("item_id, ");
            sb.Append("manproc_id, ");
            sb.Append("group_id, ");
            sb.Append("name, ");
            sb.Append("report_string, ");
            sb.Append("inventory_report, ");
            sb.Append("is_personal, ");
            sb.Append("item_number, ");
            sb.Append("price_balance, ");
            sb.Append("price_permanent, ");
            sb.Append("price_estimation, ");
            sb.Append("price_sold,");
            sb.Append("json, ");
            sb.Append("item_sum, ");
            sb.Append("tag,");
            sb.Append("price_manager, ");
            sb.Append("item_deposit, ");
            sb.Append("owned_by_mortgagee, ");
            sb.Append("claim_id, ");
            sb.Append("item_exclude, ");
            sb.Append("reason_for_exclusion, ");
            sb.Append("has_pinned_file, ");
            sb.Append("method_implementation, ");
            sb.Append("is_sale_paid");
            sb.Append(") VALUES ( ");
            sb.Append("@item_id, ");
            sb.Append("@manproc_id, ");
            sb.Append("@group_id, ");
            sb.Append("@name, ");
            sb.Append("@report_string, ");
            sb.Append("@inventory_report, ");
            sb.Append("@is_personal,");
            sb.Append("@item_number,");
            sb.Append("@price_balance,");
            sb.Append("@price_permanent,");
            sb.Append("@price_estimation,");
            sb.Append("@price_sold, ");
            sb.Append("@json, ");
            sb.Append("@item_sum, ");
            sb.Append("@tag, ");
            sb.Append("@price_manager, ");
            sb.Append("@item_deposit, ");
            sb.Append("@owned_by_mortgagee, ");
            sb.Append("@claim_id, ");
            sb.Append("@item_exclude, ");
            sb.Append("@reason_for_exclusion, ");
            sb.Append("@has_pinned_file, ");
            sb.Append("@method_implementation, ");
            sb.Append("@is_sale_paid)");

            // A fresh DataSet per call holds only the one new row, so da.Update sends exactly one
            // insert.
            PersonalPropertyDS ds = new PersonalPropertyDS();
            try
            {
                // Assigning through the InsertCommand property also installs the command on the
                // adapter, and that is the command da.Update runs for each added row.
                using (InsertCommand = _conn.CreateCommand())
                {
                    var row = ds.ItemList.NewItemListRow();
                    // ItemId must be set before Map so that the new row's item_id column receives
                    // the generated value.
                    item.ItemId = Guid.NewGuid();
                    row.Map(item);
                    InsertCommand.CommandText = sb.ToString();

                    // Adding the row marks it as Added, the state that da.Update sends through
                    // InsertCommand.
                    ds.ItemList.AddItemListRow(row);

                    InsertCommand.Transaction = tr;
                    // Parameters created without a value take it at update time from the row
                    // column named as their source column, so they carry whatever the mapper wrote
                    // into the row.
                    InsertCommand.AddParameterWithoutValue("@item_id", DbType.Guid, 0, "item_id", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@group_id", DbType.Guid, 0, "group_id", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@name", DbType.String, 0, "name", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@report_string", DbType.String, 0, "report_string", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@inventory_report", DbType.String, 0, "inventory_report", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@is_personal", DbType.Boolean, 0, "is_personal", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@item_number", DbType.Int32, 0, "item_number", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@price_balance", DbType.Double, 0, "price_balance", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@price_permanent", DbType.Double, 0, "price_permanent", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@price_estimation", DbType.Double, 0, "price_estimation", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@price_sold", DbType.Double, 0, "price_sold", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@json", DbType.String, 0, "json", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@item_sum", DbType.Double, 0, "item_sum", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@tag", DbType.Int32, 0, "tag", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@price_manager", DbType.Double, 0, "price_manager", _dbParamExtension);
                    // This parameter has a fixed value and no source column, so inMortgagee is
                    // inserted and the row's item_deposit, which the mapper filled from
                    // OwnedByMortgagee, is not used.
                    InsertCommand.AddParameterWithValue("@item_deposit", DbType.Boolean, inMortgagee, _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@owned_by_mortgagee", DbType.Boolean, 0, "owned_by_mortgagee", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@claim_id", DbType.Guid, 0, "claim_id", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@item_exclude", DbType.Boolean, 0, "item_exclude", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@reason_for_exclusion", DbType.String, 0, "reason_for_exclusion", _dbParamExtension);
                    InsertCommand.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file", _dbParamExtension);
                    // The mapper does not copy MethodImplementation or IsSalePaid into the row, so
                    // both are bound as direct values. A null reference becomes DBNull.Value so
                    // the column receives SQL NULL.
                    if (item.MethodImplementation == null)
                        InsertCommand.AddParameterWithValue("@method_implementation", DbType.String, DBNull.Value, _dbParamExtension);
                    else
                        InsertCommand.AddParameterWithValue("@method_implementation", DbType.String, item.MethodImplementation, _dbParamExtension);

                    InsertCommand.AddParameterWithValue("@is_sale_paid", DbType.Boolean, item.IsSalePaid, _dbParamExtension);
                    // Update(DataSet) uses the Table-to-ItemList mapping set in the constructor to
                    // find the added row, then executes the insert in transaction tr.
                    this.da.Update(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при создании записи об объекте имущества гражданина в БД: {0}", ex);
                throw new Exception("Ошибка при создании записи об объекте имущества гражданина в БД", ex);
            }
            // Reached only when the insert succeeded; the id is the Guid generated above.
            return item.ItemId;
        }

        /// <summary>
        /// Returns every item of the procedure whose is_personal is true. A procedure with no such
        /// items yields an empty list, not null.
        /// </summary>
        public IList<PersonalPropertyItem> GetByManProcId(Guid manProcId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT * ");
            sb.Append("FROM ItemList ");
            sb.Append("WHERE manproc_id = @manproc_id AND is_personal = @is_personal");
            List<PersonalPropertyItem> itemList = new List<PersonalPropertyItem>();

            PersonalPropertyDS ds = new PersonalPropertyDS();
            try
            {
                // Setting SelectCommand through the property hands the command to the adapter that
                // Fill runs.
                using (SelectCommand = _conn.CreateCommand())
                {
                    SelectCommand.CommandText = sb.ToString();
                    SelectCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
                    SelectCommand.AddParameterWithValue("@is_personal", DbType.Boolean, true, _dbParamExtension);
                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка объектов имущества гражданина из БД по процедуре: {0}", ex);
                throw new Exception("Ошибка при получении списка объектов имущества гражданина из БД по процедуре", ex);
            }
            // Conversion runs outside the try block, so an exception from the mapper reaches the
            // caller unwrapped and unlogged.
            foreach (PersonalPropertyDS.ItemListRow row in ds.ItemList)
            {
                itemList.Add(row.Map());
            }
            return itemList;
        }

        /// <summary>
        /// Reads the procedure's open debtor accounts by joining ManagerProcedure to DeptorAccount
        /// on the debtor, and DeptorAccount to Contact on the account's contact. Each result row
        /// becomes an AccountItem, and an empty list comes back when there are no open accounts.
        /// </summary>
        public IList<AccountItem> GetDebtorAccountsByManprocId(Guid manprocId)
        {
            var result = new List<AccountItem>();
            var sb = new StringBuilder();
            sb.Append("SELECT DA.deptor_account_id, ");
            sb.Append("DA.account, DA.open_date, ");
            sb.Append("C.lastname, DA.account_form ");
            // The parentheses nest the first join inside the second, a form that some SQL dialects
            // require when joins are chained.
            sb.Append("FROM (ManagerProcedure MP ");
            sb.Append("INNER JOIN DeptorAccount DA ");
            sb.Append("ON DA.deptor_id = MP.deptor_id) ");
            sb.Append("INNER JOIN Contact C ");
            sb.Append("ON C.contact_id = DA.account_contact_id ");
            sb.Append("WHERE DA.is_close = @is_close AND MP.manproc_id = @manproc_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    // Added in placeholder order, @is_close before @manproc_id, matching the WHERE
                    // clause.
                    command.AddParameterWithValue("@is_close", DbType.Boolean, false, _dbParamExtension);
                    command.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId, _dbParamExtension);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            AccountItem account = new AccountItem();
                            // Ordinals follow the select list: 0 id, 1 account, 2 open_date, 3
                            // lastname, 4 account_form. The id is read without a null check, so it
                            // must be non-null; each of the other four leaves its property at the
                            // default when NULL.
                            account.DebtorAccountId = reader.GetGuid(0);
                            if (!reader.IsDBNull(1))
                                account.AccountNumber = reader.GetString(1);
                            if (!reader.IsDBNull(2))
                                account.DateOpening = reader.GetDateTime(2).Date.ToShortDateString();
                            if (!reader.IsDBNull(3))
                                account.Name = reader.GetString(3);
                            if (!reader.IsDBNull(4))
                                account.ItemType = reader.GetString(4);

                            // The query does not supply these fields, so they get fixed values: a
                            // balance of the string "0", subgroup 0, an empty currency name, and a
                            // group id equal to the literal that GetLivingWageByManProcId filters
                            // on.
                            account.Balance = 0.ToString();
                            account.AccountItemSubGroup = 0;
                            account.GroupId = new Guid("{00000018-0000-0000-0000-000000000000}");
                            account.CurrencyName = string.Empty;
                            result.Add(account);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                // Unlike the other methods, this failure is wrapped without being logged.
                throw new Exception("Произошла ошибка при получении счетов должника для имущества гражданина.", ex);
            }
        }

        /// <summary>
        /// Returns the procedure's excluded items in one fixed group whose name equals the exact
        /// literal in the WHERE clause. Group, exclusion flag and name must all match, so an item
        /// with a different name is not returned.
        /// </summary>
        public IList<PersonalPropertyItem> GetLivingWageByManProcId(Guid manProcId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT ");
            sb.Append("item_id, ");
            sb.Append("manproc_id, ");
            sb.Append("group_id, ");
            sb.Append("item_number, ");
            sb.Append("name, ");
            sb.Append("inventory_number, ");
            sb.Append("made_year, ");
            sb.Append("quantity, ");
            sb.Append("price_balance, ");
            sb.Append("price_permanent, ");
            sb.Append("price_estimation, ");
            sb.Append("price_sold, ");
            sb.Append("item_exclude, ");
            sb.Append("item_deposit, ");
            sb.Append("item_sold, ");
            sb.Append("comment, ");
            sb.Append("claim_id, ");
            sb.Append("date_sold, ");
            sb.Append("sold_contract_number, ");
            sb.Append("item_sum, ");
            sb.Append("valuta, ");
            sb.Append("bank, ");
            sb.Append("type6, ");
            sb.Append("is_write_off, ");
            sb.Append("write_off_reason, ");
            sb.Append("write_off_date, ");
            sb.Append("is_available, ");
            sb.Append("at_balance, ");
            sb.Append("author, ");
            sb.Append("tag, ");
            sb.Append("json, ");
            sb.Append("has_pinned_file, ");
            sb.Append("is_personal, ");
            sb.Append("report_string, ");
            sb.Append("inventory_report, ");
            sb.Append("price_manager, ");
            sb.Append("item_exclude ");
            sb.Append("FROM ItemList ");
            // item_exclude = True is written into the SQL as a literal, so only manproc_id and
            // group_id are parameters, and they are bound below in that order.
            sb.Append("WHERE manproc_id = @manproc_id AND group_id = @group_id AND item_exclude = True AND name='Выплата прожиточного минимума'");

            List<PersonalPropertyItem> itemList = new List<PersonalPropertyItem>();

            PersonalPropertyDS ds = new PersonalPropertyDS();
            try
            {
                using (SelectCommand = _conn.CreateCommand())
                {
                    Guid livingWageGroupId = new Guid("{00000018-0000-0000-0000-000000000000}"); // Выплаты прожиточного минимума
                    SelectCommand.CommandText = sb.ToString();
                    SelectCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
                    SelectCommand.AddParameterWithValue("@group_id", DbType.Guid, livingWageGroupId, _dbParamExtension);

                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка исключенных прожиточных минимумов в имуществе гражданина из БД по процедуре: {0}", ex);
                throw new Exception("Ошибка при получении списка исключенных прожиточных минимумов в имуществе гражданина из БД по процедуре", ex);
            }

            // As in GetByManProcId, rows are converted outside the try block, so mapper exceptions
            // are not wrapped.
            foreach (PersonalPropertyDS.ItemListRow row in ds.ItemList)
            {
                itemList.Add(row.Map());
            }

            return itemList;
        }

        /// <summary>
        /// Returns the highest item_number among the procedure's personal items, or 0 when there is
        /// none. With numbers 3, 7 and 5, the descending order puts 7 first and TOP 1 returns it.
        /// With no rows, ExecuteScalar gives null and result stays 0.
        /// </summary>
        public int GetMaxItemNumber(Guid manProcId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT TOP 1 item_number ");
            sb.Append("FROM ItemList as IL ");
            sb.Append("WHERE ");
            sb.Append("IL.manproc_id = @manproc_id AND IL.is_personal = @is_personal ");
            sb.Append("ORDER BY item_number DESC");

            int result = 0;
            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = _dbParamExtension.FixCommandText(sb.ToString());
                    command.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
                    command.AddParameterWithValue("@is_personal", DbType.Boolean, true, _dbParamExtension);
                    var res = command.ExecuteScalar();
                    // The cast unboxes, so the scalar must be a boxed Int32. Any other numeric
                    // type throws InvalidCastException, which the catch below logs and wraps.
                    if (res != null && res != DBNull.Value)
                        result = (int)res;
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении максимального номера из списка объектов имущества гражданина по процедуре: {0}", ex);
                throw new Exception("Ошибка при получении максимального номера из списка объектов имущества гражданина по процедуре", ex);
            }
            return result;
        }

        /// <summary>
        /// Overwrites the listed columns of the row whose id is item.ItemId, binding values
        /// straight from the item rather than through the DataSet. Some columns are reset no matter
        /// what the item holds: is_personal to true, inventory_number and tag to 0, and
        /// price_balance, price_permanent and item_sum to 0.0.
        /// </summary>
        public bool Update(PersonalPropertyItem item, IDbTransaction tr, bool inMortgagee = false)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE ItemList SET ");
            sb.Append("manproc_id = @manproc_id, ");
            sb.Append("group_id = @group_id, ");
            sb.Append("item_number = @item_number, ");
            sb.Append("name = @name, ");
            sb.Append("inventory_number = @inventory_number, ");
            sb.Append("json = @json, ");
            sb.Append("is_personal = @is_personal, ");
            sb.Append("report_string = @report_string, ");
            sb.Append("inventory_report = @inventory_report, ");
            sb.Append("price_balance = @price_balance, ");
            sb.Append("price_permanent = @price_permanent, ");
            sb.Append("price_estimation = @price_estimation, ");
            sb.Append("price_sold = @price_sold, ");
            sb.Append("item_sum = @item_sum, ");
            sb.Append("tag = @tag, ");
            sb.Append("price_manager = @price_manager, ");
            sb.Append("item_deposit = @item_deposit, ");
            sb.Append("owned_by_mortgagee = @owned_by_mortgagee, ");
            sb.Append("claim_id = @claim_id, ");
            sb.Append("item_exclude = @item_exclude, ");
            sb.Append("reason_for_exclusion = @reason_for_exclusion, ");
            sb.Append("has_pinned_file = @has_pinned_file, ");
            sb.Append("method_implementation = @method_implementation, ");
            sb.Append("is_sale_paid = @is_sale_paid ");
            sb.Append("WHERE item_id = @item_id");

            try
            {
                // The property setter also hands this command to the adapter, although here it is
                // executed directly.
                using (UpdateCommand = _conn.CreateCommand())
                {
                    UpdateCommand.CommandText = sb.ToString();
                    UpdateCommand.Transaction = tr;
                    UpdateCommand.AddParameterWithValue("@manproc_id", DbType.Guid, item.ManProcId, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@group_id", DbType.Guid, item.GroupId, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@item_number", DbType.Int32, item.ItemNumber, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@name", DbType.String, item.Name, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@inventory_number", DbType.Int32, 0, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@json", DbType.String, item.ItemInfo, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@is_personal", DbType.Boolean, true, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@report_string", DbType.String, item.ReportString, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@inventory_report", DbType.String, item.InventoryReport, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@price_balance", DbType.Double, 0.0, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@price_permanent", DbType.Double, 0.0, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@price_estimation", DbType.Double, item.PriceByAppraisal, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@price_sold", DbType.Double, item.PriceSold, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@item_sum", DbType.Double, 0.0, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@tag", DbType.Int32, 0, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@price_manager", DbType.Double, item.PriceByManager, _dbParamExtension);
                    // item_deposit takes inMortgagee while owned_by_mortgagee takes the item's own
                    // flag, so the two columns can end up different.
                    UpdateCommand.AddParameterWithValue("@item_deposit", DbType.Boolean, inMortgagee, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@owned_by_mortgagee", DbType.Boolean, item.OwnedByMortgagee, _dbParamExtension);
                    // A missing ClaimId is sent as DBNull.Value, so the column is set to NULL.
                    if (item.ClaimId.HasValue)
                        UpdateCommand.AddParameterWithValue("@claim_id", DbType.Guid, item.ClaimId, _dbParamExtension);
                    else
                        UpdateCommand.AddParameterWithValue("@claim_id", DbType.Guid, DBNull.Value, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@item_exclude", DbType.Boolean, item.IsExcluded, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@reason_for_exclusion", DbType.String, item.ReasonForExcluded, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@has_pinned_file", DbType.Boolean, item.HasPinnedFile, _dbParamExtension);
                    if (item.MethodImplementation == null)
                        UpdateCommand.AddParameterWithValue("@method_implementation", DbType.String, DBNull.Value, _dbParamExtension);
                    else
                        UpdateCommand.AddParameterWithValue("@method_implementation", DbType.String, item.MethodImplementation, _dbParamExtension);
                    UpdateCommand.AddParameterWithValue("@is_sale_paid", DbType.Boolean, item.IsSalePaid, _dbParamExtension);

                    // @item_id is added last because its placeholder is last in the statement,
                    // which keeps positional binding aligned.
                    UpdateCommand.AddParameterWithValue("@item_id", DbType.Guid, item.ItemId, _dbParamExtension);
                    // The affected-row count is not checked. True is returned whenever no
                    // exception occurs, including when no row has this item_id.
                    UpdateCommand.ExecuteNonQuery();
                    return true;
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при обновлении данных объекта имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при обновлении данных объекта имущества гражданина", ex);
            }
        }

        /// <summary>
        /// Deletes the ItemList row with this id inside tr; having no matching row is not an error.
        /// </summary>
        public void Delete(Guid itemId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM ItemList ");
            sb.Append("WHERE ");
            sb.Append("item_id = @item_id");

            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.Transaction = tr;
                    cmd.CommandText = sb.ToString();
                    cmd.AddParameterWithValue("@item_id", DbType.Guid, itemId, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при удалении объекта имущества гражданина", ex);
            }
        }
        /// <summary>
        /// Removes every ItemListCreditorClaim link row for the item inside tr and leaves the item
        /// itself in place. A caller that passes the same transaction here and to Delete can commit
        /// or roll back both together.
        /// </summary>
        public void DeleteAllLinkedWithCreditorClaimByItemId(Guid itemId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM ItemListCreditorClaim ");
            sb.Append("WHERE item_id = @item_id");

            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.Transaction = tr;
                    cmd.CommandText = sb.ToString();
                    cmd.AddParameterWithValue("@item_id", DbType.Guid, itemId, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при удалении объекта имущества гражданина", ex);
            }
        }
    }
}
