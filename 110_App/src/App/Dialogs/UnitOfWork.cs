/*
 * Base unit of work that opens a read-committed transaction when it is constructed and lets a
 * subclass write in Flush. Run then commits, or rolls back on any failure. The transaction field
 * is cleared after Run in either case, so Reset applies only before Run.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using log4net;
using AmaCore;
using App.Core2;
using App.Resources;

namespace App.Dialogs
{
	internal abstract class UnitOfWork : INode
	{
		protected abstract void Flush();

		private static ILog log = LogManager.GetLogger( typeof( UnitOfWork ) );

		internal IDbConnection connection;
		internal IDbTransaction transaction;

		public UnitOfWork(IDbConnection connection)
		{
			this.transaction = null;
			this.connection = connection;
			this.Copy();
		}

		/// <summary>
		/// Begins a new transaction and stores it, replacing any previous reference.
		/// </summary>
		public INode Copy()
		{
			this.transaction = this.connection.BeginTransaction( IsolationLevel.ReadCommitted );
			return this;
		}

		private void CheckTransaction()
		{
			if (this.transaction == null)
			{
				try
				{
					// Throwing and catching gives the logged exception a stack trace. The caller
					// continues either way.
					throw new Exception();
				}
				catch (Exception ex)
				{
					log.Error( StringTable.dfd(), ex );
				}
			}
		}


		public IEnumerable GetChildren()
		{
			return null;
		}

		public void Run()
		{
			try
			{
				this.CheckTransaction();
				this.Flush();
				if (this.transaction != null && this.transaction.Connection != null)
				{
					this.transaction.Commit();
				}
				this.transaction = null;
			}
			catch (Exception ex)
			{
				try
				{
					if (this.transaction != null && this.transaction.Connection != null)
					{
						this.transaction.Rollback();
					}
				}
				catch (Exception rollbackEx)
				{
					log.Error( rollbackEx.Message, rollbackEx );
				}
				this.transaction = null;
				MessageDisplay.ShowExceptionMessage( ex, null );
			}
		}

		public void Reset()
		{
			this.CheckTransaction();
			this.transaction.Rollback();
		}

	}
}
