/*
 * Creates personal-property item groups from the account categories of type "G", one new ItemGroup
 * row per category, within the caller's connection and transaction. CreateUsedCategory first reads
 * the highest report_order_by among existing personal-property groups, then selects the categories
 * ordered by name, builds typed rows numbered after that maximum and inserts them through a data
 * adapter only if at least one row was built. For Npgsql connections GetPostgreQuery rewrites the
 * TOP form of the max query into a LIMIT form. A failure of the max query is logged and treated as
 * 0, while failures in selecting or inserting are wrapped and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DBUpdate;
using log4net;

namespace OBVEVO.DBUpdate.ItemGroupUpdate
{
	public class UpdateItemGroup3200To3210
	{
		#region Fields (1)

		private readonly ILog log = LogManager.GetLogger(typeof(UpdateItemGroup3200To3210));

		#endregion Fields

		#region Methods (5)

		// Public Methods (1) 

		public void Update(IDbConnection connection, IDbTransaction updateTrans)
		{
			log.InfoFormat("Start update ItemGroup {0}", "3.200 -- 3.201");
			CreateUsedCategory(connection, updateTrans);
		}

		// Private Methods (4) 

		private int GetMaxReportOrderNumber(IDbConnection connection, IDbTransaction updateTrans)
		{
			StringBuilder sqlText = new StringBuilder();
			// Descending order with one row returned yields the highest report_order_by among
			// personal-property groups.
			sqlText.Append("SELECT TOP 1 report_order_by ");
			sqlText.Append("FROM ItemGroup as IG ");
			sqlText.Append("WHERE ");
			sqlText.Append("IG.is_personal_property_group = True ");
			sqlText.Append("ORDER BY report_order_by DESC");

			// Stays 0 when the query returns no row (null) or a NULL value, so numbering then
			// starts at 1.
			int result = 0;
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					//Заменим запрос для Postgre, т.к.TOP не поддерживается
					if (connection.GetType() == typeof(Npgsql.NpgsqlConnection))
					{
						command.CommandText = GetPostgreQuery(sqlText.ToString());
					}
					else
					{
						command.CommandText = sqlText.ToString();
					}
					command.Transaction = updateTrans;
					object maxCount = command.ExecuteScalar();

					if (maxCount != null && maxCount != DBNull.Value)
					{
						result = (int)maxCount;
					}
				}
			}
			catch (Exception ex)
			{
				// Returning 0 instead of rethrowing lets the update continue, with new groups
				// numbered from 1.
				log.ErrorFormat("Ошибка при получении максимального номера положения в отчете АУ: {0}", ex);
				return 0;
			}

			return result;
		}

		private string GetPostgreQuery(string originalQuery)
		{
			// Matches on lowercase text, which keeps the same length and positions as the original
			// query. Example: "SELECT TOP 1 report_order_by ..." matches "top 1" at index 7 with
			// length 5; Remove(7, 6) also drops the following space, and " LIMIT 1" is appended
			// after ORDER BY, giving "SELECT report_order_by ... DESC LIMIT 1". Only the first
			// match is rewritten.
			Match top = Regex.Match(originalQuery.ToLower(), @"top \d+");

			if (top.Success)
			{
				// "top 1" split on the space gives "1" as the row count.
				int preferedRows = int.Parse(top.Value.Split(' ')[1]);

				originalQuery = originalQuery.Remove(top.Index, top.Length + 1);
				originalQuery = string.Format("{0} LIMIT {1}", originalQuery, preferedRows);
			}

			return originalQuery;
		}

		/// <summary>
		/// Создает новые категории имущества 
		/// </summary>
		/// <param name="connection"></param>
		/// <param name="updateTrans"></param>
		private void CreateUsedCategory(IDbConnection connection, IDbTransaction updateTrans)
		{
			try
			{
				//Получим максимальный номер благоприятного имущества
				int reportCategoryNumber = GetMaxReportOrderNumber(connection, updateTrans);

				//Выборку из категории
				AccountDS accountCategoryDS = SelectAccountCategory(connection, updateTrans, "G");

				ItemGroupDS itemGroupDS = new ItemGroupDS();
				foreach (AccountDS.AccountCategoryRow accountCategoryRow in accountCategoryDS.AccountCategory)
				{
					// Incremented before use, so with a current maximum of 4 and three categories
					// the new groups get 5, 6 and 7, in category_name order because the select
					// sorts by name.
					reportCategoryNumber++;
					ItemGroupDS.ItemGroupRow newItemGroupRow = ItemGroupBO.NewItemGroupRow(itemGroupDS);

					newItemGroupRow.name = accountCategoryRow.category_name;
					// Each group gets a new Guid as its key, so running the step again creates
					// another set of groups rather than matching existing ones.
					newItemGroupRow.group_id = Guid.NewGuid();
					newItemGroupRow.group_type = 0;
					newItemGroupRow.iscustom = true;
					newItemGroupRow.is_personal_property_group = true;
					newItemGroupRow.kind = 0;
					newItemGroupRow.showall = false;
					newItemGroupRow.report_order_by = reportCategoryNumber;

					itemGroupDS.ItemGroup.AddItemGroupRow(newItemGroupRow);
				}

				//Только если появились новые группы - сохраняем
				if (itemGroupDS.ItemGroup.Count > 0)
					AddDataToItemGroupTable(connection, updateTrans, itemGroupDS);
			}
			catch (Exception ex)
			{
				throw new Exception("Ошибка при обновлении пользовательских групп для имущества гражданина", ex);
			}
		}

		/// <summary>
		/// Сохранение в "ItemGroup"
		/// </summary>
		/// <param name="connection"></param>
		/// <param name="updateTrans"></param>
		/// <param name="DS"></param>
		private void AddDataToItemGroupTable(IDbConnection connection,
											 IDbTransaction updateTrans,
											 ItemGroupDS DS)
		{
			StringBuilder cmdInsertGroup_txt = new StringBuilder();
			// Columns not assigned in CreateUsedCategory (manproc_id, author, parent_group_id) are
			// inserted with whatever the new row holds.
			cmdInsertGroup_txt.Append("INSERT INTO ItemGroup(group_id, name, showall, iscustom, group_type, manproc_id, author, kind, parent_group_id, report_order_by, is_personal_property_group)");
			cmdInsertGroup_txt.Append(" VALUES (@group_id, @name, @showall, @iscustom, @group_type, @manproc_id, @author, @kind, @parent_group_id, @report_order_by, @is_personal_property_group)");
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = cmdInsertGroup_txt.ToString();
					command.Transaction = updateTrans;
					command.AddParameterWithoutValue("@group_id", DbType.Guid, 0, "group_id");
					command.AddParameterWithoutValue("@name", DbType.String, 255, "name");
					command.AddParameterWithoutValue("@showall", DbType.Boolean, 2, "showall");
					command.AddParameterWithoutValue("@iscustom", DbType.Boolean, 2, "iscustom");
					command.AddParameterWithoutValue("@group_type", DbType.Int32, 0, ParameterDirection.Input, false, 10, 0, "group_type", DataRowVersion.Original);
					command.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
					command.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
					command.AddParameterWithoutValue("@kind", DbType.Int32, 0, "kind");
					command.AddParameterWithoutValue("@parent_group_id", DbType.Guid, 0, "parent_group_id");
					command.AddParameterWithoutValue("@report_order_by", DbType.Int32, 0, "report_order_by");
					command.AddParameterWithoutValue("@is_personal_property_group", DbType.Boolean, 2, "is_personal_property_group");

					IDbDataAdapter adapter = DbCommandExtension.GetAdapter(connection);
					// Only InsertCommand is needed because every row in the DataSet was just
					// added, so the adapter issues one INSERT per row.
					adapter.InsertCommand = command;
					// The mapping lets adapter.Update find the typed ItemGroup table through the
					// default source name "Table".
					adapter.TableMappings.Add("Table", "ItemGroup");
					adapter.Update(DS);
				}
			}
			catch (Exception ex)
			{
				throw new BOException("Ошибка при создании новой группы.", ex);
			}
		}

		/// <summary>
		/// Выборку из категории
		/// </summary>
		/// <param name="connection"></param>
		/// <param name="updateTrans"></param>
		/// <param name="category_type"></param>
		/// <returns></returns>
		private AccountDS SelectAccountCategory(IDbConnection connection, IDbTransaction updateTrans, string category_type)
		{
			// category_type is passed as a parameter rather than built into the SQL text.
			string cmdSelectAll_txt = "SELECT * FROM AccountCategory WHERE category_type=@category_type ORDER BY category_name";
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = cmdSelectAll_txt;
					command.Transaction = updateTrans;
					command.AddWithValue("@category_type", category_type);

					AccountDS accountCategoryDS = new AccountDS();
					IDbDataAdapter adapter = DbCommandExtension.GetAdapter(connection);
					adapter.SelectCommand = command;
					// Mapping "Table" to "AccountCategory" makes Fill load into the typed
					// AccountCategory table that CreateUsedCategory iterates.
					adapter.TableMappings.Add("Table", "AccountCategory");
					adapter.Fill(accountCategoryDS);
					return accountCategoryDS;
				}
			}
			catch (Exception ex)
			{
				throw new BOException(string.Format("Ошибка при получение списка категории типа '{0}'", category_type), ex);
			}
		}

		#endregion Methods
	}
}
