using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
	/// <summary>
	/// Static helpers for creditor meetings (table Assembly) and their representatives when copying
	/// into a new procedure.
	/// </summary>
	internal class MeetingDAO
	{
		/// <summary>
		/// type=0 limits the query to creditor meetings; other meeting types in Assembly are not
		/// returned or copied.
		/// </summary>
		public const string SELECT_CREDITOR_MEETING_BY_MANPROCID_COMMAND_TEXT =
			"SELECT * FROM Assembly WHERE manproc_id=@manproc_id AND type=0";

		/// <summary>
		/// The meeting id is also stored on the procedure row itself, separately from the Assembly
		/// rows.
		/// </summary>
		public const string SELECT_MEETING_ID_FROM_MANAGER_PROCEDURE_BY_MANPROCID =
			"SELECT assembly_id FROM ManagerProcedure WHERE manproc_id=@manproc_id";

		public const string UPDATE_MEETING_ID_IN_MANAGER_PROCEDURE =
			"UPDATE ManagerProcedure SET assembly_id=@assembly_id WHERE manproc_id=@manproc_id";

		/// <summary>
		/// метод возвращает объект с данными о собрании из считываемой
		/// при помощи reader строки
		/// </summary>
		/// <param name="reader"> IDataReader со съёмом данных по собранию c полями (assembly_id, manproc_id, json) </param>
		/// <returns> объект с данными о собрании </returns>
		static CreditorMeetingInfo GetModelFromReader(IDataReader reader)
		{
			// Fills only the fields whose columns are present and not NULL; a NULL column leaves
			// the model's default, for example Guid.Empty for Id.
			var meetingInfo = new CreditorMeetingInfo();
			for (int i = 0; i < reader.FieldCount; i++)
			{
				if (reader.IsDBNull(i))
					continue;

				string colName = reader.GetName(i);

				// The query is SELECT *, so all Assembly columns arrive; columns other than these
				// three are ignored.
				switch (colName)
				{
					case "assembly_id":
						meetingInfo.Id = reader.GetGuid(i);
						break;
					case "manproc_id":
						meetingInfo.ManProcId = reader.GetGuid(i);
						break;
					case "json":
						meetingInfo.JsonData = reader.GetString(i);
						break;
				}
			}
			return meetingInfo;
		}

		/// <summary>
		/// метод возвращает коллекцию данных о собраниях кредиторов, относящихся к заданной процедуре
		/// </summary>
		/// <param name="manProcId"> id Процедуры менеджера (ManagerProcedure.manproc_id) </param>
		/// <param name="conn"> подключение к БД </param>
		/// <param name="tr"> транзакция </param>
		/// <returns> коллекция данных о собраниях кредиторов, относящихся к заданной процедуре </returns>
		public static IEnumerable<CreditorMeetingInfo> GetCreditorMeetingsByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
		{
			try
			{
				// The list is empty, not null, when the procedure has no creditor meetings.
				var ids = new List<CreditorMeetingInfo>();
				using (var c = conn.CreateCommand())
				{
					c.CommandText = SELECT_CREDITOR_MEETING_BY_MANPROCID_COMMAND_TEXT;
					if (tr != null)
					{
						c.Transaction = tr;
					}
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manProcId);
					// All rows are read and the reader is closed before returning, so the caller
					// can run further commands on the same connection.
					using (var reader = c.ExecuteReader())
					{
						while (reader.Read())
						{
							ids.Add(GetModelFromReader(reader));
						}
					}
				}
				return ids;
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при получении собраний кредиторов по процедуре.", e);
			}
		}

		/// <summary>
		/// метод копирует собрание, заданное по id, в новую процедуру менеджера (ManagerProcedure),
		/// заданную по её id
		/// </summary>
		/// <param name="oldMeetingId"> Id копируемого собрания (Assembly.assembly_id) </param>
		/// <param name="newInfo"> Объект с данными (Id, ManProcId и JsonData) о новом собрании </param>
		/// <param name="conn"> подключение к БД </param>
		/// <param name="tr"> транзакция </param>
		public static void CopyMeetingInAnotherProcedure(Guid oldMeetingId, CreditorMeetingInfo newInfo,
			IDbConnection conn, IDbTransaction tr)
		{
			// Copies the meeting row on the server; id, procedure and json come from newInfo, the
			// rest is taken unchanged from the old row.
			StringBuilder sb = new StringBuilder();
			sb.Append("INSERT INTO Assembly (");
			sb.Append("assembly_id, type, manproc_id, assembly_date, json, ");
			sb.Append("done, incomplete, msgInFedresursDate, msgInFedresursNumber, ");
			sb.Append("assembly_address, assembly_note, assembly_doc_begin, assembly_doc_end, assembly_reg_begin, assembly_reg_end, ");
			sb.Append("inspection_address, author, is_absentee, absent_params, initiators_info, show_in_manager_report) ");
			sb.Append("SELECT ");
			// The type is copied rather than fixed, so a copied creditor meeting stays type 0.
			sb.Append("@new_assembly_id AS assembly_id, type, @new_manproc_id AS manproc_id, assembly_date, @new_json AS json, ");
			sb.Append("done, incomplete, msgInFedresursDate, msgInFedresursNumber, ");
			sb.Append("assembly_address, assembly_note, assembly_doc_begin, assembly_doc_end, assembly_reg_begin, assembly_reg_end, ");
			sb.Append("inspection_address, author, is_absentee, absent_params, initiators_info, show_in_manager_report ");
			sb.Append("FROM Assembly ");
			// An unknown oldMeetingId inserts nothing and raises no error.
			sb.Append("WHERE assembly_id = @old_assembly_id");

			try
			{
				using (var c = conn.CreateCommand())
				{
					c.CommandText = sb.ToString();
					c.Transaction = tr;

					DBCommandsHelper.AddParameterWithValue(c, "@new_assembly_id", DbType.Guid, newInfo.Id);
					DBCommandsHelper.AddParameterWithValue(c, "@new_manproc_id", DbType.Guid, newInfo.ManProcId);
					DBCommandsHelper.AddParameterWithValue(c, "@new_json", DbType.String, newInfo.JsonData);

					DBCommandsHelper.AddParameterWithValue(c, "@old_assembly_id", DbType.Guid, oldMeetingId);

					c.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при копировании собрания в другую процедуру.", e);
			}
		}

		/// <summary>
		/// метод копирует представителя собрания, заданного по id, в новую процедуру менеджера
		/// (ManagerProcedure), заданную по её id
		/// </summary>
		/// <param name="oldReprId"> Id копируемого представителя собрания (AssemblyRepresentative.repr_id) </param>
		/// <param name="newReprId"> Id создаваемого представителя собрания </param>
		/// <param name="newManProcId"> Id ManagerProcedure копируемого представителя собрания </param>
		public static void CopyMeetingRepresentativeInAnotherProcedure(Guid oldReprId, Guid newReprId, Guid newManProcId,
			IDbConnection conn, IDbTransaction tr)
		{
			// The representative is copied with a caller-supplied id; creditor_contact_id and
			// debtor_id are kept, so they still point at the same contact and debtor.
			StringBuilder sb = new StringBuilder();
			sb.Append("INSERT INTO AssemblyRepresentative (");
			sb.Append("repr_id, manproc_id, name, document, status, ");
			sb.Append("custom_status, passport, party_name, is_default, address, ");
			sb.Append("creditor_contact_id, debtor_id) ");
			sb.Append("SELECT ");
			sb.Append("@new_repr_id AS repr_id, @new_manproc_id AS manproc_id, name, document, status, ");
			sb.Append("custom_status, passport, party_name, is_default, address, ");
			sb.Append("creditor_contact_id, debtor_id ");
			sb.Append("FROM AssemblyRepresentative ");
			sb.Append("WHERE repr_id = @old_repr_id");

			try
			{
				using (var c = conn.CreateCommand())
				{
					c.CommandText = sb.ToString();
					c.Transaction = tr;

					DBCommandsHelper.AddParameterWithValue(c, "@new_repr_id", DbType.Guid, newReprId);
					DBCommandsHelper.AddParameterWithValue(c, "@new_manproc_id", DbType.Guid, newManProcId);

					DBCommandsHelper.AddParameterWithValue(c, "@old_repr_id", DbType.Guid, oldReprId);

					c.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при копировании представителя собрания в другую процедуру.", e);
			}
		}

		/// <summary>
		/// метод возвращает id собрания (assembly_id) в процедуре менеджера в ManagerProcedure
		/// по id (manproc_id) процедуры менеджера
		/// </summary>
		/// <param name="manProcId"> id процедуры менеджера (ManagerProcedure.manproc_id) </param>
		/// <param name="conn"> подключение к БД </param>
		/// <param name="tr"> транзакция </param>
		/// <returns> id (assembly_id) в таблице ManagerProcedure </returns>
		public static Guid GetMeetingIdFromManagerProcedure(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
		{
			try
			{
				using (var c = conn.CreateCommand())
				{
					c.CommandText = SELECT_MEETING_ID_FROM_MANAGER_PROCEDURE_BY_MANPROCID;
					if (tr != null)
					{
						c.Transaction = tr;
					}
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manProcId);
					// ExecuteScalar gives null when no row matches and DBNull when assembly_id is
					// NULL; both end up as an empty string and Guid.Empty.
					string idStr = c.ExecuteScalar()?.ToString();
					if (!string.IsNullOrEmpty(idStr))
					{
						// The TryParse result is ignored: text that is not a Guid also returns
						// Guid.Empty, so callers cannot tell "no meeting" from "unparsable".
						Guid.TryParse(idStr, out Guid id);
						return id;
					}
				}
				return Guid.Empty;
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при получении идентификатора собрания в процедуре.", e);
			}
		}

		/// <summary>
		/// метод обновляет id собрания в таблице ManagerProcedure у записи процедуры менеджера,
		/// заданной по id, установив ей новый id собрания
		/// </summary>
		/// <param name="meetingId"> новый id собрания (assembly_id) </param>
		/// <param name="manProcId"> id (manproc_id) процедуры менеджера </param>
		/// <param name="conn"> подключение к БД </param>
		/// <param name="tr"> транзакция </param>
		public static void UpdateMeetingIdInManagerProcedure(Guid meetingId, Guid manProcId, IDbConnection conn, IDbTransaction tr)
		{
			try
			{
				using (var c = conn.CreateCommand())
				{
					// Overwrites the meeting link of the given procedure; an unknown manProcId
					// updates nothing silently.
					c.CommandText = UPDATE_MEETING_ID_IN_MANAGER_PROCEDURE;
					c.Transaction = tr;
					DBCommandsHelper.AddParameterWithValue(c, "@assembly_id", DbType.Guid, meetingId);
					DBCommandsHelper.AddParameterWithValue(c, "@manproc_id", DbType.Guid, manProcId);
					c.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				throw new ApplicationException("Произошла ошибка при обновлении идентификатора собрания в процедуре.", e);
			}
		}
	}
}
