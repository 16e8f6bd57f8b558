/*
 * Deletes one procedure and its dependent data in a single ReadCommitted transaction on a
 * caller-supplied connection. On OleDb connections it first nulls the root_id, next_id and prev_id
 * links of the procedure's CreditorClaimHistory, CreditorClaimPawn and CreditorClaim rows, and
 * those links plus building_id of its CreditorRegistry rows. Each of these steps collects the
 * affected ids with one query, then issues one UPDATE per id. It then deletes the procedure's
 * acap_statement rows, reads the debtor id and deletes the procedure row, then deletes the debtor
 * when no other procedure refers to it. Any failure rolls everything back and is rethrown with the
 * procedure id in the message.
 */
using System;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS;

namespace BankStatementImport
{
	/// <summary>
	/// Контроллер данных процедур.
	/// </summary>
	internal class DatabaseOptimizer
	{
		/// <summary>
		/// Caller-owned connection; it must be open, since OptimizeProcedureData begins its
		/// transaction on it and every command is created from it.
		/// </summary>
		private IDbConnection connection;

		/// <summary>
		/// Инициализирует новый экземпляр класса <see cref="DatabaseOptimizer"/>.
		/// </summary>
		/// <param name="conn">Подключение к базе данных.</param>
		public DatabaseOptimizer(IDbConnection conn)
		{
			this.connection = conn;
		}

		/// <summary>
		/// Удаляет указанную процедуру в ходе оптимизации базы данных.
		/// </summary>
		/// <param name="manprocId">Идентификатор.</param>
		public void OptimizeProcedureData(Guid manprocId)
		{
			IDbTransaction transaction = null;

			try
			{
				// One transaction covers every step, so a failure anywhere leaves the procedure,
				// its links and its debtor as they were.
				transaction =
					this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

				// Link columns are reset only for OleDb connections; with other providers these
				// four calls are skipped and deletion starts with the statements.
				if (Common.IsOleDbConnection(this.connection))
				{
					// Order: history rows and pledge rows first, then claims, then registry rows,
					// each reached from the procedure through CreditorClaim and CreditorRegistry.
					this.ClearClaims(manprocId, transaction);
					this.ClearCommitments(manprocId, transaction);
					this.ClearMeetings(manprocId, transaction);
					this.ClearRegistry(manprocId, transaction);
				}

				this.ClearStatements(manprocId, transaction);
				// The debtor id must be read before the procedure row is deleted, because
				// afterwards the row holding deptor_id is gone.
				Guid? debtorId = this.GetDebtorId(manprocId, transaction);
				this.ClearManagerProcedure(manprocId, transaction);
				if (debtorId.HasValue)
				{
					// Queried after the delete, so the list holds only other procedures of the
					// same debtor; an empty list means none is left and the debtor row is deleted.
					// A procedure without a debtor id skips this check.
					List<Guid> otherManprocIds =
						this.GetManagerProcedureByDebtorId(debtorId.Value, transaction);
					if (!otherManprocIds.Any())
					{
						this.ClearDebtor(debtorId.Value, transaction);
					}
				}

				transaction.Commit();
			}
			catch (Exception ex)
			{
				transaction.Rollback();
				// The wrapping message adds the procedure id; the original error is the inner
				// exception.
				throw new ApplicationException(
					string.Format(
						"Ошибка при удалении процедуры в ходе оптимизации БД {0}.", manprocId), ex);
			}
		}

		/// <summary>
		/// Очищает связи в погашениях для указанной процедуры.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearClaims(Guid manprocId, IDbTransaction transaction = null)
		{
			// The ids are fully read into a list and its reader is closed before any UPDATE runs
			// on the same connection.
			IEnumerable<Guid> claimIds = this.GetClaimIds(manprocId, transaction);
			this.ClearClaims(claimIds, transaction);
		}

		/// <summary>
		/// Очищает связи в залоговых обязательствах для указанной процедуры.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearCommitments(Guid manprocId, IDbTransaction transaction = null)
		{
			// Pledge links are collected for the procedure and then cleared one row at a time, in
			// the same way as ClearClaims.
			IEnumerable<Guid> commitmentIds = this.GetCommitmentIds(manprocId, transaction);
			this.ClearCommitments(commitmentIds, transaction);
		}

		/// <summary>
		/// Очищает связи в реестровых требованиях для указанной процедуры.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearMeetings(Guid manprocId, IDbTransaction transaction = null)
		{
			IEnumerable<Guid> metingIds = this.GetMeetingIds(manprocId, transaction);
			this.ClearMeetings(metingIds, transaction);
		}

		/// <summary>
		/// Очищает связи для кредиторов указанной процедуры.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearRegistry(Guid manprocId, IDbTransaction transaction = null)
		{
			// Registry links are cleared last among the link steps, after the claim rows that join
			// to them.
			IEnumerable<Guid> registryIds = this.GetRegistryIds(manprocId, transaction);
			this.ClearRegistry(registryIds, transaction);
		}

		#region Common SQL

		/// <summary>
		/// Thin wrappers over Common.AddTypedParameter and connection.CreateCommand; every command
		/// gets the given transaction, which is null when the optional argument is omitted.
		/// </summary>
		private void AddParameter(IDbCommand command, string name, DbType type, object value)
		{
			Common.AddTypedParameter(command, name, type, value);
		}

		private IDbCommand CreateCommand(StringBuilder command, IDbTransaction transaction = null)
		{
			return this.CreateCommand(command.ToString(), transaction);
		}

		/// <summary>
		/// The caller owns and disposes the returned command; each caller here wraps it in using.
		/// </summary>
		private IDbCommand CreateCommand(string commandText, IDbTransaction transaction = null)
		{
			IDbCommand cmd = this.connection.CreateCommand();
			cmd.CommandText = commandText;
			cmd.Transaction = transaction;
			return cmd;
		}
		#endregion CommonSQL

		#region Helpers

		/// <summary>
		/// Очищает связи в погашениях.
		/// </summary>
		/// <param name="claimIds">Коллекция идентификаторов погашений.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearClaims(IEnumerable<Guid> claimIds, IDbTransaction transaction = null)
		{
			try
			{
				// Each id is updated by its own command via ClearEntry; an empty collection issues
				// no SQL. The first failure stops the loop, and rollback is left to the caller's
				// transaction.
				foreach (Guid id in claimIds)
				{
					this.ClearEntry("CreditorClaimHistory", "hist_id", id, transaction);
				}
			}
			catch (Exception ex)
			{
				// The wrapper names which link step failed; OptimizeProcedureData then adds the
				// procedure id.
				throw new ApplicationException(
					"Произошла ошибка при сбросе связей в погашениях.", ex);
			}
		}

		/// <summary>
		/// Очищает связи в залоговых обязательствах.
		/// </summary>
		/// <param name="commitmentIds">Коллекция идентификаторов залоговых обязательств.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearCommitments(IEnumerable<Guid> commitmentIds, IDbTransaction transaction = null)
		{
			try
			{
				foreach (Guid id in commitmentIds)
				{
					this.ClearEntry("CreditorClaimPawn", "pawn_id", id, transaction);
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при сбросе связей в залоговых обязательствах.", ex);
			}
		}

		/// <summary>
		/// Returns pawn_id values of CreditorClaimPawn rows of the procedure that still carry a
		/// link.
		/// </summary>
		private IEnumerable<Guid> GetCommitmentIds(Guid manprocId, IDbTransaction transaction = null)
		{
			StringBuilder commandText = new StringBuilder();
			// Pledge rows reach a procedure only through CreditorClaim.registry_id and
			// CreditorRegistry.manproc_id; the parenthesised first join is the nested form Access
			// SQL needs for more than one join.
			commandText.Append("SELECT CCP.pawn_id FROM (CreditorClaimPawn CCP ");
			commandText.Append("INNER JOIN CreditorClaim CC ON CC.claim_id = CCP.claim_id) ");
			commandText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
			// Only rows with at least one non-null link column are returned, so rows with nothing
			// to reset produce no UPDATE.
			commandText.Append("WHERE CR.manproc_id = @manproc_id AND (CCP.root_id IS NOT NULL OR CCP.next_id IS NOT NULL OR CCP.prev_id IS NOT NULL)");

			try
			{
				List<Guid> result = new List<Guid>();
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

					using (IDataReader reader = cmd.ExecuteReader())
					{
						// Ids are accumulated while the reader is open and the list is returned
						// after the reader and command are disposed.
						while (reader.Read())
						{
							Guid id = reader.GetGuid(0);
							result.Add(id);
						}
					}
				}

				return result;
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					string.Format(
						"Произошла ошибка при получении идентификаторов залоговых обязательств по процедуре {0}.",
						manprocId),
					ex);
			}
		}

		/// <summary>
		/// Возвращает идентификаторы погашений.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		/// <returns>Коллекция идентификаторов погашений.</returns>
		private IEnumerable<Guid> GetClaimIds(Guid manprocId, IDbTransaction transaction = null)
		{
			StringBuilder commandText = new StringBuilder();
			// Same shape as GetCommitmentIds, but over CreditorClaimHistory and keyed by hist_id.
			commandText.Append("SELECT CCH.hist_id FROM (CreditorClaimHistory CCH ");
			commandText.Append("INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id) ");
			commandText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
			commandText.Append("WHERE CR.manproc_id = @manproc_id AND (CCH.root_id IS NOT NULL OR CCH.next_id IS NOT NULL OR CCH.prev_id IS NOT NULL)");

			try
			{
				List<Guid> result = new List<Guid>();
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

					using (IDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							Guid id = reader.GetGuid(0);
							result.Add(id);
						}
					}
				}

				return result;
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					string.Format(
						"Произошла ошибка при получении идентификаторов погашений по процедуре {0}.",
						manprocId),
					ex);
			}
		}

		private IEnumerable<Guid> GetMeetingIds(Guid manprocId, IDbTransaction transaction = null)
		{
			StringBuilder commandText = new StringBuilder();
			// Claims belong to the procedure through their registry row; again only claims with a
			// set link are returned.
			commandText.Append("SELECT CC.claim_id FROM CreditorClaim CC ");
			commandText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
			commandText.Append("WHERE CR.manproc_id = @manproc_id AND (CC.root_id IS NOT NULL OR CC.next_id IS NOT NULL OR CC.prev_id IS NOT NULL)");

			try
			{
				List<Guid> result = new List<Guid>();
				using (IDbCommand command = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(command, "@manproc_id", DbType.Guid, manprocId);

					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							Guid id = reader.GetGuid(0);
							result.Add(id);
						}
					}
				}

				return result;
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					string.Format(
						"Произошла ошибка при получении идентификаторов требований по процедуре {0}.",
						manprocId),
					ex);
			}
		}

		/// <summary>
		/// Очищает связи в реестровых требованиях.
		/// </summary>
		/// <param name="meetingIds">Коллекция идентификаторов требований.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearMeetings(IEnumerable<Guid> meetingIds, IDbTransaction transaction = null)
		{
			try
			{
				foreach (Guid id in meetingIds)
				{
					this.ClearEntry("CreditorClaim", "claim_id", id, transaction);
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при сбросе связей в требованиях.", ex);
			}
		}

		/// <summary>
		/// Возвращает идентификаторы кредиторов.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		/// <returns>Коллекция идентификаторов кредиторов.</returns>
		private IEnumerable<Guid> GetRegistryIds(Guid manprocId, IDbTransaction transaction = null)
		{
			// Returns registry_id values of the procedure's CreditorRegistry rows that carry any
			// link or a building_id.
			StringBuilder commandText = new StringBuilder();
			commandText.Append("SELECT registry_id FROM CreditorRegistry ");
			// Unlike the claim tables, registry rows also count as linked when building_id is set,
			// which matches ClearRegistry nulling that column too.
			commandText.Append("WHERE manproc_id = @manproc_id AND (root_id IS NOT NULL OR next_id IS NOT NULL OR prev_id IS NOT NULL OR building_id IS NOT NULL)");

			try
			{
				List<Guid> result = new List<Guid>();
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

					using (IDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							result.Add(reader.GetGuid(0));
						}
					}
				}

				return result;
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					string.Format(
						"Произошла ошибка при получении кредиторов по процедуре {0}.",
						manprocId),
					ex);
			}
		}

		/// <summary>
		/// Очищает связи кредиторов.
		/// </summary>
		/// <param name="registryIds">Коллекция идентификаторов кредиторов.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearRegistry(IEnumerable<Guid> registryIds, IDbTransaction transaction = null)
		{
			StringBuilder commandText = new StringBuilder();
			commandText.Append("UPDATE CreditorRegistry SET ");
			commandText.Append("root_id = NULL, ");
			commandText.Append("next_id = NULL, ");
			commandText.Append("prev_id = NULL, ");
			commandText.Append("building_id = NULL ");
			// The text is built once and reused, with a new command per id; this AppendFormat has
			// no placeholders, so it acts as Append.
			commandText.AppendFormat("WHERE registry_id = @id");

			try
			{
				foreach (Guid id in registryIds)
				{
					using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
					{
						this.AddParameter(cmd, "@id", DbType.Guid, id);
						cmd.ExecuteNonQuery();
					}
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при сбросе связей в кредиторах.", ex);
			}
		}

		/// <summary>
		/// Сбрасывает связи в записи таблицы.
		/// </summary>
		/// <param name="tableName">Имя таблицы.</param>
		/// <param name="keyColumn">Имя ключевого столбца.</param>
		/// <param name="id">Идентификатор необходимого элемента.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearEntry(string tableName, string keyColumn, Guid id, IDbTransaction transaction = null)
		{
			StringBuilder commandText = new StringBuilder();
			// Table and key column names go directly into the SQL text, and in this class they are
			// only fixed literals; the id goes in as a parameter. Example:
			// ClearEntry("CreditorClaimPawn", "pawn_id", id) runs UPDATE CreditorClaimPawn SET
			// root_id = NULL, next_id = NULL, prev_id = NULL WHERE pawn_id = @id.
			commandText.AppendFormat("UPDATE {0} SET ", tableName);
			commandText.Append("root_id = NULL, ");
			commandText.Append("next_id = NULL, ");
			commandText.Append("prev_id = NULL ");
			commandText.AppendFormat("WHERE {0} = @id", keyColumn);

			// No catch here: errors surface through the wrapping ClearClaims, ClearCommitments or
			// ClearMeetings.
			using (IDbCommand cmd = this.CreateCommand(commandText.ToString(), transaction))
			{
				this.AddParameter(cmd, "@id", DbType.Guid, id);
				cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Возвращает идентификатор должника.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">транзакция.</param>
		/// <returns>Идентификатор должника.</returns>
		private Guid? GetDebtorId(Guid manprocId, IDbTransaction transaction = null)
		{
			string commandText =
				"SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @manproc_id";

			try
			{
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

					// ExecuteScalar yields deptor_id of the matched row; when Common.IsDBNull
					// reports no value, for example a null deptor_id, the method returns null and
					// the debtor cleanup is skipped.
					object obj = cmd.ExecuteScalar();
					if (!Common.IsDBNull(obj))
					{
						return (Guid)obj;
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла получении идентификатора должника по процедуре.", ex);
			}
		}

		/// <summary>
		/// Возвращает идентификаторы процедур по должнику.
		/// </summary>
		/// <param name="debtorId">Идентификатор должника.</param>
		/// <param name="transaction">Транзакция.</param>
		/// <returns>Коллекция идентификаторов процедур.</returns>
		private List<Guid> GetManagerProcedureByDebtorId(Guid debtorId, IDbTransaction transaction = null)
		{
			// Returns every procedure id that still references the debtor; OptimizeProcedureData
			// deletes the debtor only when this list is empty.
			StringBuilder commandText = new StringBuilder();
			commandText.Append("SELECT manproc_id FROM ManagerProcedure ");
			commandText.Append("WHERE deptor_id = @deptor_id");

			try
			{
				List<Guid> result = new List<Guid>();
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@deptor_id", DbType.Guid, debtorId);

					using (IDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							result.Add(reader.GetGuid(0));
						}
					}
				}

				return result;
			}
			catch (Exception ex)
			{
				throw new ApplicationException("Произошла получении идентификаторов процедуры по должнику.", ex);
			}
		}

		/// <summary>
		/// Удаляет сведения по должнику.
		/// </summary>
		/// <param name="debtorId">Идентификатор должника.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearDebtor(Guid debtorId, IDbTransaction transaction = null)
		{
			// Runs only after the debtor's last procedure has been deleted in the same
			// transaction.
			string commandText = "DELETE FROM Deptor WHERE deptor_id = @deptor_id";

			try
			{
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@deptor_id", DbType.Guid, debtorId);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при удалении должника.", ex);
			}
		}

		/// <summary>
		/// Удаляет заявления кредиторов по процедуре.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearStatements(Guid manprocId, IDbTransaction transaction = null)
		{
			// Rows referencing the procedure by manproc_id are removed before the procedure row
			// itself.
			string commandText = "DELETE FROM acap_statement WHERE manproc_id = @manproc_id";

			try
			{
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при удалении заявлений кредитора по процедуре в ходе оптимизации базы данных.", ex);
			}
		}

		/// <summary>
		/// Удаляет процедуру.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		private void ClearManagerProcedure(Guid manprocId, IDbTransaction transaction = null)
		{
			// Called after the statements are deleted and after the debtor id has been read.
			string commandText = "DELETE FROM ManagerProcedure WHERE manproc_id = @manproc_id";

			try
			{
				using (IDbCommand cmd = this.CreateCommand(commandText, transaction))
				{
					this.AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					"Произошла ошибка при удалении процедуры.", ex);
			}
		}
		#endregion
	}
}
