/*
 * Reads, closes and creates rows of the ManagerProcedure table through the one connection passed
 * to the constructor. GetManagerProcedureIds loads the manager, debtor, procedure, row id and
 * closed flag of one row, SetClosed updates that flag, and InsertManagerProcedure writes a full
 * row built from a ManagerProcedureRow under a freshly generated id, which it returns. The read
 * takes an optional transaction, while both writes bind whatever transaction they are given, so a
 * caller can run reads and writes in one unit of work. Every database failure is rethrown as an
 * ApplicationException that keeps the original as its inner exception.
 */
using System;
using System.Data;
using System.Text;

using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
	/// <summary>
	/// Holds no state besides the connection, so one instance can serve several calls as long as
	/// the connection stays usable.
	/// </summary>
	internal class ManagerProcedureDAO
	{
		/// <summary>
		/// Shared by all three methods; the class neither opens nor disposes it, so its lifetime
		/// belongs to the caller.
		/// </summary>
		private IDbConnection _conn;

		public ManagerProcedureDAO(IDbConnection conn)
		{
			_conn = conn;
		}

		/// <summary>
		/// метод возвращает данные о менеджере, должнике, процедуре
		/// по id строки в таблице ManagerProcedure
		/// </summary>
		/// <param name="manprocId"> id строки в таблице ManagerProcedure (id процедуры менеджера) </param>
		/// <param name="tr"> транзакция </param>
		/// <returns> объект из 5 данных </returns>
		public ManagerProcedureIds GetManagerProcedureIds(Guid manprocId, IDbTransaction tr = null)
		{
			// Any exception from building, binding or running the query, including one from the
			// helper calls, is caught below and wrapped.
			try
			{
				// Builds a SELECT of the five listed columns from ManagerProcedure filtered by
				// manproc_id equal to manprocId; the column list must stay in line with the
				// properties of ManagerProcedureIds that the mapping step fills.
				var c = DBCommandsHelper.GetByIdCommand(_conn, "ManagerProcedure",
					new string[] { "manager_id", "deptor_id", "procedure_id", "manproc_id", "closed" },
					"manproc_id", manprocId);
				// The transaction is attached only when given, so the read can also run outside a
				// transaction.
				if (tr != null)
				{
					c.Transaction = tr;
				}
				// The command is created before this using block, so it is disposed only from here
				// on.
				using (c)
				{
					// Maps the first row of the result onto a ManagerProcedureIds; further rows,
					// if any, are not read.
					return DBCommandsHelper.GetFirstRowToObject<ManagerProcedureIds>(c);
				}
			}
			catch (Exception e)
			{
				// The message says identifiers of the procedure could not be read; the inner
				// exception carries the real cause.
				throw new ApplicationException("Произошла ошибка при получении данных об идентификаторах процедуры.", e);
			}
		}

		/// <summary>
		/// метод ставит флаг "closed" в заданное значение у строки с заданным id (manproc_id)
		/// в таблице ManagerProcedure
		/// </summary>
		/// <param name="manprocId"> id строки в таблице ManagerProcedure </param>
		/// <param name="closed"> флаг "closed" </param>
		public void SetClosed(Guid manprocId, bool closed, IDbTransaction tr)
		{
			try
			{
				// Both fragments are joined into one statement; the trailing space after @closed
				// keeps "WHERE" from running into the parameter name.
				StringBuilder sb = new StringBuilder();
				sb.Append("UPDATE ManagerProcedure SET closed = @closed ");
				sb.Append("WHERE manproc_id = @manproc_id");

				using (var c = _conn.CreateCommand())
				{
					c.CommandText = sb.ToString();
					// Unlike the read above, the transaction is assigned unconditionally.
					c.Transaction = tr;

					// Parameter names here must match the placeholders in the text exactly,
					// including the @ prefix.
					DBCommandsHelper.AddParameterWithValue(c, "@closed", DbType.Boolean, closed);
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manprocId);

					// The affected-row count is discarded, so an id that matches no row is not
					// reported by this method.
					c.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при закрытии процедуры.", e);
			}
		}

		/// <summary>
		/// метод вставляет строку с заданными данными в таблицу ManagerProcedure
		/// </summary>
		/// <param name="row"> строка с данными для таблицы ManagerProcedure </param>
		/// <returns> id созданной строки (id процедуры менеджера) </returns>
		public Guid InsertManagerProcedure(ManagerProcedureRow row, IDbTransaction tr)
		{
			// The column list and the VALUES list must agree in count and order: both hold 57
			// entries, fourteen lines of four plus is_deposit_actions_finished. Every fragment but
			// the last ends with ", " so that the next name is separated from it.
			StringBuilder sb = new StringBuilder();
			sb.Append("INSERT INTO ManagerProcedure (");
			sb.Append("manager_id, procedure_id, deptor_id, declaration_date, ");
			sb.Append("description, notes, verdict_def_id, verdict_id, ");
			sb.Append("procedure_start, proc_start_resolute, assigned_manager_date, assigned_manager_resolute, ");
			sb.Append("beginFoundation, appointFoundation, procedure_finish, deceased_foundation, ");
			sb.Append("deceased_resolution_date, procedure_continue, registryclose_date, owner_contact_id, ");
			sb.Append("owner_info, contact_id, rosreestr_id, judge_name, ");
			sb.Append("declarant_id, declarant_name, newspaper_no, poster_no, ");
			sb.Append("publication_date, newspaper_contact_id, ensurence_dop_name, ensurence_dop_number, ");
			sb.Append("managerfee_date, mask_mail_in, mask_mail_out, fedresurs_date, ");
			sb.Append("fedresurs_number, inventory_data, estimate_data, appeals, ");
			sb.Append("measure, project_group_id, deceased_foundation_date, managerfee, ");
			sb.Append("next_session_date, procedure_continue_history_json, manager_email, manproc_id, ");
			sb.Append("begin_foundation_court, appoint_foundation_court, deceased_foundation_court, info_about_deposit, ");
			sb.Append("accounts_report_au_period_start, accounts_report_au_period_end, deal_json, efrsb_message_settings_json, ");
			sb.Append("is_deposit_actions_finished");
			// Closes the column list and opens the value list; each placeholder below is the
			// column name with "@" in front, except @beginFoundation and @appointFoundation, which
			// keep the column's own spelling.
			sb.Append(") VALUES (");
			sb.Append("@manager_id, @procedure_id, @deptor_id, @declaration_date, ");
			sb.Append("@description, @notes, @verdict_def_id, @verdict_id, ");
			sb.Append("@procedure_start, @proc_start_resolute, @assigned_manager_date, @assigned_manager_resolute, ");
			sb.Append("@beginFoundation, @appointFoundation, @procedure_finish, @deceased_foundation, ");
			sb.Append("@deceased_resolution_date, @procedure_continue, @registryclose_date, @owner_contact_id, ");
			sb.Append("@owner_info, @contact_id, @rosreestr_id, @judge_name, ");
			sb.Append("@declarant_id, @declarant_name, @newspaper_no, @poster_no, ");
			sb.Append("@publication_date, @newspaper_contact_id, @ensurence_dop_name, @ensurence_dop_number, ");
			sb.Append("@managerfee_date, @mask_mail_in, @mask_mail_out, @fedresurs_date, ");
			sb.Append("@fedresurs_number, @inventory_data, @estimate_data, @appeals, ");
			sb.Append("@measure, @project_group_id, @deceased_foundation_date, @managerfee, ");
			sb.Append("@next_session_date, @procedure_continue_history_json, @manager_email, @manproc_id, ");
			sb.Append("@begin_foundation_court, @appoint_foundation_court, @deceased_foundation_court, @info_about_deposit, ");
			sb.Append("@accounts_report_au_period_start, @accounts_report_au_period_end, @deal_json, @efrsb_message_settings_json, ");
			sb.Append("@is_deposit_actions_finished");
			sb.Append(")");

			// The SQL text is built before this try, so only command creation, binding and
			// execution are wrapped in the ApplicationException below.
			try
			{
				using (var c = _conn.CreateCommand())
				{
					c.CommandText = sb.ToString();
					c.Transaction = tr;
					// создание нового идентификатора строки ManagerProcedure
					Guid manProcId = Guid.NewGuid();

					// ManagerId, ProcedureId and DeptorId are bound directly, while most optional
					// fields below go through DBCommandsHelper.DbValue before binding.
					DBCommandsHelper.AddParameterWithValue(c, "@manager_id", DbType.Guid, row.ManagerId);
					DBCommandsHelper.AddParameterWithValue(c, "@procedure_id", DbType.Guid, row.ProcedureId);
					DBCommandsHelper.AddParameterWithValue(c, "@deptor_id", DbType.Guid, row.DeptorId);
					DBCommandsHelper.AddParameterWithValue(c, "@declaration_date", DbType.DateTime, DBCommandsHelper.DbValue(row.DeclarationDate));
					DBCommandsHelper.AddParameterWithValue(c, "@description", DbType.String, DBCommandsHelper.DbValue(row.Description));
					DBCommandsHelper.AddParameterWithValue(c, "@notes", DbType.String, DBCommandsHelper.DbValue(row.Notes));
					DBCommandsHelper.AddParameterWithValue(c, "@verdict_def_id", DbType.String, DBCommandsHelper.DbValue(row.VerdictDefId));
					DBCommandsHelper.AddParameterWithValue(c, "@verdict_id", DbType.String, DBCommandsHelper.DbValue(row.VerdictId));
					DBCommandsHelper.AddParameterWithValue(c, "@procedure_start", DbType.DateTime, DBCommandsHelper.DbValue(row.ProcedureStart));
					DBCommandsHelper.AddParameterWithValue(c, "@proc_start_resolute", DbType.DateTime, DBCommandsHelper.DbValue(row.ProcStartResolute));
					DBCommandsHelper.AddParameterWithValue(c, "@assigned_manager_date", DbType.DateTime, DBCommandsHelper.DbValue(row.AssignedManagerDate));
					DBCommandsHelper.AddParameterWithValue(c, "@assigned_manager_resolute", DbType.DateTime, DBCommandsHelper.DbValue(row.AssignedManagerResolute));
					// The foundation codes are bound as Int16 and the project group as Int32; the
					// row values must fit those sizes.
					DBCommandsHelper.AddParameterWithValue(c, "@beginFoundation", DbType.Int16, DBCommandsHelper.DbValue(row.BeginFoundation));
					DBCommandsHelper.AddParameterWithValue(c, "@appointFoundation", DbType.Int16, DBCommandsHelper.DbValue(row.AppointFoundation));
					DBCommandsHelper.AddParameterWithValue(c, "@procedure_finish", DbType.DateTime, DBCommandsHelper.DbValue(row.ProcedureFinish));
					DBCommandsHelper.AddParameterWithValue(c, "@deceased_foundation", DbType.Int16, DBCommandsHelper.DbValue(row.DeceasedFoundation));
					DBCommandsHelper.AddParameterWithValue(c, "@deceased_resolution_date", DbType.DateTime, DBCommandsHelper.DbValue(row.DeceasedResolutionDate));
					DBCommandsHelper.AddParameterWithValue(c, "@procedure_continue", DbType.DateTime, DBCommandsHelper.DbValue(row.ProcedureContinue));
					DBCommandsHelper.AddParameterWithValue(c, "@registryclose_date", DbType.DateTime, DBCommandsHelper.DbValue(row.RegistryCloseDate));
					DBCommandsHelper.AddParameterWithValue(c, "@owner_contact_id", DbType.Guid, DBCommandsHelper.DbValue(row.OwnerContactId));
					DBCommandsHelper.AddParameterWithValue(c, "@owner_info", DbType.String, DBCommandsHelper.DbValue(row.OwnerInfo));
					DBCommandsHelper.AddParameterWithValue(c, "@contact_id", DbType.Guid, DBCommandsHelper.DbValue(row.ContactId));
					DBCommandsHelper.AddParameterWithValue(c, "@rosreestr_id", DbType.Guid, DBCommandsHelper.DbValue(row.RosreestrId));
					DBCommandsHelper.AddParameterWithValue(c, "@judge_name", DbType.String, DBCommandsHelper.DbValue(row.JudgeName));
					DBCommandsHelper.AddParameterWithValue(c, "@declarant_id", DbType.Guid, DBCommandsHelper.DbValue(row.DeclarantId));
					DBCommandsHelper.AddParameterWithValue(c, "@declarant_name", DbType.String, DBCommandsHelper.DbValue(row.DeclarantName));
					DBCommandsHelper.AddParameterWithValue(c, "@newspaper_no", DbType.String, DBCommandsHelper.DbValue(row.NewspaperNo));
					DBCommandsHelper.AddParameterWithValue(c, "@poster_no", DbType.String, DBCommandsHelper.DbValue(row.PosterNo));
					DBCommandsHelper.AddParameterWithValue(c, "@publication_date", DbType.DateTime, DBCommandsHelper.DbValue(row.PublicationDate));
					DBCommandsHelper.AddParameterWithValue(c, "@newspaper_contact_id", DbType.Guid, DBCommandsHelper.DbValue(row.NewspaperContactId));
					DBCommandsHelper.AddParameterWithValue(c, "@ensurence_dop_name", DbType.String, DBCommandsHelper.DbValue(row.EnsurenceDopName));
					DBCommandsHelper.AddParameterWithValue(c, "@ensurence_dop_number", DbType.String, DBCommandsHelper.DbValue(row.EnsurenceDopNumber));
					DBCommandsHelper.AddParameterWithValue(c, "@managerfee_date", DbType.DateTime, DBCommandsHelper.DbValue(row.ManagerFeeDate));
					DBCommandsHelper.AddParameterWithValue(c, "@mask_mail_in", DbType.String, DBCommandsHelper.DbValue(row.MaskMailIn));
					DBCommandsHelper.AddParameterWithValue(c, "@mask_mail_out", DbType.String, DBCommandsHelper.DbValue(row.MaskMailOut));
					DBCommandsHelper.AddParameterWithValue(c, "@fedresurs_date", DbType.DateTime, DBCommandsHelper.DbValue(row.FedresursDate));
					DBCommandsHelper.AddParameterWithValue(c, "@fedresurs_number", DbType.String, DBCommandsHelper.DbValue(row.FedresursNumber));
					DBCommandsHelper.AddParameterWithValue(c, "@inventory_data", DbType.String, DBCommandsHelper.DbValue(row.InventoryData));
					DBCommandsHelper.AddParameterWithValue(c, "@estimate_data", DbType.String, DBCommandsHelper.DbValue(row.EstimateData));
					DBCommandsHelper.AddParameterWithValue(c, "@appeals", DbType.String, DBCommandsHelper.DbValue(row.Appeals));
					DBCommandsHelper.AddParameterWithValue(c, "@measure", DbType.String, DBCommandsHelper.DbValue(row.Measure));
					DBCommandsHelper.AddParameterWithValue(c, "@project_group_id", DbType.Int32, DBCommandsHelper.DbValue(row.ProjectGroupId));
					DBCommandsHelper.AddParameterWithValue(c, "@deceased_foundation_date", DbType.DateTime, DBCommandsHelper.DbValue(row.DeceasedFoundationDate));
					// ManagerFee is bound directly as Currency, without DbValue.
					DBCommandsHelper.AddParameterWithValue(c, "@managerfee", DbType.Currency, row.ManagerFee);
					DBCommandsHelper.AddParameterWithValue(c, "@next_session_date", DbType.DateTime, DBCommandsHelper.DbValue(row.NextSessionDate));
					DBCommandsHelper.AddParameterWithValue(c, "@procedure_continue_history_json", DbType.String, DBCommandsHelper.DbValue(row.ProcedureContinueHistoryJson));
					DBCommandsHelper.AddParameterWithValue(c, "@manager_email", DbType.String, DBCommandsHelper.DbValue(row.ManagerEmail));
					// The new row's id comes from the Guid generated above, not from the row
					// object, so the value returned at the end is known before the insert runs.
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manProcId);
					// These four court and deposit strings are bound as they are, without DbValue.
					DBCommandsHelper.AddParameterWithValue(c, "@begin_foundation_court", DbType.String, row.BeginFoundationCourt);
					DBCommandsHelper.AddParameterWithValue(c, "@appoint_foundation_court", DbType.String, row.AppointFoundationCourt);
					DBCommandsHelper.AddParameterWithValue(c, "@deceased_foundation_court", DbType.String, row.DeceasedFoundationCourt);
					DBCommandsHelper.AddParameterWithValue(c, "@info_about_deposit", DbType.String, row.InfoAboutDeposit);

					// The nullable period dates are unwrapped by hand: a value is bound as
					// DateTime, and a missing one as DBNull.Value.
					if (row.AccountsReportAuPeriodStart.HasValue)
						DBCommandsHelper.AddParameterWithValue(c, "@accounts_report_au_period_start",
							DbType.DateTime, row.AccountsReportAuPeriodStart.Value);
					else
						DBCommandsHelper.AddParameterWithValue(c, "@accounts_report_au_period_start",
							DbType.DateTime, DBNull.Value);

					if (row.AccountsReportAuPeriodEnd.HasValue)
						DBCommandsHelper.AddParameterWithValue(c, "@accounts_report_au_period_end",
							DbType.DateTime, row.AccountsReportAuPeriodEnd.Value);
					else
						DBCommandsHelper.AddParameterWithValue(c, "@accounts_report_au_period_end",
							DbType.DateTime, DBNull.Value);

					// Only null becomes DBNull here; an empty DealJson is stored as an empty
					// string.
					if (row.DealJson == null)
						DBCommandsHelper.AddParameterWithValue(c, "@deal_json", DbType.String, DBNull.Value);
					else
						DBCommandsHelper.AddParameterWithValue(c, "@deal_json", DbType.String, row.DealJson);

					// Here both null and "" become DBNull, so an empty settings string is stored
					// as NULL, unlike DealJson above.
					if (string.IsNullOrEmpty(row.EfrsbMessageSettingsJson))
						DBCommandsHelper.AddParameterWithValue(c, "@efrsb_message_settings_json",
							DbType.String, DBNull.Value);
					else
						DBCommandsHelper.AddParameterWithValue(c, "@efrsb_message_settings_json",
							DbType.String, row.EfrsbMessageSettingsJson);

					// The boolean is bound directly as the last of the 57 parameters, matching the
					// last column in the list.
					DBCommandsHelper.AddParameterWithValue(c, "@is_deposit_actions_finished",
						DbType.Boolean, row.IsDepositActionsFinished);

					// If the insert fails, control goes to the catch and no id is returned.
					c.ExecuteNonQuery();

					// The same id is what the caller must use to attach other data to the new row.
					return manProcId;
				}
			}
			catch (Exception e)
			{
				// The message reports a failure to create the UD procedure; the original error is
				// kept as the inner exception.
				throw new ApplicationException("Произошла ошибка при создании процедуры УД.", e);
			}
		}
	}
}
