/*
 * Holds an in-memory list of procedure deposit rows, loaded once from the repository for the
 * managerId given at construction, plus a lookup by ManProcId. GetDeposits loads the list on first
 * use, then filters and pages it. UpdateDepositInfo and MarkAsReceived change rows in place, and
 * Reset reloads everything. All state is guarded by syncRoot. The nested lock inside LoadDeposits
 * works because C# locks are reentrant on the same thread.
 */
using GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model;
using App.Contacts;
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace App.Procedures
{
	/// <summary>
	/// Класс-оптимизатор, хранит в себе все ProcedureDepositInfoModel
	/// </summary>
	class ProcedureDepositCache
	{
		private readonly object syncRoot = new object();

		private IDbConnection connection;

		private CompletedProcedureDepositRepository repository;

		/// <summary>
		/// Replaced as a whole on load and never modified, so a reference taken under the lock
		/// stays a stable snapshot.
		/// </summary>
		private List<ProcedureDepositInfoModel> deposits;

		/// <summary>
		/// Points at the same objects as deposits, so changes made through it show up in later
		/// GetDeposits results.
		/// </summary>
		private Dictionary<Guid, ProcedureDepositInfoModel> depositsById;

		private Guid? managerId;

		/// <summary>
		/// Конструктор класса-оптимизатора
		/// </summary>
		/// <param name="conn">соединение</param>
		/// <param name="managerId">id управляющего</param>
		public ProcedureDepositCache(IDbConnection conn, Guid? managerId)
		{
			connection = conn;
			repository = new CompletedProcedureDepositRepository(conn);
			this.managerId = managerId;
		}

		/// <summary>
		/// Метод, возвращающий список
		/// </summary>
		/// <param name="query">запрос по поиску процедур</param>
		/// <returns>список ProcedureDepositInfoModel</returns>
		public ProceduresDepositsBatch GetDeposits(ProceduresDepositQuery query)
		{
			ProceduresDepositsBatch proceduresDepositsBatch = new ProceduresDepositsBatch
			{
				ProcedureList = new List<ProcedureDepositInfoModel>(),
				TotalCount = 0,
				Offset = 0
			};

			List<ProcedureDepositInfoModel> currentDeposits;
			lock (syncRoot)
			{
				if (deposits == null)
				{
					this.LoadDeposits();
				}
				// The snapshot lets the filtering and paging below run outside the lock.
				currentDeposits = deposits;
			}

			// The caller's query object is changed here. A Count of 0 returns an empty page but
			// still reports TotalCount.
			if (query.Offset < 0)
			{
				query.Offset = 0;
			}

			if (query.Count < 0)
			{
				query.Count = 0;
			}

			IEnumerable<ProcedureDepositInfoModel> enumerable = null;
			if (!string.IsNullOrEmpty(query.ProcedureNameFilter))
			{
				// Matches a case-insensitive substring anywhere in ProcedureName.
				enumerable = from deposit in currentDeposits
							 where deposit.ProcedureName.IndexOf(query.ProcedureNameFilter, StringComparison.OrdinalIgnoreCase) != -1
							 select deposit;
			}
			else
			{
				enumerable = currentDeposits;
			}

			// Unless the flag is set, rows already marked received are hidden.
			if (!query.ShowIsReceivedAlsoFilter)
			{
				enumerable = enumerable.Where((ProcedureDepositInfoModel deposit) => !deposit.IsReceived);
			}

			proceduresDepositsBatch.TotalCount = enumerable.Count();
			proceduresDepositsBatch.ProcedureList = enumerable.Skip(query.Offset).Take(query.Count).ToList();
			// With 25 matches, Offset 20 and Count 10, the page has 5 rows and Offset stays 20.
			// With no matches, Offset is reported as 0.
			proceduresDepositsBatch.Offset = ((enumerable.Any()) ? query.Offset : 0);
			return proceduresDepositsBatch;
		}

		private void LoadDeposits()
		{
			lock (syncRoot)
			{
				deposits = repository.GetProcedureDeposits(managerId, null);
				depositsById = new Dictionary<Guid, ProcedureDepositInfoModel>();
				foreach (ProcedureDepositInfoModel item in deposits)
				{
					// If several rows share a ManProcId, only the first is indexed, so updates by
					// id touch only that row.
					if (!depositsById.ContainsKey(item.ManProcId))
					{
						depositsById.Add(item.ManProcId, item);
					}
				}
			}
		}

		/// <summary>
		/// Метод, получающий из базы по Id ManagerProcedure.InfoAboutDeposit
		/// </summary>
		/// <param name="id">id</param>
		/// <returns>ManagerProcedure.InfoAboutDeposit</returns>
		public InfoAboutDeposit GetDepositInfo(Guid id)
		{
			InfoAboutDeposit result = null;
			lock (syncRoot)
			{
				// Reads straight from the database with no transaction. It does not consult or
				// change the cache.
				result = repository.GetDepositInfo(id, null);
			}
			return result;
		}

		/// <summary>
		/// Метод, изменяющий значение списка
		/// </summary>
		/// <param name="id">id процедуры</param>
		/// <param name="info">сведения о деньгах на депозите</param>
		public void UpdateDepositInfo(Guid id, InfoAboutDeposit info)
		{
			// This changes only the in-memory row, not the database; before the first load it
			// does nothing.
			lock (syncRoot)
			{
				if (depositsById != null && depositsById.ContainsKey(id))
				{
					ProcedureDepositInfoModel value = null;
					depositsById.TryGetValue(id, out value);
					if (value != null)
					{
						value.SumOnDeposit = info.TransferredToDeposit;
						value.IsReceived = info.IsReceived;
					}
				}
			}
		}

		/// <summary>
		/// Множественный патч баззы и списка
		/// </summary>
		/// <param name="ids">список проедур на которые нужно поставить все деньги</param>
		public void MarkAsReceived(IEnumerable<Guid> ids)
		{
			if (ids == null || !ids.Any()) return;
			lock (syncRoot)
			{
				IDbTransaction dbTransaction = null;
				try
				{
					dbTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
					foreach (Guid item in ids)
					{
						InfoAboutDeposit infoAboutDeposit = repository.GetDepositInfo(item, dbTransaction);
						// Skips a row only when it is already flagged received and its received
						// sum covers the transferred amount.
						if (infoAboutDeposit.ReceivedSum >= infoAboutDeposit.TransferredToDeposit && infoAboutDeposit.IsReceived) continue;
						infoAboutDeposit.IsReceived = true;
						infoAboutDeposit.ReceivedSum = infoAboutDeposit.TransferredToDeposit;
						repository.UpdateDepositInfo(item, infoAboutDeposit, dbTransaction);
						// Only IsReceived is copied into the cached row; SumOnDeposit is left
						// unchanged.
						if (depositsById.ContainsKey(item))
						{
							depositsById[item].IsReceived = true;
						}
					}
					// Every database update is committed together after the loop. Any exception
					// rolls them back and is rethrown.
					dbTransaction.Commit();
				}
				catch (Exception)
				{
                    dbTransaction?.Rollback();
					throw;
				}
			}
		}

		/// <summary>
		/// Метод, обновляющий список
		/// </summary>
		public void Reset()
		{
			// The lock is held across clearing and reloading, so GetDeposits never sees the null
			// state in between.
			lock (syncRoot)
			{
				deposits = null;
				depositsById = null;
				this.LoadDeposits();
			}
		}
	}
}
