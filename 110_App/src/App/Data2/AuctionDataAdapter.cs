/*
 * Sets up two parameterized commands for the table that AuctionTableName names, both from
 * AuctionUpdateSql. They are exposed through properties that hide the base SelectCommand and
 * InsertCommand. The constructor runs Initialize, which maps the default source table and then
 * fills the select slot before the insert slot. The base commands themselves are not assigned in
 * this class.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data2
{
    [ComVisible(true)]
    public class AuctionDataAdapter : AdapterBase
    {
        private IDbCommand _update394Auction;
        private IDbCommand _update394AuctionEnterpriseCommand;

        /// <summary>
        /// This reads the _update394Auction field, so an AdapterBase reference still reaches the
        /// base select and not this command.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get { return _update394Auction; }
            set { _update394Auction = value; }
        }

        /// <summary>
        /// This hides the base insert in the same way and returns
        /// _update394AuctionEnterpriseCommand.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get { return _update394AuctionEnterpriseCommand; }
            set { _update394AuctionEnterpriseCommand = value; }
        }

        public AuctionDataAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.Initialize();
        }

        private void Initialize()
        {
            DataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.AuctionTableName());
            this.InitializeSelectCommand();
            this.InitializeInsertCommand();
        }

        private void InitializeInsertCommand()
        {
            this.InsertCommand = base.CreateCommand2(StringTable.AuctionUpdateSql());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.AuctionStringField(), DbType.String, 0, StringTable.AuctionStringField());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString748(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.AuctionGuidParam(), DbType.Guid, 0, StringTable.CachedString742());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.AuctionSecondGuidParam(), DbType.Guid, 0, StringTable.AuctionSecondGuidColumn());
        }

        private void InitializeSelectCommand()
        {
            this.SelectCommand = base.CreateCommand2(StringTable.AuctionUpdateSql());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.AuctionStringField(), DbType.String, 0, StringTable.AuctionStringField());
            // The two commands carry the same four parameters with one exception. Here the second
            // is named AuctionIdParam, while the insert names it CachedString748, and both map it
            // to the CachedString748 column.
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.AuctionIdParam(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.AuctionGuidParam(), DbType.Guid, 0, StringTable.CachedString742());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.AuctionSecondGuidParam(), DbType.Guid, 0, StringTable.AuctionSecondGuidColumn());
        }
    }
}
