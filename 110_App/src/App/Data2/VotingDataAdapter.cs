/*
 * Builds the commands for the table that VotingTableName names. They are a secondary command, the
 * base select, an insert and an update with six parameters each, a delete, and a second select
 * from VotingSelectActiveSql. Only SelectCommand is hidden here, so InsertCommand, UpdateCommand
 * and DeleteCommand are the base members and Initialize replaces those base commands directly.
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
    public class VotingDataAdapter : AdapterBase
    {
        private IDbCommand _selectActiveVoting;

        /// <summary>
        /// This hides the base select. The base.SelectCommand keeps VotingSelectSql, while this
        /// property returns the VotingSelectActiveSql command.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get { return _selectActiveVoting; }
            set { _selectActiveVoting = value; }
        }

        public VotingDataAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.Initialize();
        }

        private void Initialize()
        {
            DataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.VotingTableName());
            // The secondary command and the base select get their SQL with no parameters.
            SecondaryCommand = base.CreateCommand2(StringTable.VotingSecondarySql());
            base.SelectCommand = base.CreateCommand2(StringTable.VotingSelectSql());
            // This class does not hide InsertCommand, so this.InsertCommand and the
            // base.InsertCommand used on the following lines name the same command.
            this.InsertCommand = base.CreateCommand2(StringTable.VotingInsertSql());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingIdField(), DbType.Guid, 0, StringTable.VotingIdField());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingTextField(), DbType.String, 0, StringTable.VotingTextField());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingFlagField(), DbType.Boolean, 0, StringTable.VotingFlagField());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingNameField(), DbType.String, 255, StringTable.VotingNameField());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingSecondFlagField(), DbType.Boolean, 0, StringTable.VotingSecondFlagField());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VotingDateField(), DbType.DateTime, 0, StringTable.VotingDateField());
            // The update has the same six columns as the insert, but the id moves from first to
            // fourth place. The name parameter keeps size 255 in both.
            this.UpdateCommand = base.CreateCommand2(StringTable.VotingUpdateSql());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingTextField(), DbType.String, 0, StringTable.VotingTextField());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingFlagField(), DbType.Boolean, 0, StringTable.VotingFlagField());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingNameField(), DbType.String, 255, StringTable.VotingNameField());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingIdField(), DbType.Guid, 0, StringTable.VotingIdField());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingSecondFlagField(), DbType.Boolean, 0, StringTable.VotingSecondFlagField());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VotingDateField(), DbType.DateTime, 0, StringTable.VotingDateField());
            // The delete gets no parameters here.
            this.DeleteCommand = base.CreateCommand2(StringTable.VotingDeleteSql());
            // This is assigned last and to the hiding property, so it leaves the base select set
            // above untouched.
            this.SelectCommand = base.CreateCommand2(StringTable.VotingSelectActiveSql());
        }
    }
}
