/*
 * Sets up the database commands for the table that StringTable.AssemblyTableName names, all on the
 * connection passed to AdapterBase. The constructor runs Initialize and then adds one more query.
 * Initialize maps the default source table, creates each command from one StringTable SQL text,
 * and attaches typed parameters to the base insert and update only. Four public properties hide
 * the base Select, Insert, Update and Delete commands and return extra query commands instead. So
 * code going through base or an AdapterBase-typed reference reaches the base commands, while code
 * going through this type reaches the queries. Further queries are exposed as Get/Set method
 * pairs, and two factory methods return commands with their values already bound.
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
    public class AssemblyDataAdapter : AdapterBase
    {
        /// <summary>
        /// These fields back the accessors below, and each one holds whatever command was last
        /// assigned to it. The first four back the hiding properties, and their names do not match
        /// the properties: InsertCommand, for example, reads _selectByIdCommand.
        /// </summary>
        private IDbCommand _selectByManProcCommand;
        private IDbCommand _selectByIdCommand;
        private IDbCommand _selectByDateCommand;
        private IDbCommand _selectAllByDateEndCommand;
        private IDbCommand _selectDoneCommand;
        /// <summary>
        /// Initialize assigns neither this field nor the four after it. Their getters therefore
        /// return null until a caller passes a command to the matching setter.
        /// </summary>
        private IDbCommand _selectCurrentAssembly;
        private IDbCommand _selectCurrentCommAssembly;
        private IDbCommand _selectCurrentWorkerAssembly;
        private IDbCommand _selectCurrentDevelopersAssembly;
        private IDbCommand _selectCurrentBuildersAssembly;
        private IDbCommand _deleteByManagerProcedureCommand;
        private IDbCommand _selectAllByDateCommand;
        private IDbCommand _selectAssembliesForManProcId;
        private IDbCommand _selectFirstDoneAssemblyCommand;
        private IDbCommand _selectFirstDoneOrIncompleteAssemblyCommand;
        private IDbCommand _selectAllByTypeForAgenda;
        private IDbCommand _updateIsFirstAssemblyCommand;
        private IDbCommand _selectByManProcIdByType;
        private IDbCommand _selectByManProcIdByTypeByAbsentee;

        /// <summary>
        /// This is declared with new rather than override, so the static type decides which command
        /// a caller gets. Through an AssemblyDataAdapter reference it returns the
        /// AssemblySelectByManProcSql command. Through an AdapterBase reference it returns
        /// base.SelectCommand, which Initialize sets to AssemblySelectSql.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get { return _selectByManProcCommand; }
            set { _selectByManProcCommand = value; }
        }

        /// <summary>
        /// This hides the base insert and holds the AssemblySelectByIdSql query. The 22-parameter
        /// insert lives on base.InsertCommand, so adding rows has to go through base or an
        /// AdapterBase reference.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get { return _selectByIdCommand; }
            set { _selectByIdCommand = value; }
        }

        /// <summary>
        /// This hides the base update and holds the AssemblySelectByDateSql query. The
        /// parameterized update sits on base.UpdateCommand.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get { return _selectByDateCommand; }
            set { _selectByDateCommand = value; }
        }

        /// <summary>
        /// This hides the base delete and holds the AssemblySelectAllByDateEndSql query. The
        /// base.DeleteCommand keeps AssemblyDeleteSql.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get { return _selectAllByDateEndCommand; }
            set { _selectAllByDateEndCommand = value; }
        }

        /// <summary>
        /// This and every Get/Set pair below are plain accessors with no checks. A setter accepts
        /// null and replaces the stored command outright.
        /// </summary>
        public virtual IDbCommand GetSelectDoneCommand()
        {
            return _selectDoneCommand;
        }

        public virtual void SetSelectDoneCommand(IDbCommand command)
        {
            _selectDoneCommand = command;
        }

        public virtual IDbCommand GetSelectCurrentAssembly()
        {
            return _selectCurrentAssembly;
        }

        public virtual void SetSelectCurrentAssembly(IDbCommand command)
        {
            _selectCurrentAssembly = command;
        }

        public virtual IDbCommand GetSelectCurrentCommAssembly()
        {
            return _selectCurrentCommAssembly;
        }

        public virtual void SetSelectCurrentCommAssembly(IDbCommand command)
        {
            _selectCurrentCommAssembly = command;
        }

        public virtual IDbCommand GetSelectCurrentWorkerAssembly()
        {
            return _selectCurrentWorkerAssembly;
        }

        public virtual void SetSelectCurrentWorkerAssembly(IDbCommand command)
        {
            _selectCurrentWorkerAssembly = command;
        }

        public virtual IDbCommand GetSelectCurrentDevelopersAssembly()
        {
            return _selectCurrentDevelopersAssembly;
        }

        public virtual void SetSelectCurrentDevelopersAssembly(IDbCommand command)
        {
            _selectCurrentDevelopersAssembly = command;
        }

        public virtual IDbCommand GetSelectCurrentBuildersAssembly()
        {
            return _selectCurrentBuildersAssembly;
        }

        public virtual void SetSelectCurrentBuildersAssembly(IDbCommand command)
        {
            _selectCurrentBuildersAssembly = command;
        }

        public virtual IDbCommand GetDeleteByManagerProcedureCommand()
        {
            return _deleteByManagerProcedureCommand;
        }

        public virtual void SetDeleteByManagerProcedureCommand(IDbCommand command)
        {
            _deleteByManagerProcedureCommand = command;
        }

        public virtual IDbCommand GetSelectAllByDateCommand()
        {
            return _selectAllByDateCommand;
        }

        public virtual void SetSelectAllByDateCommand(IDbCommand command)
        {
            _selectAllByDateCommand = command;
        }

        public virtual IDbCommand GetSelectAssembliesForManProcId()
        {
            return _selectAssembliesForManProcId;
        }

        public virtual void SetSelectAssembliesForManProcId(IDbCommand command)
        {
            _selectAssembliesForManProcId = command;
        }

        public virtual IDbCommand GetSelectFirstDoneAssemblyCommand()
        {
            return _selectFirstDoneAssemblyCommand;
        }

        public virtual void SetSelectFirstDoneAssemblyCommand(IDbCommand command)
        {
            _selectFirstDoneAssemblyCommand = command;
        }

        public virtual IDbCommand GetSelectFirstDoneOrIncompleteAssemblyCommand()
        {
            return _selectFirstDoneOrIncompleteAssemblyCommand;
        }

        public virtual void SetSelectFirstDoneOrIncompleteAssemblyCommand(IDbCommand command)
        {
            _selectFirstDoneOrIncompleteAssemblyCommand = command;
        }

        public virtual IDbCommand GetSelectAllByTypeForAgenda()
        {
            return _selectAllByTypeForAgenda;
        }

        public virtual void SetSelectAllByTypeForAgenda(IDbCommand command)
        {
            _selectAllByTypeForAgenda = command;
        }

        public virtual IDbCommand GetUpdateIsFirstAssemblyCommand()
        {
            return _updateIsFirstAssemblyCommand;
        }

        public virtual void SetUpdateIsFirstAssemblyCommand(IDbCommand command)
        {
            _updateIsFirstAssemblyCommand = command;
        }

        public virtual IDbCommand GetSelectByManProcIdByType()
        {
            return _selectByManProcIdByType;
        }

        public virtual void SetSelectByManProcIdByType(IDbCommand command)
        {
            _selectByManProcIdByType = command;
        }

        public virtual IDbCommand GetSelectByManProcIdByTypeByAbsentee()
        {
            return _selectByManProcIdByTypeByAbsentee;
        }

        public virtual void SetSelectByManProcIdByTypeByAbsentee(IDbCommand command)
        {
            _selectByManProcIdByTypeByAbsentee = command;
        }

        /// <summary>
        /// Initialize builds every command except the by-type select, and the second call adds that
        /// one.
        /// </summary>
        public AssemblyDataAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.Initialize();
            this.InitializeSelectByManProcIdByType();
        }

        /// <summary>
        /// This reuses AssemblySelectSql, the same SQL text that Initialize gives
        /// base.SelectCommand, and attaches no parameters.
        /// </summary>
        private void InitializeSelectByManProcIdByType()
        {
            this.SetSelectByManProcIdByType(base.CreateCommand2(StringTable.AssemblySelectSql()));
        }

        private void Initialize()
        {
            // This is a standard ADO.NET table mapping. Rows the provider returns under the
            // default source table name are filled into the DataSet table named by
            // AssemblyTableName, so results must be looked up under that name.
            DataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.AssemblyTableName());
            // SecondaryCommand is a base member. It gets its own SQL text here and no parameters.
            SecondaryCommand = base.CreateCommand2(StringTable.AssemblySecondarySql());
            // The plain select goes to base.SelectCommand and not to the hiding property. The
            // this.SelectCommand assignment below fills a different slot.
            base.SelectCommand = base.CreateCommand2(StringTable.AssemblySelectSql());
            // This assignment, the next two and the DeleteCommand one further down all go to the
            // hiding properties. They store queries in the fields and leave base's insert, update
            // and delete alone.
            this.InsertCommand = base.CreateCommand2(StringTable.AssemblySelectByIdSql());
            this.SelectCommand = base.CreateCommand2(StringTable.AssemblySelectByManProcSql());
            this.UpdateCommand = base.CreateCommand2(StringTable.AssemblySelectByDateSql());
            // These queries, and the IsFirst update, get no parameters here, unlike the base
            // insert and update below.
            this.SetSelectDoneCommand(base.CreateCommand2(StringTable.AssemblySelectDoneSql()));
            this.SetSelectAllByDateCommand(base.CreateCommand2(StringTable.AssemblySelectAllByDateSql()));
            this.SetSelectFirstDoneAssemblyCommand(base.CreateCommand2(StringTable.AssemblySelectFirstDoneSql()));
            this.SetSelectFirstDoneOrIncompleteAssemblyCommand(base.CreateCommand2(StringTable.AssemblySelectFirstDoneOrIncompleteSql()));
            this.DeleteCommand = base.CreateCommand2(StringTable.AssemblySelectAllByDateEndSql());
            this.SetSelectAssembliesForManProcId(base.CreateCommand2(StringTable.AssemblySelectForManProcSql()));
            this.SetSelectAllByTypeForAgenda(base.CreateCommand2(StringTable.AssemblySelectAllByTypeForAgendaSql()));
            this.SetSelectByManProcIdByTypeByAbsentee(base.CreateCommand2(StringTable.AssemblySelectByManProcByTypeByAbsenteeSql()));
            this.SetUpdateIsFirstAssemblyCommand(base.CreateCommand2(StringTable.AssemblyUpdateIsFirstSql()));
            // The insert goes on base.InsertCommand and receives 22 parameters. If the provider
            // binds by position, their order must stay in step with the placeholders in
            // AssemblyInsertSql.
            base.InsertCommand = base.CreateCommand2(StringTable.AssemblyInsertSql());
            // The id parameter comes first in the insert but last in the update.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText638(), DbType.Guid, 0, StringTable.AssemblyIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyNumberParam(), DbType.Int32, 0, StringTable.AssemblyNumberColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDateParam(), DbType.DateTime, 0, StringTable.AssemblyDateColumn());
            // Sizes differ per command. This flag gets 2 here but 0 in the update, Text2 gets 0
            // here but 255 there, and Text4 gets 0 here but 7 there, so editing one list leaves
            // the other unchanged.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlagParam(), DbType.Boolean, 2, StringTable.AssemblyFlagColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText652(), DbType.String, 0, StringTable.AssemblyTextColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyText2Param(), DbType.String, 0, StringTable.AssemblyText2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyText3Param(), DbType.String, 255, StringTable.AssemblyText3Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDate2Param(), DbType.DateTime, 0, StringTable.AssemblyDate2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDate3Param(), DbType.DateTime, 0, StringTable.AssemblyDate3Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDate4Param(), DbType.DateTime, 0, StringTable.AssemblyDate4Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDate5Param(), DbType.DateTime, 0, StringTable.AssemblyDate5Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlag2Param(), DbType.Boolean, 2, StringTable.AssemblyFlag2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyGuid2Param(), DbType.Guid, 0, StringTable.AssemblyGuid2Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyDate6Param(), DbType.DateTime, 0, StringTable.AssemblyDate6Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyText4Param(), DbType.String, 0, StringTable.AssemblyText4Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlag3Param(), DbType.Boolean, 0, StringTable.AssemblyFlag3Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyText5Param(), DbType.String, 0, StringTable.AssemblyText5Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyText6Param(), DbType.String, 0, StringTable.AssemblyText6Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlag4Param(), DbType.Boolean, 0, StringTable.AssemblyFlag4Column());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlag5Param(), DbType.Boolean, 0, StringTable.AssemblyFlag5Column());
            // Flag6 appears only in the insert, and the update carries Flag7 in its place. Both
            // lists hold 22 entries, but not the same columns.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.AssemblyFlag6Param(), DbType.Boolean, 0, StringTable.AssemblyFlag6Column());
            // The update's 22 parameters repeat most of the insert's names and columns in a
            // similar order. The id is the exception and moves to the end.
            base.UpdateCommand = base.CreateCommand2(StringTable.AssemblyUpdateSql());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyNumberParam(), DbType.Int32, 0, StringTable.AssemblyNumberColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDateParam(), DbType.DateTime, 0, StringTable.AssemblyDateColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlagParam(), DbType.Boolean, 0, StringTable.AssemblyFlagColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText652(), DbType.String, 0, StringTable.AssemblyTextColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyText2Param(), DbType.String, 255, StringTable.AssemblyText2Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyText3Param(), DbType.String, 255, StringTable.AssemblyText3Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDate2Param(), DbType.DateTime, 0, StringTable.AssemblyDate2Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDate3Param(), DbType.DateTime, 0, StringTable.AssemblyDate3Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDate4Param(), DbType.DateTime, 0, StringTable.AssemblyDate4Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDate5Param(), DbType.DateTime, 0, StringTable.AssemblyDate5Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlag2Param(), DbType.Boolean, 0, StringTable.AssemblyFlag2Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyGuid2Param(), DbType.Guid, 0, StringTable.AssemblyGuid2Column());
            // Flag7 is bound only by the update and is absent from the insert list.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlag7Param(), DbType.Boolean, 0, StringTable.AssemblyFlag7Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyDate6Param(), DbType.DateTime, 0, StringTable.AssemblyDate6Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyText4Param(), DbType.String, 7, StringTable.AssemblyText4Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlag3Param(), DbType.Boolean, 0, StringTable.AssemblyFlag3Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyText5Param(), DbType.String, 0, StringTable.AssemblyText5Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyText6Param(), DbType.String, 0, StringTable.AssemblyText6Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlag4Param(), DbType.Boolean, 0, StringTable.AssemblyFlag4Column());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.AssemblyFlag5Param(), DbType.Boolean, 0, StringTable.AssemblyFlag5Column());
            // The id is added after all 21 data parameters.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText638(), DbType.Guid, 0, StringTable.AssemblyIdColumn());
            // The delete gets no parameters here, so whatever AssemblyDeleteSql expects is not
            // bound by this class.
            base.DeleteCommand = base.CreateCommand2(StringTable.AssemblyDeleteSql());
            // This is stored through its setter like the queries, with nothing attached.
            this.SetDeleteByManagerProcedureCommand(base.CreateCommand2(StringTable.AssemblyDeleteByManProcSql()));
        }

        /// <summary>
        /// Unlike the stored commands, this asks CreateCommand2 for a command on every call and
        /// binds id to it. It uses the same parameter name that the insert and update use for the
        /// id column. For example, two calls with different ids each return a command carrying its
        /// own id.
        /// </summary>
        public IDbCommand CreateSelectByGuidCommand(Guid id)
        {
            string sql = StringTable.AssemblySelectByGuidSql();
            IDbCommand command = base.CreateCommand2(sql);
            DbAdapterHelper.AddParameter(command, StringTable.LocalText638(), id, DbType.Guid);
            return command;
        }

        /// <summary>
        /// The flag is bound under the AssemblyFlag6Param name, a name that otherwise appears only
        /// in the insert list. The flag goes first and the id second, an order to keep if the SQL
        /// binds by position.
        /// </summary>
        public IDbCommand CreateSelectByFlagAndGuidCommand(bool flag, Guid id)
        {
            string sql = StringTable.AssemblySelectByFlagAndGuidSql();
            IDbCommand command = base.CreateCommand2(sql);
            DbAdapterHelper.AddParameter(command, StringTable.AssemblyFlag6Param(), flag, DbType.Boolean);
            DbAdapterHelper.AddParameter(command, StringTable.LocalText638(), id, DbType.Guid);
            return command;
        }
    }
}
