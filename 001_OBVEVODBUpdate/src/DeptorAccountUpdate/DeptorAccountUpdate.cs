/*
 * Sets account_type to 1 on every active row of the DeptorAccount table, within the caller's
 * connection and transaction. Update drives the sequence: SelectDeptorAccount loads the whole
 * table into a typed DataSet, the loop edits rows in memory, and DBUpdate writes the changes back
 * through a data adapter with a parameterized UPDATE keyed by deptor_account_id. Because both
 * helpers enlist their commands in the passed transaction, the caller decides whether the change
 * is committed or rolled back. Failures in either helper are wrapped in BOException with the
 * original exception as inner.
 */
using log4net;
using System;
using System.Data.SqlClient;
using OBVEVO.Data;
using System.Data;

namespace OBVEVO.DBUpdate.DeptorAccountUpdate
{
	public class DeptorAccountUpdate
	{
		#region Fields (1)

		private readonly ILog log = LogManager.GetLogger(typeof(DeptorAccountUpdate));

		#endregion Fields

		#region Methods (3)

		// Public Methods (1) 

		public void Update(IDbConnection connection, IDbTransaction tr)
		{
			log.InfoFormat("Обновляем таблицу 'Счета должника': {0} -- {1}", "3.12.0", "3.13.0");

			DeptorAccountDS DeptorAccountDS = SelectDeptorAccount(connection, tr);
			// An empty table ends the step here, so no adapter or UPDATE command is created.
			if (DeptorAccountDS.DeptorAccount.Count == 0)
			{
				log.Info("Нет записей о счетах должника, нечего обновлять");
				return;
			}

			foreach (DeptorAccountDS.DeptorAccountRow DeptorAccountRow in DeptorAccountDS.DeptorAccount)
			{
				// Only rows with is_active true are edited; inactive rows keep whatever
				// account_type they already have.
				if (DeptorAccountRow.is_active)
					DeptorAccountRow.account_type = 1L;
			}

			DBUpdate(connection, tr, DeptorAccountDS);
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
					// Clearing and then mapping the adapter's default source name "Table" makes
					// Fill load into the typed DeptorAccount table instead of adding a new table
					// named "Table".
					adapter.TableMappings.Clear();
					adapter.TableMappings.Add("Table", "DeptorAccount");
					adapter.SelectCommand = cmdSelectAll;
					// The select must run in the same transaction as the later UPDATE, so it reads
					// the state the rest of the update sequence is working on.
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

					// Each parameter is paired with the DataTable column of the same name, so the
					// adapter can supply that row's value when it runs the command.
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
					// The key parameter feeds only the WHERE clause; every other listed column is
					// rewritten from the row's current values.
					cmdUpdate.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");

					IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(DB);
					adapter.TableMappings.Add("Table", "DeptorAccount");
					adapter.UpdateCommand = cmdUpdate;
					// Only UpdateCommand is set, which is enough because rows come from Fill and
					// are either unchanged or edited, never added or deleted.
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
