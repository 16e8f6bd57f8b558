using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
	/// <summary>
	/// Static helpers for the engaged specialists of a procedure; connection and transaction come
	/// from the caller on each call.
	/// </summary>
	internal class ManagerProcedureTeamDAO
	{
		/// <summary>
		/// Selects exactly one column, so the reader loop below collects one id per team row.
		/// </summary>
		public const string SELECT_MANAGERPROCEDURETEAM_BY_MANPROCID_COMMAND_TEXT = "SELECT team_id FROM ManagerProcedureTeam WHERE manproc_id=@manproc_id";

		/// <summary>
		/// метод возвращает коллекцию id записей в таблице ManagerProcedureTeam,
		/// относящихся к заданной процедуре (по id процедуры менеджера)
		/// </summary>
		/// <param name="manProcId"> id процедуры менеджера (id строки в таблице ManagerProcedure) </param>
		/// <returns> коллекция id (team_id) записей в ManagerProcedureTeam </returns>
		public static IEnumerable<Guid> GetManProcTeamByManprocId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
		{
			try
			{
				// Returns an empty list, not null, when the procedure has no specialists.
				var ids = new List<Guid>();
				using (var c = conn.CreateCommand())
				{
					c.CommandText = SELECT_MANAGERPROCEDURETEAM_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
					{
						c.Transaction = tr;
					}
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manProcId);
					using (var reader = c.ExecuteReader())
					{
						while (reader.Read())
						{
							// Reads every column as a Guid; adding a non-Guid column to the query
							// would make GetGuid throw.
							for (int i = 0; i < reader.FieldCount; i++)
							{
								ids.Add(reader.GetGuid(i));
							}
						}
					}
				}
				return ids;
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при получении привлечённых специалистов по процедуре.", e);
			}
		}

		/// <summary>
		/// метод копирует привлечённого специалиста, заданного по id, в новую процедуру менеджера
		/// (ManagerProcedure), заданную по её id
		/// </summary>
		/// <param name="oldId"> Id копируемого привлечённого специалиста (ManagerProcedureTeam.team_id) </param>
		/// <param name="newManProcId"> Id ManagerProcedure вставляемого элемента </param>
		/// <returns> Id созданного привлечённого специалиста </returns>
		public static Guid CopyManagerProcedureTeamInAnotherProcedure(Guid oldId, Guid newManProcId, IDbConnection conn, IDbTransaction tr)
		{
			// INSERT ... SELECT copies the row on the server; only team_id and manproc_id are
			// replaced, every other column is copied unchanged.
			StringBuilder sb = new StringBuilder();
			sb.Append("INSERT INTO ManagerProcedureTeam (");
			sb.Append("team_id, lastname, firstname, middlename, inn, ");
			sb.Append("contract, doc_kind, doc_number, doc_date, starting_date, ");
			sb.Append("expiration_type, expiration_date, expiration_desc, accreditation, amount, ");
			sb.Append("regularity, founding_source, description, is_organization, manproc_id, ");
			sb.Append("category_id, contract_payment_date, is_create_cur_claim, queue, payment_day, ");
			sb.Append("payment_on_day_off, payment_info, notes, payment_type, payment_creditors_name, ");
			sb.Append("additional_contract, court_date, is_terminated, terminated_date, termination_agreement ");
			sb.Append(") ");
			sb.Append("SELECT ");
			// The column order of the SELECT must match the INSERT list one to one; the aliases do
			// not match columns by name.
			sb.Append("@new_team_id AS team_id, lastname, firstname, middlename, inn, ");
			sb.Append("contract, doc_kind, doc_number, doc_date, starting_date, ");
			sb.Append("expiration_type, expiration_date, expiration_desc, accreditation, amount, ");
			sb.Append("regularity, founding_source, description, is_organization, @new_manproc_id AS manproc_id, ");
			sb.Append("category_id, contract_payment_date, is_create_cur_claim, queue, payment_day, ");
			sb.Append("payment_on_day_off, payment_info, notes, payment_type, payment_creditors_name, ");
			sb.Append("additional_contract, court_date, is_terminated, terminated_date, termination_agreement ");
			sb.Append("FROM ManagerProcedureTeam ");
			// If oldId does not exist, nothing is inserted, yet the new id is still returned.
			sb.Append("WHERE team_id = @old_team_id");

			try
			{
				// создаём новый идентификатор привлечённого специалиста
				Guid newId = Guid.NewGuid();

				using (var c = conn.CreateCommand())
				{
					c.CommandText = sb.ToString();
					c.Transaction = tr;

					DBCommandsHelper.AddParameterWithValue(c, "@new_team_id", DbType.Guid, newId);
					DBCommandsHelper.AddParameterWithValue(c, "@new_manproc_id", DbType.Guid, newManProcId);

					DBCommandsHelper.AddParameterWithValue(c, "@old_team_id", DbType.Guid, oldId);

					c.ExecuteNonQuery();
				}

				return newId;
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при копировании привлечённых специалистов в другую процедуру.", e);
			}
		}
	}
}
