/*
 * Fills in a missing account_type with 0 on every DeptorAccount row where it is null, within the
 * caller's connection and transaction. Update loads the whole table through SelectDeptorAccount,
 * edits the typed rows in memory, then DBUpdate writes them back with a parameterized UPDATE keyed
 * by deptor_account_id. Both helpers enlist their commands in the passed transaction, so commit or
 * rollback stays with the caller, and their failures are rethrown as BOException. Because only
 * null values are replaced, running the step again after a successful commit finds no nulls and
 * leaves every row as it is.
 */
using log4net;
using System;
using System.Data.SqlClient;
using OBVEVO.Data;
using System.Data;

namespace OBVEVO.DBUpdate.DeptorAccountUpdate
{
	public class DeptorAccountUpdate31301To31302
	{
		#region Fields (1)

		private readonly ILog log = LogManager.GetLogger(typeof(DeptorAccountUpdate31301To31302));

		#endregion Fields

		#region Methods (3)

		// Public Methods (1) 

		public void Update(IDbConnection connection, IDbTransaction updateTrans)
		{
			log.InfoFormat("Обновляем таблицу 'Счета должника': {0} -- {1}", "3.130.1", "3.130.2");

			DeptorAccountDS DeptorAccountDS = SelectDeptorAccount(connection, updateTrans);
			// With no rows at all the method logs and returns before any UPDATE command is built.
			if (DeptorAccountDS.DeptorAccount.Count == 0)
			{
				log.Info("Нет записей о счетах должника, нечего обновлять");
				return;
			}

			foreach (DeptorAccountDS.DeptorAccountRow DeptorAccountRow in DeptorAccountDS.DeptorAccount)
			{
				// The typed row's null check is needed because reading account_type directly on a
				// null cell throws; rows that already hold a value are not touched.
				if (DeptorAccountRow.Isaccount_typeNull())
					DeptorAccountRow.account_type = 0L;
			}

			DBUpdate(connection, updateTrans, DeptorAccountDS);
			log.Info("Таблица 'Счета должника' обновлена");
		}

		// Private Methods (2) 

		private DeptorAccountDS SelectDeptorAccount(IDbConnection DB, IDbTransaction tr)
		{
			try
			{
				Guid idCT = DBCommon.GetGuid(DBCommon.ContactType.Person);

				string cmdSelectAll_txt = "SELECT * FROM DeptorAccount";
				using (IDbCommand cmdSelectAll = DB.CreateCommand())
				{
					cmdSelectAll.CommandText = cmdSelectAll_txt;

					IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(DB);
					// Mapping the default source name "Table" to "DeptorAccount" makes Fill
					// populate the typed table of the DeptorAccountDS.
					adapter.TableMappings.Clear();
					adapter.TableMappings.Add("Table", "DeptorAccount");
					adapter.SelectCommand = cmdSelectAll;
					// The read joins the passed transaction so it sees the same data the later
					// UPDATE will change.
					adapter.SelectCommand.Transaction = tr;

					DeptorAccountDS DeptorAccountDS = new DeptorAccountDS();
					adapter.Fill(DeptorAccountDS);
					return DeptorAccountDS;
				}
			}
			catch (Exception ex)
			{
				throw new Data.BOException("Произошла ошибка при получении списка счетов должника", ex);
			}
		}

		private void DBUpdate(IDbConnection DB, IDbTransaction tr, DeptorAccountDS DS)
		{
			try
			{
				string cmdUpdate_txt = "UPDATE DeptorAccount SET deptor_id = @deptor_id, account = @account, account_contact_id = @account_contact_id, is_active = @is_active, is_close = @is_close, close_date = @close_date, account_note = @account_note, account_form = @account_form, account_type = @account_type, currency_value = @currency_value WHERE (deptor_account_id = @deptor_account_id)";
				using (IDbCommand cmdUpdate = DB.CreateCommand())
				{
					cmdUpdate.CommandText = cmdUpdate_txt;
					cmdUpdate.Transaction = tr;

					// Parameters carry no value yet; each names the source column the adapter
					// reads from every changed row.
					cmdUpdate.AddParameterWithoutValue("@deptor_id", DbType.Guid, 0, "deptor_id");
					cmdUpdate.AddParameterWithoutValue("@account", DbType.String, 50, "account");
					cmdUpdate.AddParameterWithoutValue("@account_contact_id", DbType.Guid, 0, "account_contact_id");
					cmdUpdate.AddParameterWithoutValue("@is_active", DbType.Boolean, 0, "is_active");
					cmdUpdate.AddParameterWithoutValue("@is_close", DbType.Boolean, 0, "is_close");
					cmdUpdate.AddParameterWithoutValue("@close_date", DbType.DateTime, 0, "close_date");
					cmdUpdate.AddParameterWithoutValue("@account_note", DbType.String, 255, "account_note");
					cmdUpdate.AddParameterWithoutValue("@account_form", DbType.String, 50, "account_form");
					cmdUpdate.AddParameterWithoutValue("@account_type", DbType.Int32, 0, "account_type");
					cmdUpdate.AddParameterWithoutValue("@currency_value", DbType.Int32, 0, "currency_value");
					// deptor_account_id is used only in the WHERE clause, so each UPDATE targets
					// exactly one row by its key.
					cmdUpdate.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");

					IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(DB);
					adapter.TableMappings.Add("Table", "DeptorAccount");
					adapter.UpdateCommand = cmdUpdate;
					// The adapter sends one UPDATE per edited row; rows left unedited by the null
					// check produce no statement.
					adapter.Update(DS);
				}
			}
			catch (Exception ex)
			{
				throw new Data.BOException("Произошла ошибка при сохранении счетов должника", ex);
			}
		}

		#endregion Methods
	}
}
