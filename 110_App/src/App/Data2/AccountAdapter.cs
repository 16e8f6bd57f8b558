/*
 * Sets up the database commands for the account table on top of AdapterBase. The constructor runs
 * InitCommandCollection once. It maps the default source table to the account table and puts the
 * account select, insert, update and delete statements in the base class slots. Extra queries go
 * into shadowing properties and named command properties declared here. Insert and update get
 * parameters tied to account columns, so rows of the mapped table can be written through the base
 * adapter. Callers reach the extra queries through these properties, not through the base members
 * of the same names.
 */
using App.Data4;
using App.Resources;
using DataSync;
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Data2
{
    [ComVisible(true)]
    public class AccountAdapter : AdapterBase
    {
        [AccessedThroughProperty("SumTotalCommand")]
        private IDbCommand _SumTotalCommand;

        [AccessedThroughProperty("SelectAllForSearchCommand")]
        private IDbCommand _SelectAllForSearchCommand;

        [AccessedThroughProperty("setMainAccountByIdCommand")]
        private IDbCommand _setMainAccountByIdCommand;

        [AccessedThroughProperty("selectByGroupAndManprocId")]
        private IDbCommand _selectByGroupAndManprocId;

        [AccessedThroughProperty("setOffMainAccountByManprocId")]
        private IDbCommand _setOffMainAccountByManprocId;

        [AccessedThroughProperty("setOffDebtorAccountGroupsByManProcId")]
        private IDbCommand _setOffDebtorAccountGroupsByManProcId;

        [AccessedThroughProperty("getAccountsByManProcIdAndShowInAccountingSummary")]
        private IDbCommand _getAccountsByManProcIdAndShowInAccountingSummary;

        /// <summary>
        /// Hides the base SelectCommand. Read through an AccountAdapter reference, it yields the
        /// sum-total query, while base.SelectCommand keeps the plain account select set in
        /// InitCommandCollection. Code holding the object as AdapterBase sees the base value
        /// instead.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._SumTotalCommand;
            }
            // Synchronized locks on the instance for the setter only; the getter reads the field
            // without that lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SumTotalCommand = value;
            }
        }

        /// <summary>
        /// Shadows the base InsertCommand but holds the search-all query; the parameterized insert
        /// statement lives in base.InsertCommand.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._SelectAllForSearchCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectAllForSearchCommand = value;
            }
        }

        /// <summary>
        /// Shadows the base UpdateCommand and holds the statement that sets the main account by id;
        /// the row update with parameters is base.UpdateCommand.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._setMainAccountByIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._setMainAccountByIdCommand = value;
            }
        }

        /// <summary>
        /// Shadows the base DeleteCommand and holds the select by group and procedure id; the
        /// delete statement itself is base.DeleteCommand.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return this._selectByGroupAndManprocId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectByGroupAndManprocId = value;
            }
        }

        /// <summary>
        /// Unlike the four properties above, this and the next two add new members instead of
        /// hiding base ones; each is filled once in InitCommandCollection.
        /// </summary>
        public virtual IDbCommand SetOffMainAccountByManprocIdCommand
        {
            get
            {
                return this._setOffMainAccountByManprocId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._setOffMainAccountByManprocId = value;
            }
        }

        public virtual IDbCommand SetOffDebtorAccountGroupsByManProcIdCommand
        {
            get
            {
                return this._setOffDebtorAccountGroupsByManProcId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._setOffDebtorAccountGroupsByManProcId = value;
            }
        }

        public virtual IDbCommand GetAccountsByManProcIdAndShowInAccountingSummaryCommand
        {
            get
            {
                return this._getAccountsByManProcIdAndShowInAccountingSummary;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._getAccountsByManProcIdAndShowInAccountingSummary = value;
            }
        }

        /// <summary>
        /// The connection is passed by reference to the base constructor, and the commands are
        /// built only after that constructor returns, so CreateCommand2 and DataAdapter must be
        /// ready by then.
        /// </summary>
        public AccountAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitCommandCollection();
        }

        private void InitCommandCollection()
        {
            // With this mapping, a fill from the default source table lands in the account table
            // of the data set.
            this.DataAdapter.TableMappings.Add(StringTable.DefaultSourceTable(), StringTable.AccountTableName());
            // Writing base. or this. in these lines picks a different command: base slots get the
            // statements the data adapter uses, and the names on this get the extra queries.
            base.SelectCommand = base.CreateCommand2(StringTable.SelectAccountsSql());
            this.SecondaryCommand = base.CreateCommand2(StringTable.SecondaryAccountSql());
            this.InsertCommand = base.CreateCommand2(StringTable.SelectAllForSearchSql());
            this.DeleteCommand = base.CreateCommand2(StringTable.SelectByGroupAndManprocIdSql());
            // this.SelectCommand resolves to the shadowing property, so the sum-total SQL goes to
            // the private field and leaves base.SelectCommand from above unchanged.
            this.SelectCommand = base.CreateCommand2(StringTable.SumTotalSql());
            this.UpdateCommand = base.CreateCommand2(StringTable.SetMainAccountByIdSql());
            this.SetOffMainAccountByManprocIdCommand = base.CreateCommand2(StringTable.SetOffMainAccountByManprocIdSql());
            this.SetOffDebtorAccountGroupsByManProcIdCommand = base.CreateCommand2(StringTable.SetOffDebtorAccountGroupsByManProcIdSql());
            this.GetAccountsByManProcIdAndShowInAccountingSummaryCommand = base.CreateCommand2(StringTable.GetAccountsForAccountingSummarySql());
            base.InsertCommand = base.CreateCommand2(StringTable.InsertAccountSql());
            // Each insert parameter names a source column as its last argument. Strings get sizes
            // 100 for the number and 255 for the description; Guid, Boolean and Int32 parameters
            // pass size 0.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AccountIdParam(), DbType.Guid, 0, StringTable.AccountIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AccountNumberParam(), DbType.String, 100, StringTable.AccountNumberColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AccountDescriptionParam(), DbType.String, 255, StringTable.AccountDescriptionColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.IsMainAccountParam(), DbType.Boolean, 0, StringTable.IsMainAccountColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AccountGroupIdParam(), DbType.Guid, 0, StringTable.AccountGroupIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ShowInAccountingSummaryParam(), DbType.Boolean, 0, StringTable.ShowInAccountingSummaryColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.SortOrderParam(), DbType.Int32, 0, StringTable.SortOrderColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.IsDebtorAccountParam(), DbType.Boolean, 0, StringTable.IsDebtorAccountColumn());
            // Update binds the same eight value parameters as the insert except the account id.
            // The id is instead added last as the original-id parameter, mapped to the account id
            // column to pick the row.
            base.UpdateCommand = base.CreateCommand2(StringTable.UpdateAccountSql());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AccountNumberParam(), DbType.String, 100, StringTable.AccountNumberColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AccountDescriptionParam(), DbType.String, 255, StringTable.AccountDescriptionColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.IsMainAccountParam(), DbType.Boolean, 0, StringTable.IsMainAccountColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AccountGroupIdParam(), DbType.Guid, 0, StringTable.AccountGroupIdColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ShowInAccountingSummaryParam(), DbType.Boolean, 0, StringTable.ShowInAccountingSummaryColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.SortOrderParam(), DbType.Int32, 0, StringTable.SortOrderColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.IsDebtorAccountParam(), DbType.Boolean, 0, StringTable.IsDebtorAccountColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.OriginalAccountIdParam(), DbType.Guid, 0, StringTable.AccountIdColumn());
            // The delete command gets no parameters here.
            base.DeleteCommand = base.CreateCommand2(StringTable.DeleteAccountSql());
        }
    }
}
