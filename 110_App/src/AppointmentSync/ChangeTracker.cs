/*
 * Wraps the current user for access checks and manages the creator column of data rows. Instance
 * returns null until Initialize has been called. Access decisions branch on the user's AccessLevel
 * and, for level 2, on whether LinkRepository finds a link between the user and the object. The
 * creator helpers read and write one column, falling back to a lazily loaded default user.
 * UpdateCreatorTables runs a per-table command over the creator tables inside one transaction.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace AppointmentSync
{
	[ComVisible(true)]
	public class ChangeTracker
	{
		public const string DeleteUserNotPossibleMessage = "Удаление данного пользователя невозможно, т.к. имеются объекты, созданные данным пользователем";

		public const string ChangeCreatorConfirmMessage = "Вы уверены, что для всех объектов, созданных данным пользователем, необходимо изменить создателя?";

		public const string NoRightsToChangeMessage = "Недостаточно прав для изменения объекта. Обратитесь к администраторам системы.";

		public const string NoRightsToSaveFileMessage = "Недостаточно прав для сохранения документа в файловом хранилище. Обратитесь к администраторам системы.";

		private GARTARO.Domain.User user;

		public static string ResourceText1 = StringTable.te();

		public static string ResourceText2 = StringTable.tF();

		public static string ResourceText3 = StringTable.tf();

		public static string ResourceText4 = StringTable.tG();

		/// <summary>
		/// Lists the same sixteen table names that UpdateCreatorTables processes, although that
		/// method visits them in its own order.
		/// </summary>
		public static string[] CreatorTables = new string[]
		{
			StringTable.tg(),
			StringTable.tH(),
			StringTable.th(),
			StringTable.tI(),
			StringTable.ti(),
			StringTable.tJ(),
			StringTable.tj(),
			StringTable.tK(),
			StringTable.tk(),
			StringTable.tL(),
			StringTable.tl(),
			StringTable.tM(),
			StringTable.tm(),
			StringTable.tN(),
			StringTable.tn(),
			StringTable.tO()
		};

		private static ChangeTracker instance = null;

		/// <summary>
		/// Cache behind DefaultUserId. Guid.Empty means it has not been loaded or no matching row
		/// was found.
		/// </summary>
		public static Guid CachedDefaultUserId = Guid.Empty;

		public static ChangeTracker Instance
		{
			get
			{
				return instance;
			}
		}

		public static Guid DefaultUserId
		{
			get
			{
				Guid result;
				// When the feature is off, the cached value is returned with no query, so it stays
				// Guid.Empty unless something else sets this public field. A non-empty cache also
				// skips the query.
				if (!FeatureFlags.IsFeatureEnabled || !(CachedDefaultUserId == Guid.Empty))
				{
					result = CachedDefaultUserId;
				}
				else
				{
					var table = RecordCommands.LoadAllAndResolve().A;
					string filter = StringTable.to();
					short flag = 1;
					DataRow[] rows = table.Select(string.Format(filter, (object)flag.ToString()));
					// If no row matches, the cache stays empty and the next read runs the query
					// again.
					if (rows.Length > 0)
					{
						CachedDefaultUserId = ((QueryResult.exh)(object)rows[0]).A;
					}
					result = CachedDefaultUserId;
				}
				return result;
			}
		}

		public ChangeTracker(GARTARO.Domain.User user)
		{
			this.user = null;
			this.user = user;
		}

		public Guid UserId
		{
			get
			{
				return this.user.Id;
			}
		}

		public GARTARO.Domain.User User
		{
			get
			{
				return this.user;
			}
		}

		public static void Initialize(GARTARO.Domain.User user)
		{
			instance = new ChangeTracker(user);
		}

		public bool IsAdministrator()
		{
			bool result;
			// Only level 3 counts as administrator. Levels 1 and 2 and any other value, including
			// 4 and 5, return false.
			if (this.user.AccessLevel == 1 || this.user.AccessLevel == 2)
			{
				result = false;
			}
			else if (this.user.AccessLevel == 3)
			{
				result = true;
			}
			else
			{
				result = false;
			}
			return result;
		}

		public bool CanAccess(Guid objectId)
		{
			bool result;
			if (this.user.AccessLevel == 1)
			{
				result = false;
			}
			else if (this.user.AccessLevel == 3)
			{
				result = true;
			}
			else if (this.user.AccessLevel == 2 && !LinkRepository.LinkExists(this.user.Id, objectId))
			{
				result = true;
			}
			else
			{
				result = false;
			}
			return result;
		}

		public static Guid GetCreatorId(DataRow row)
		{
			Guid result;
			// A DBNull creator falls back to DefaultUserId, which can itself be Guid.Empty. A
			// plain null yields default(Guid).
			if (row[StringTable.tP()] is DBNull)
			{
				result = DefaultUserId;
			}
			else
			{
				object value = row[StringTable.tP()];
				result = value == null ? default(Guid) : (Guid)value;
			}
			return result;
		}

		public static void SetCreator(DataRow row, Guid creatorId, bool useReplacement, Guid replacementId)
		{
			// With the feature off the row is left untouched. Otherwise the chosen id is stored as
			// text, and replacementId wins whenever useReplacement is true.
			if (FeatureFlags.IsFeatureEnabled)
			{
				Guid id = Guid.Empty;
				if (useReplacement)
				{
					id = replacementId;
				}
				else
				{
					id = creatorId;
				}
				RecordHelper.SetRowValue(row, StringTable.tP(), CommonHelpers.GuidToText(id), RecordHelper.h.e);
			}
		}

		public static void SetCreator(DataRow row, QueryResult.exh creator, bool useReplacement, QueryResult.exh replacement)
		{
			SetCreator(row, creator.A, useReplacement, replacement.A);
		}

		public static void SetCreator(DataRow row, GARTARO.Domain.User creator, bool useReplacement, GARTARO.Domain.User replacement)
		{
			// Both Id values are read before delegating, even when useReplacement is false.
			SetCreator(row, creator.Id, useReplacement, replacement.Id);
		}

		public bool CanAccess(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			if (!FeatureFlags.IsFeatureEnabled)
			{
				return false;
			}
			// The link lookup runs for every access level, though only level 2 uses its result.
			bool notLinked = !LinkRepository.LinkExists(this.user.Id, row.IdentifierValue4);
			switch (this.user.AccessLevel)
			{
				case 1:
					return false;
				case 2:
					return notLinked;
				case 3:
				case 4:
				case 5:
					return true;
				default:
					return false;
			}
		}

		public static void UpdateCreatorTables()
		{
			ManagerAdapter2 adapter = null;
			try
			{
				adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
				// All table commands and the final command share this ReadCommitted transaction,
				// so they commit together or roll back together.
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				ExecuteForTable(StringTable.th(), adapter.Transaction);
				ExecuteForTable(StringTable.tg(), adapter.Transaction);
				ExecuteForTable(StringTable.tH(), adapter.Transaction);
				ExecuteForTable(StringTable.tN(), adapter.Transaction);
				ExecuteForTable(StringTable.tn(), adapter.Transaction);
				ExecuteForTable(StringTable.tI(), adapter.Transaction);
				ExecuteForTable(StringTable.ti(), adapter.Transaction);
				ExecuteForTable(StringTable.tJ(), adapter.Transaction);
				ExecuteForTable(StringTable.tj(), adapter.Transaction);
				ExecuteForTable(StringTable.tK(), adapter.Transaction);
				ExecuteForTable(StringTable.tk(), adapter.Transaction);
				ExecuteForTable(StringTable.tL(), adapter.Transaction);
				ExecuteForTable(StringTable.tl(), adapter.Transaction);
				ExecuteForTable(StringTable.tM(), adapter.Transaction);
				ExecuteForTable(StringTable.tm(), adapter.Transaction);
				ExecuteForTable(StringTable.tO(), adapter.Transaction);
				// The command is created on the shared connection, so it must be bound to the
				// adapter's transaction to run inside it.
				IDbCommand command = DbConnectionManager.Connection.CreateCommand();
				command.CommandText = StringTable.tp();
				command.Transaction = adapter.Transaction;
				command.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				// If the failure came before BeginTransaction succeeded, there is nothing to roll
				// back. The original exception is kept as the inner exception of the rethrown one.
				if (adapter != null && adapter.Transaction != null)
				{
					adapter.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.tQ(), ex);
			}
		}

		private static void ExecuteForTable(string tableName, IDbTransaction transaction)
		{
			IDbCommand command = DbConnectionManager.Connection.CreateCommand();
			// Fills the table name into the resource template's first placeholder. The command
			// runs without committing, leaving commit or rollback to the caller.
			command.CommandText = string.Format(StringTable.tq(), (object)tableName);
			command.Transaction = transaction;
			command.ExecuteNonQuery();
		}
	}
}
