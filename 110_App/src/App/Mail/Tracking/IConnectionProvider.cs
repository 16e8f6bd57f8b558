/*
 * Contract that wraps an IDbConnection with commit, rollback and work brackets, a pending count,
 * and per-id processing that reports progress through a callback.
 */
using System;
using System.Data;

namespace App.Mail.Tracking
{
	public interface IConnectionProvider
	{
		IDbConnection Connection { get; }
		void Open();
		void Commit();
		void Rollback();
		void BeginWork();
		void EndWork();
		void ClearCache();
		int CountPending();
		bool TryProcess(Guid id, string value, Action<string, int> progress);
		string GetStatus(Guid id);
		bool IsAvailable();
	}
}
