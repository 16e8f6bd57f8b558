/*
 * Builds the SQL commands for one table on top of AdapterBase and keeps two parallel sets of
 * commands. Assignments through base reach the shared data adapter and are used for its fill and
 * update work. Assignments through this go into private fields behind new properties that hide the
 * base ones, so the command a caller gets depends on whether it holds the object as
 * ProcedureAdapter2 or as AdapterBase. The base constructor sets Connection and DataAdapter first,
 * and only then does InitializeCommands build each command from StringTable, adding a fragment
 * chosen by connection kind.
 */
using System;
using System.Data;
using App.Data4;
using App.Resources;

namespace App.Data2 {
	
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ProcedureAdapter2 : DataSync.AdapterBase
    {
        
        /// <summary>
        /// Hides AdapterBase.SelectCommand. Reading or setting it here touches only
        /// selectForProcedure and never the data adapter, whose select command is set through
        /// base.SelectCommand in InitializeCommands.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectForProcedure;
            }
            // Synchronized makes this setter lock on the instance for the assignment; the getter
            // takes no lock.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectForProcedure = value;
            }
        }

        /// <summary>
        /// Returns the command built from Procedure2SelectByStatusSql. The insert command the data
        /// adapter runs is the separate base.InsertCommand.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return selectForProcedureByStatus;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectForProcedureByStatus = value;
            }
        }

        /// <summary>
        /// Holds the Procedure2SelectByStatusPartyOwnerWorkerSql command; the data adapter's update
        /// command is base.UpdateCommand, set from other SQL.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return selectForProcedureByStatusPartyOwnerWorker;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectForProcedureByStatusPartyOwnerWorker = value;
            }
        }

        /// <summary>
        /// Holds the Procedure2SelectCreatedInProcPropsSql command, which is kept apart from
        /// base.DeleteCommand.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return selectCreatedInProcProps;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectCreatedInProcProps = value;
            }
        }

        /// <summary>
        /// Has no counterpart in AdapterBase. Its SQL ends with the dialect fragment, so its text
        /// depends on the connection kind.
        /// </summary>
        public virtual IDbCommand SelectByManProcIdCommand
        {
            get
            {
                return selectByManProcId;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectByManProcId = value;
            }
        }

        /// <summary>
        /// The base constructor resolves Connection, using the shared one when connection is null,
        /// and creates DataAdapter before InitializeCommands runs; both CreateCommand2 and
        /// GetDialectFragment need those to be set.
        /// </summary>
        public ProcedureAdapter2(ref IDbConnection connection): base(ref connection) {
            InitializeCommands();
        }

        private IDbCommand selectForProcedure;

        private IDbCommand selectForProcedureByStatus;

        private IDbCommand selectForProcedureByStatusPartyOwnerWorker;

        private IDbCommand selectCreatedInProcProps;

        private IDbCommand selectByManProcId;

        /// <summary>
        /// Returns StringTable.OleDbSqlFragment for an OleDb connection and CachedString16413 for
        /// any other kind. Interaction.IIf is an ordinary function, so both StringTable calls run
        /// every time before one result is picked and converted to a string.
        /// </summary>
        private string GetDialectFragment()
        {
            return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.OleDbSqlFragment(), StringTable.CachedString16413()));
        }

        private void InitializeCommands()
        {
            // Maps the source table name the data adapter reports to Procedure2Table, so fills and
            // updates work against that DataSet table.
            DataAdapter.TableMappings.Add(StringTable.SourceTable(), StringTable.Procedure2Table());
            // This goes through the AdapterBase setter and is also handed to DataAdapter. The
            // this.* assignments that follow fill only the private fields behind the hiding
            // properties.
            base.SelectCommand = CreateCommand2(StringTable.Procedure2SelectSql());
            this.SelectCommand = CreateCommand2(StringTable.Procedure2SelectForProcedureSql());
            this.InsertCommand = CreateCommand2(StringTable.Procedure2SelectByStatusSql());
            this.UpdateCommand = CreateCommand2(StringTable.Procedure2SelectByStatusPartyOwnerWorkerSql());
            // The insert text is head, dialect fragment, tail. OleDb commands bind parameters by
            // position rather than name, so the order of the AddSizedParameter calls below has to
            // match the order of the placeholders in that text.
            base.InsertCommand = CreateCommand2(StringTable.Procedure2InsertSqlHead() + this.GetDialectFragment() + StringTable.Procedure2InsertSqlTail());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2IdColumn(), DbType.Guid, 0, StringTable.Procedure2IdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            // String parameters pass a size of 255; the Guid, Int32 and Boolean ones pass 0.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2Text1Column(), DbType.String, 255, StringTable.Procedure2Text1Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString773(), DbType.Int32, 0, StringTable.CachedString773());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2Text2Column(), DbType.String, 255, StringTable.Procedure2Text2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2Text3Column(), DbType.String, 255, StringTable.Procedure2Text3Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2Text4Column(), DbType.String, 255, StringTable.Procedure2Text4Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2FlagColumn(), DbType.Boolean, 0, StringTable.Procedure2FlagColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Procedure2Text5Column(), DbType.String, 255, StringTable.Procedure2Text5Column());
            this.DeleteCommand = CreateCommand2(StringTable.Procedure2SelectCreatedInProcPropsSql());
            // Uses the same head, fragment, tail layout and the same value columns as the insert.
            // Procedure2IdColumn moves from first to last, so under positional binding its
            // placeholder must also come last in the update text.
            base.UpdateCommand = CreateCommand2(StringTable.Procedure2UpdateSqlHead() + this.GetDialectFragment() + StringTable.Procedure2UpdateSqlTail());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2Text1Column(), DbType.String, 255, StringTable.Procedure2Text1Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString773(), DbType.Int32, 0, StringTable.CachedString773());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2Text2Column(), DbType.String, 255, StringTable.Procedure2Text2Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2Text3Column(), DbType.String, 255, StringTable.Procedure2Text3Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2Text4Column(), DbType.String, 255, StringTable.Procedure2Text4Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2FlagColumn(), DbType.Boolean, 0, StringTable.Procedure2FlagColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2Text5Column(), DbType.String, 255, StringTable.Procedure2Text5Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Procedure2IdColumn(), DbType.Guid, 0, StringTable.Procedure2IdColumn());
            // The delete command gets no parameters in this method.
            base.DeleteCommand = CreateCommand2(StringTable.Procedure2DeleteSql());
            // Appends the dialect fragment to the end of the SQL rather than between a head and a
            // tail, and adds no parameters.
            this.SelectByManProcIdCommand = CreateCommand2(StringTable.Procedure2SelectByManProcIdSql() + this.GetDialectFragment());
        }
    }
	
}
