/*
 * Stores, checks and deletes pairs of Guid identifiers. Store inserts a pair, HasMatch counts
 * matching pairs and Remove deletes one. The constructor creates all commands up front.
 * SelectCommand, InsertCommand and UpdateCommand are redeclared with new over private fields, so
 * this.X and base.X name different commands. Each method either runs in a caller's transaction or,
 * in Store and Remove, opens a ReadCommitted transaction itself when given none. Failures are
 * wrapped in DataAccessException.
 */
using DataSync;
using App.Data4;
using App.Resources;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace App.Data
{
    [ComVisible(true)]
	public class ManagerAdapter : AdapterBase
    {
		/// <summary>
		/// Backs the hiding SelectCommand; HasMatch runs this command, which the constructor builds
		/// from StringTable.DPr.
		/// </summary>
		private IDbCommand _selectCountCommand;
		private IDbCommand _selectManagersByDeptor;
		private IDbCommand _InsertTempCommand;
		
		public new virtual IDbCommand SelectCommand 
		{
			get { return this._selectCountCommand; }
			set { this._selectCountCommand = value; }
		}
		
		/// <summary>
		/// Hides base.InsertCommand: this getter returns the command built from StringTable.DPQ,
		/// while Store performs its insert through base.InsertCommand.
		/// </summary>
		public new virtual IDbCommand InsertCommand
		{
			get
			{
				return this._selectManagersByDeptor;
			}
			set
			{
				this._selectManagersByDeptor = value;
			}
		}
		
		/// <summary>
		/// Hides base.UpdateCommand; the constructor fills it from StringTable.DPR.
		/// </summary>
		public new virtual IDbCommand UpdateCommand 
		{
			get { return this._InsertTempCommand; }
			set { this._InsertTempCommand = value; }
		}
		
		private static readonly ILog log = LogManager.GetLogger(StringTable.DPp());

		public ManagerAdapter(ref System.Data.IDbConnection connection) : base(ref connection)
        {
			DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.asW());
            // Assigns through the hiding property, so this command goes into
            // _selectManagersByDeptor and not into the base insert created next.
            this.InsertCommand = base.CreateCommand2(StringTable.DPQ());
            //
            // InsertCommand
            //
            base.InsertCommand = base.CreateCommand2(StringTable.DPq());
            // The base insert binds two Guid parameters, CachedString748 and bdP, in this order.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString748(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bdP(), DbType.Guid, 0, StringTable.bdP());
            this.UpdateCommand = base.CreateCommand2(StringTable.DPR());
            this.SelectCommand = base.CreateCommand2(StringTable.DPr());
            base.DeleteCommand = base.CreateCommand2(StringTable.DPS());
        }

		public void Store(Guid kArbitraID, Guid kArbitralCaseId, IDbTransaction transaction = null)
		{
			var mySet = new CreditorRegistry.v();
			try
			{
				var myRow = mySet.A.c();
				myRow.a = kArbitralCaseId;
				myRow.A = kArbitraID;
				var myCreateTran = false;
				// With a caller's transaction, Store only enlists the insert and leaves the commit
				// to the caller. With none, it begins a ReadCommitted transaction and sets
				// myCreateTran, so the commit below runs only for a transaction Store opened.
				if(transaction != null)
				{
					DataAdapter.InsertCommand.Transaction = transaction;
				}
				else
				{
					DataAdapter.InsertCommand.Transaction = base.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
					myCreateTran = true;
				}
				mySet.A.A(myRow);
				// Points DataAdapter at the two-parameter base insert just before Update, which
				// runs the insert command for rows the set holds as added.
				DataAdapter.InsertCommand = base.InsertCommand;
				DataAdapter.Update((DataSet)mySet);
				if(myCreateTran)
				{
					this.Transaction.Commit();
				}
			}
			catch(Exception ex)
			{
				// Any failure, including one from the commit, rolls back this.Transaction when it
				// is set. It is then rethrown as DataAccessException with the original as inner
				// exception.
				if(this.Transaction != null)
				{
					this.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.DPs(), ex);
			}
		}
		
		public long HasMatch(Guid kArbitraID, Guid kArbitraCaseIdID, IDbTransaction myTran)
		{
			try
			{
				// HasMatch never begins, commits or rolls back; it only runs on the transaction
				// passed in.
				SelectCommand.Transaction = myTran;
				// Clears and re-adds the parameters on each call, since the command is shared
				// and reused.
				SelectCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(SelectCommand, StringTable.CachedString746(), kArbitraID);
				DbAdapterHelper.AddValueParameter(SelectCommand, StringTable.vf(), kArbitraCaseIdID);
				var myArbitral_Count = Conversions.ToLong(SelectCommand.ExecuteScalar());
				// Turns the count into a Visual Basic style boolean: any count above zero, e.g. 3,
				// gives -1, and a count of 0 gives 0. Test the result for nonzero, not for 1.
				return -(myArbitral_Count > 0L ? 1 : 0);
			}
			catch(Exception ex)
			{
				if(this.Transaction != null)
				{
					this.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.DPT(), ex);
			}
		}

		public void Remove(Guid ArbitralManagerId, Guid ArbitraID, IDbTransaction transaction = null)
		{
			
			try
			{
					// The same null test is repeated at commit and at rollback, so Remove only
					// finishes a transaction it opened. A caller's transaction stays open for the
					// caller to commit or roll back.
					if (Information.IsNothing(transaction))
					{
						DataAdapter.DeleteCommand.Transaction = base.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
					}
					else
					{
						DataAdapter.DeleteCommand.Transaction = transaction;
					}
					// Clears and re-adds the parameters of the shared DeleteCommand on every call.
					DataAdapter.DeleteCommand.Parameters.Clear();
					// Both ids pass through RecordHelper.ToDbValue before binding, under the same
					// two names HasMatch uses.
					DbAdapterHelper.AddValueParameter(DataAdapter.DeleteCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(ArbitralManagerId));
					DbAdapterHelper.AddValueParameter(DataAdapter.DeleteCommand, StringTable.vf(), RecordHelper.ToDbValue(ArbitraID));
					DataAdapter.DeleteCommand.ExecuteNonQuery();
					if (Information.IsNothing(transaction))
					{
						DataAdapter.DeleteCommand.Transaction.Commit();
					}
				
			}
			catch (Exception ex)
			{
				if (Information.IsNothing(transaction))
				{
					DataAdapter.DeleteCommand.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.DPt(), ex);
			}
		}
	}
}
