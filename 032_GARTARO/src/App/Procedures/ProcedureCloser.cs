/*
 * Closes a manager procedure and moves its document folder to match. It uses one caller-supplied
 * connection and three separate ReadCommitted transactions. The first transaction reads the
 * procedure row and, if it is still open, sets the closed flag and close date; it takes the
 * file-storage folder path just before and just after that update. After that commit the folder is
 * moved from the first path to the second. If the move fails, a new transaction sets the procedure
 * back to open and the move error propagates. Only when the files have moved does the last
 * transaction mark the debtor closed, provided none of its procedures is still open.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.Data.CS;
using GARTARO.Data.CS.FileStorage.BO;
using System.IO;


namespace App.Procedures
{
	/// <summary>
	/// Контроллер данных процедур.
	/// </summary>
	internal class ProcedureCloser
	{
		/// <summary>
		/// Caller-owned connection used for every command and transaction here; it has to be open
		/// before CloseProcedure begins a transaction on it.
		/// </summary>
		private IDbConnection connection;

		/// <summary>
		/// Инициализирует новый экземпляр класса <see cref="ProcedureCloser"/>.
		/// </summary>
		/// <param name="conn">Подключение к базе данных.</param>
		public ProcedureCloser(IDbConnection conn)
		{
			this.connection = conn;
		}

		/// <summary>
		/// Закрывает указанную процедуру.
		/// </summary>
		/// <param name="manprocId">Идентификатор.</param>
		public void CloseProcedure(Guid manprocId)
		{
			// Declared outside the try blocks so each catch can roll back; the same variable is
			// reused by all three transactions.
			IDbTransaction transaction = null;
			ProcedureState data = null;
			string oldFolder = string.Empty;
			string newFolder = string.Empty;

			try
			{
				transaction =
					this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

				data = this.GetUnproceduredData(manprocId, transaction);
				if (!data.IsClosed)
				{
					FileStorageBO fs = new FileStorageBO(this.connection);
					// The folder path is read before and after SetProcedureClosed inside the same
					// transaction, so the two paths reflect the row before and after the closed
					// flag changes; they become the source and target of the later move.
					oldFolder = fs.GetProcedureFolder(manprocId, transaction);

					bool val = true;
					this.SetProcedureClosed(manprocId, val, transaction);

					newFolder = fs.GetProcedureFolder(manprocId, transaction);
					data.IsClosed = true;
				}

				transaction.Commit();
				// Nulled right after commit so the catch never tries to roll back a transaction
				// that is already committed; the same pattern follows every Commit here.
				transaction = null;
			}
			catch (Exception ex)
			{
				if (transaction != null)
				{
					transaction.Rollback();
				}

				throw new DAOException(
					"Произошла ошибка при закрытии процедуры.", ex);
			}

			if (!data.IsClosed)
			{
				return;
			}

			// For a procedure that was already closed, both paths are still empty: GetParentPath
			// returns null, EnsureMoveFolder returns at once because an empty path does not exist,
			// and control goes on to the debtor check.
			try
			{
				// The parent of the target is created first so Directory.Move has an existing
				// directory to move into; a null parent, from a path with no inner separator,
				// skips this.
				string oldDocs = this.GetParentPath(newFolder);
				if (!string.IsNullOrEmpty(oldDocs) && !Directory.Exists(oldDocs))
				{
					Directory.CreateDirectory(oldDocs);
				}

				this.EnsureMoveFolder(oldFolder, newFolder);
			}
			catch (Exception ed)
			{
				// Compensation: the procedure is reopened in a new transaction, so the closed flag
				// is undone when its documents could not be moved.
				try
				{
					transaction =
						this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

					bool val = false;
					this.SetProcedureClosed(manprocId, val, transaction);

					transaction.Commit();
					transaction = null;
				}
				catch (Exception ex)
				{
					if (transaction != null)
					{
						transaction.Rollback();
					}

					StringBuilder sb = new StringBuilder();
					sb.Append(
						"Произошла ошибка при переносе файлов по процедуре и переоткрытии процедуры. ");
					sb.AppendFormat(
						"Ошибка при переносе файлов по процедуре, в архив: \"{0}\". ",
						ed.Message);
					sb.AppendFormat(
						"Ошибка при переоткрытии процедуры: \"{0}\". ",
						ex.Message);

					// Reached only when both the move and the reopen failed; the message carries
					// both errors, and the move error stays the inner exception.
					throw new Exception(sb.ToString(), ed);
				}

				throw ed;
			}

			try
			{
				transaction =
					this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

				// The debtor is closed only when CheckForCloseDebtor finds no procedure of it with
				// closed = false; the one just closed no longer counts.
				if (this.CheckForCloseDebtor(data.DebtorId, transaction))
				{
					this.CloseDebtor(data.DebtorId, transaction);
				}

				transaction.Commit();
				transaction = null;
			}
			catch (Exception ex)
			{
				if (transaction != null)
				{
					transaction.Rollback();
				}

				throw new DAOException(
					"Произошла ошибка при закрытии должника.", ex);
			}
		}

		#region Helpers

		/// <summary>
		/// Returns the parent directory of a path, keeping a UNC or drive prefix. Example:
		/// C:\Data\Archive\Proc1 gives prefix C:\ and remainder Data\Archive\Proc1, which is cut at
		/// its last backslash to Data\Archive, so the result is C:\Data\Archive.
		/// </summary>
		private string GetParentPath(string path)
		{
			string fullPrefix = null;
			string shotened = null;
			// The literal is two backslashes. It is searched anywhere in the path and is checked
			// before the drive form, so \\server\share\proc gives prefix \\ and result
			// \\server\share.
			int sdpos = path.IndexOf("\\\\");
			int firdpos = path.IndexOf(":\\");

			if (sdpos != -1)
			{
				fullPrefix = path.Substring(0, sdpos + 2);
			}
			else if (firdpos != -1)
			{
				fullPrefix = path.Substring(0, firdpos + 2);
			}

			if (fullPrefix != null)
			{
				shotened = path.Substring(
					fullPrefix.Length).Trim('\\');
			}
			else
			{
				shotened = path.Trim('\\');
			}

			// With no backslash left in the remainder the result is null, e.g. for C:\Proc, a bare
			// name or an empty path.
			int lpos = shotened.LastIndexOf('\\');
			if (lpos != -1 && lpos >= 1)
			{
				shotened = shotened.Substring(0, lpos);
			}
			else
			{
				shotened = null;
			}

			if (fullPrefix != null && shotened != null)
			{
				return fullPrefix + shotened;
			}
			else
			{
				return shotened;
			}
		}

		private void EnsureMoveFolder(string oldFolder, string newFolder)
		{
			if (!Directory.Exists(oldFolder))
			{
				return;
			}

			// An existing target is renamed aside to a free numbered name rather than overwritten,
			// since Directory.Move fails when the destination exists.
			if (Directory.Exists(newFolder))
			{
				string tmpFolderName = this.GetTmpDirectory(newFolder);

				try
				{
					Directory.Move(newFolder, tmpFolderName);
				}
				catch (Exception ex)
				{
					throw new ApplicationException(
						string.Format(
							"Произошла ошибка при переносе папки с документами из \"{0}\" в \"{1}\".",
							newFolder, tmpFolderName), ex);
				}
			}

			try
			{
				Directory.Move(oldFolder, newFolder);
			}
			catch (Exception ex)
			{
				throw new ApplicationException(
					string.Format(
						"Произошла ошибка при переносе папки с документами из \"{0}\" в \"{1}\".",
						oldFolder, newFolder), ex);
			}
		}

		/// <summary>
		/// Finds the first free sibling name by counting up from 1: if X (1) exists but X (2) does
		/// not, it returns X (2).
		/// </summary>
		private string GetTmpDirectory(string path)
		{
			int num = 1;
			while (Directory.Exists(
				string.Format("{0} ({1})", path, num)))
			{
				num++;
			}

			return string.Format("{0} ({1})", path, num);
		}

		#endregion

		#region SQL Helpers

		private void SetProcedureClosed(
			Guid manprocId, bool closed, IDbTransaction transaction)
		{
			StringBuilder commandText = new StringBuilder();
			commandText.Append("UPDATE ManagerProcedure SET closed = @closed, gartaro_procedure_close_date = @gartaro_procedure_close_date ");
			commandText.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				using (IDbCommand cmd = this.connection.CreateCommand())
				{
					cmd.CommandText = commandText.ToString();
					cmd.Transaction = transaction;

					Common.AddTypedParameter(
						cmd, "@closed", DbType.Boolean, closed);
					
					// Closing stamps the current local time as close date; reopening clears it to
					// NULL.
					if(closed)
						Common.AddTypedParameter(
						cmd, "@gartaro_procedure_close_date", DbType.DateTime, DateTime.Now);
					else
						Common.AddTypedParameter(
						cmd, "@gartaro_procedure_close_date", DbType.DateTime, DBNull.Value);
					
					Common.AddTypedParameter(
						cmd, "@manproc_id", DbType.Guid, manprocId);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException(
					"Произошла ошибка при закрытии процедуры.", ex);
			}
		}

		private void CloseDebtor(Guid debtorId, IDbTransaction transaction)
		{
			StringBuilder commandText = new StringBuilder();
			commandText.Append("UPDATE Deptor SET closed = @closed ");
			commandText.Append("WHERE deptor_id = @deptor_id");

			try
			{
				using (IDbCommand cmd = this.connection.CreateCommand())
				{
					cmd.CommandText = commandText.ToString();
					cmd.Transaction = transaction;

					Common.AddTypedParameter(
						cmd, "@closed", DbType.Boolean, true);
					Common.AddTypedParameter(
						cmd, "@deptor_id", DbType.Guid, debtorId);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException(
					"Произошла ошибка при закрытии должника.", ex);
			}
		}

		private bool CheckForCloseDebtor(Guid debtorId, IDbTransaction transaction)
		{
			StringBuilder commandText = new StringBuilder();
			
			// PostgreSQL returns COUNT as bigint, so it is cast to int there; the (int) unboxing
			// below needs an int.
			if (Common.IsNpgsqlConnection(this.connection))
			{
				commandText.Append("SELECT COUNT(*)::int ");
			}
			else
			{
				commandText.Append("SELECT COUNT(*) ");
			}
			
			commandText.Append("FROM ManagerProcedure ");
			commandText.Append("WHERE closed = @closed AND deptor_id = @deptor_id");

			try
			{
				using (IDbCommand cmd = this.connection.CreateCommand())
				{
					cmd.CommandText = commandText.ToString();
					cmd.Transaction = transaction;

					Common.AddTypedParameter(
						cmd, "@closed", DbType.Boolean, false);
					Common.AddTypedParameter(
						cmd, "@deptor_id", DbType.Guid, debtorId);

					object obj = cmd.ExecuteScalar();
					if (!Common.IsDBNull(obj))
					{
						// True only when the debtor has zero procedures with closed = false; a DB
						// null result also yields true.
						return (int)obj == 0;
					}
				}

				return true;
			}
			catch (Exception ex)
			{
				throw new DAOException(
					"Произошла ошибка при проверке следует ли закрыть должника.", ex);
			}
		}

		private ProcedureState GetUnproceduredData(Guid manprocId, IDbTransaction transaction)
		{
			StringBuilder commandText = new StringBuilder();
			commandText.Append("SELECT manproc_id, deptor_id, closed FROM ManagerProcedure ");
			commandText.Append("WHERE manproc_id = @manproc_id");

			try
			{
				using (IDbCommand command = this.connection.CreateCommand())
				{
					command.CommandText = commandText.ToString();
					command.Transaction = transaction;

					Common.AddTypedParameter(
						command, "@manproc_id", DbType.Guid, manprocId);

					using (IDataReader reader = command.ExecuteReader())
					{
						if (reader.Read())
						{
							return new ProcedureState
							{
								ManprocId = reader.GetGuid(0),
								DebtorId = reader.GetGuid(1),
								IsClosed = reader.GetBoolean(2)
							};
						}
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				throw new DAOException(
					"Произошла ошибка при получении сведений по процедуре.", ex);
			}
		}
		#endregion

		/// <summary>
		/// Сведения о состоянии процедуры.
		/// </summary>
		private class ProcedureState
		{
			/// <summary>
			/// Идентификатор процедуры.
			/// </summary>
			public Guid ManprocId { get; set; }

			/// <summary>
			/// Идентификатор должника.
			/// </summary>
			public Guid DebtorId { get; set; }

			/// <summary>
			/// Признак закрытой процедуры.
			/// </summary>
			public bool IsClosed { get; set; }
		}
	}
}
