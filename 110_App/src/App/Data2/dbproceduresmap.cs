/*
 * Defines four adapters over AdapterBase, each mapping one table, whose constructors build all
 * their SQL from StringTable after the base constructor has set Connection and DataAdapter. Each
 * class hides a different subset of the base command properties with new ones backed by private
 * fields. The same statement this.InsertCommand therefore reaches the data adapter in
 * ManProcAdapter and ProcedureIdAdapter but only a private field in BudgetAdapter. The first three
 * classes also set SecondaryCommand, and ItemsAdapter keeps most of its commands in public fields
 * the data adapter never sees.
 */
using System;
using System.Data;
using App.Data4;
using App.Resources;

namespace App.Data2 {
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ManProcAdapter : DataSync.AdapterBase
    {
        
        /// <summary>
        /// Hides only SelectCommand. The InsertCommand, UpdateCommand and DeleteCommand used in
        /// InitializeCommands resolve to the AdapterBase properties, so they are passed on to
        /// DataAdapter.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectByManProcId;
            }
            // Synchronized locks on the instance while the field is set.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectByManProcId = value;
            }
        }

        /// <summary>
        /// InitializeCommands runs only after the base constructor has created DataAdapter, so the
        /// base setters it calls forward their commands.
        /// </summary>
        public ManProcAdapter(ref IDbConnection connection) : base(ref connection) {
            InitializeCommands();
        }

        private IDbCommand selectByManProcId;

        private void InitializeCommands()
        {
            // Maps the source table name to ManProcTable for fills and updates.
            DataAdapter.TableMappings.Add(StringTable.SourceTable(), StringTable.ManProcTable());
            // Becomes the data adapter's fill query. The this.SelectCommand on the line after next
            // stores a different query only in selectByManProcId.
            base.SelectCommand = CreateCommand2(StringTable.ManProcSelectSql());
            // SecondaryCommand is a plain public field of AdapterBase and is not passed to
            // DataAdapter.
            this.SecondaryCommand = CreateCommand2(StringTable.ManProcSecondarySql());
            this.SelectCommand = CreateCommand2(StringTable.ManProcSelectByManProcIdSql());
            // This insert reaches DataAdapter.InsertCommand through the base setter. Its five
            // parameters start with ManProcIdColumn, and each is a Guid or DateTime with size 0.
            this.InsertCommand = CreateCommand2(StringTable.ManProcInsertSql());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ManProcIdColumn(), DbType.Guid, 0, StringTable.ManProcIdColumn());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ManProcDate1Column(), DbType.DateTime, 0, StringTable.ManProcDate1Column());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ManProcDate2Column(), DbType.DateTime, 0, StringTable.ManProcDate2Column());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ManProcDate3Column(), DbType.DateTime, 0, StringTable.ManProcDate3Column());
            // The update binds the same four value columns in the same relative order but takes
            // ManProcIdColumn last, after the values.
            this.UpdateCommand = CreateCommand2(StringTable.ManProcUpdateSql());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ManProcDate1Column(), DbType.DateTime, 0, StringTable.ManProcDate1Column());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ManProcDate2Column(), DbType.DateTime, 0, StringTable.ManProcDate2Column());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ManProcDate3Column(), DbType.DateTime, 0, StringTable.ManProcDate3Column());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ManProcIdColumn(), DbType.Guid, 0, StringTable.ManProcIdColumn());
            // The delete binds only ManProcIdColumn.
            this.DeleteCommand = CreateCommand2(StringTable.ManProcDeleteSql());
            DbAdapterHelper.AddSizedParameter(this.DeleteCommand, StringTable.ManProcIdColumn(), DbType.Guid, 0, StringTable.ManProcIdColumn());
        }
    }
	
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class BudgetAdapter : DataSync.AdapterBase
    {
        
        /// <summary>
        /// Hides SelectCommand, InsertCommand and UpdateCommand but not DeleteCommand. In
        /// InitializeCommands, only the base.* assignments and this.DeleteCommand reach
        /// DataAdapter.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectByBudgetId;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectByBudgetId = value;
            }
        }

        /// <summary>
        /// Returns the command from BudgetInsertByIdSql, which gets no parameters here;
        /// base.InsertCommand is the insert with parameters.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return insertById;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                insertById = value;
            }
        }

        /// <summary>
        /// Returns the BudgetSelectChildItemSql command, not the update the data adapter runs.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return selectChildItemByBudgetId;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectChildItemByBudgetId = value;
            }
        }

        /// <summary>
        /// Base construction sets Connection and DataAdapter before the commands are built.
        /// </summary>
        public BudgetAdapter(ref IDbConnection connection): base(ref connection) {
            this.InitializeCommands();
        }

        private IDbCommand selectByBudgetId;

        private IDbCommand insertById;

        private IDbCommand selectChildItemByBudgetId;

        private void InitializeCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.SourceTable(), StringTable.BudgetTable());
            // Becomes the data adapter's fill query; selectByBudgetId gets its own query two lines
            // below.
            base.SelectCommand = CreateCommand2(StringTable.BudgetSelectSql());
            this.SecondaryCommand = CreateCommand2(StringTable.BudgetSecondarySql());
            this.SelectCommand = CreateCommand2(StringTable.BudgetSelectByBudgetIdSql());
            this.UpdateCommand = CreateCommand2(StringTable.BudgetSelectChildItemSql());
            // The insert binds seven columns: three Guid keys, three Currency amounts, and
            // BudgetTextColumn as a String with size 0, unlike the 255 used for strings in the
            // other adapters.
            base.InsertCommand = CreateCommand2(StringTable.BudgetInsertSql());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BudgetIdColumn(), DbType.Guid, 0, StringTable.BudgetIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ManProcIdColumn(), DbType.Guid, 0, StringTable.ManProcIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BudgetAmount1Column(), DbType.Currency, 0, StringTable.BudgetAmount1Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BudgetAmount2Column(), DbType.Currency, 0, StringTable.BudgetAmount2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BudgetAmount3Column(), DbType.Currency, 0, StringTable.BudgetAmount3Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BudgetTextColumn(), DbType.String, 0, StringTable.BudgetTextColumn());
            // Because InsertCommand is hidden here, this assignment goes into insertById and
            // leaves the data adapter's insert unchanged. It gets no parameters.
            this.InsertCommand = CreateCommand2(StringTable.BudgetInsertByIdSql());
            // The update binds the key columns and values in insert order but without
            // BudgetIdColumn at the front; BudgetIdColumn comes last.
            base.UpdateCommand = CreateCommand2(StringTable.BudgetUpdateSql());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ManProcIdColumn(), DbType.Guid, 0, StringTable.ManProcIdColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BudgetAmount1Column(), DbType.Currency, 0, StringTable.BudgetAmount1Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BudgetAmount2Column(), DbType.Currency, 0, StringTable.BudgetAmount2Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BudgetAmount3Column(), DbType.Currency, 0, StringTable.BudgetAmount3Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BudgetTextColumn(), DbType.String, 0, StringTable.BudgetTextColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BudgetIdColumn(), DbType.Guid, 0, StringTable.BudgetIdColumn());
            // DeleteCommand is not hidden in this class, so this is the base property and becomes
            // DataAdapter.DeleteCommand.
            this.DeleteCommand = CreateCommand2(StringTable.BudgetDeleteSql());
            DbAdapterHelper.AddSizedParameter(this.DeleteCommand, StringTable.BudgetIdColumn(), DbType.Guid, 0, StringTable.BudgetIdColumn());
        }
    }
	
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ProcedureIdAdapter : DataSync.AdapterBase
    {
        
        /// <summary>
        /// Only SelectCommand is hidden, so the insert, update and delete commands set below go to
        /// the base properties and to DataAdapter.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectByProcedureId;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                selectByProcedureId = value;
            }
        }

        public ProcedureIdAdapter(ref IDbConnection connection): base(ref connection) {
            this.InitializeCommands();
        }

        private IDbCommand selectByProcedureId;

        private void InitializeCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.SourceTable(), StringTable.ProcedureIdTable());
            base.SelectCommand = CreateCommand2(StringTable.ProcedureIdSelectSql());
            this.SecondaryCommand = CreateCommand2(StringTable.ProcedureIdSecondarySql());
            // Stored only in selectByProcedureId; the data adapter's fill query is the
            // ProcedureIdSelectSql command above.
            this.SelectCommand = CreateCommand2(StringTable.ProcedureIdSelectByProcedureIdSql());
            // Five insert parameters. ProcedureIdFlagColumn is a Boolean with size 1, while the
            // other non-string parameters pass 0.
            this.InsertCommand = CreateCommand2(StringTable.ProcedureIdInsertSql());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ProcedureIdNumberColumn(), DbType.Int32, 0, StringTable.ProcedureIdNumberColumn());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ProcedureIdFlagColumn(), DbType.Boolean, 1, StringTable.ProcedureIdFlagColumn());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString742(), DbType.Guid, 0, StringTable.CachedString742());
            // The update binds the four value columns first and ProcedureIdColumn as the last
            // parameter.
            this.UpdateCommand = CreateCommand2(StringTable.ProcedureIdUpdateSql());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ProcedureIdNumberColumn(), DbType.Int32, 0, StringTable.ProcedureIdNumberColumn());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ProcedureIdFlagColumn(), DbType.Boolean, 1, StringTable.ProcedureIdFlagColumn());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString742(), DbType.Guid, 0, StringTable.CachedString742());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
            // The delete binds only ProcedureIdColumn.
            this.DeleteCommand = CreateCommand2(StringTable.ProcedureIdDeleteSql());
            DbAdapterHelper.AddSizedParameter(this.DeleteCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
        }
    }
	
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ItemsAdapter : DataSync.AdapterBase
    {
        /// <summary>
        /// These eight commands are public fields, not properties, so assigning them never touches
        /// DataAdapter; callers run them directly.
        /// </summary>
        public IDbCommand LoadCommand;
        public IDbCommand FindByIdCommand;
        public IDbCommand FindByNameCommand;
        public IDbCommand InsertItemCommand;
        public IDbCommand UpdateItemCommand;
        public IDbCommand DeleteItemCommand;
        public IDbCommand CountCommand;
        public IDbCommand ExistsCommand;

        public ItemsAdapter(ref IDbConnection connection): base(ref connection) {
            this.InitializeCommands();
        }

        private void InitializeCommands()
        {
            // Maps the source table name to ItemsTable for the data adapter.
            DataAdapter.TableMappings.Add(StringTable.SourceTable(), StringTable.ItemsTable());
            this.LoadCommand = CreateCommand2(StringTable.ItemsLoadSql());
            this.FindByIdCommand = CreateCommand2(StringTable.ItemsFindByIdSql());
            this.InsertItemCommand = CreateCommand2(StringTable.ItemsInsertItemSql());
            this.FindByNameCommand = CreateCommand2(StringTable.ItemsFindByNameSql());
            this.UpdateItemCommand = CreateCommand2(StringTable.ItemsUpdateItemSql());
            this.CountCommand = CreateCommand2(StringTable.ItemsCountSql());
            this.DeleteItemCommand = CreateCommand2(StringTable.ItemsDeleteItemSql());
            this.ExistsCommand = CreateCommand2(StringTable.ItemsExistsSql());
            // These two assignments are the only ones here that go through base properties and
            // reach DataAdapter. SelectCommand and UpdateCommand are never set in this class, and
            // no command gets parameters in this method.
            this.InsertCommand = CreateCommand2(StringTable.ItemsInsertSql());
            this.DeleteCommand = CreateCommand2(StringTable.ItemsDeleteSql());
        }
    }
}
