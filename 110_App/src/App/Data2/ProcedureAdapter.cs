/*
 * Configures a data adapter for the Procedure table. It maps the source table name and sets the
 * AdapterBase select, insert, update, delete, secondary and write commands. It also adds four more
 * commands through hidden properties. Insert and update share one static list of fourteen column
 * parameters, and each also gets a Guid key bound to the procedure id column, placed first on
 * insert and last on update. InitializeCommands runs once from the constructor and fills every
 * slot before the object is returned.
 */
namespace App.Data2;

using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using App.Data4;
using App.Resources;
using DataSync;

[ComVisible(true)]
public class ProcedureAdapter : AdapterBase
{
    [AccessedThroughProperty("SelectByProcedureCommand")]
    private IDbCommand selectByProcedureCommand;

    [AccessedThroughProperty("CopyActionsCommand")]
    private IDbCommand copyActionsCommand;

    [AccessedThroughProperty("SelectCountCommand")]
    private IDbCommand selectCountCommand;

    [AccessedThroughProperty("SelectByProcedureIdAndPriorityCommand")]
    private IDbCommand selectByProcedureIdAndPriorityCommand;

    /// <summary>
    /// Hides the base SelectCommand, so which command a caller gets depends on the static type it
    /// holds the adapter as. The setter locks on the instance through
    /// MethodImplOptions.Synchronized.
    /// </summary>
    public new virtual IDbCommand SelectCommand
    {
        get
        {
            return selectByProcedureCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByProcedureCommand = value;
        }
    }

    /// <summary>
    /// Holds the command built from ProcedureCopyActionsSql. The row insert lives in
    /// base.InsertCommand, so parameter code must name base.InsertCommand to reach it.
    /// </summary>
    public new virtual IDbCommand InsertCommand
    {
        get
        {
            return copyActionsCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            copyActionsCommand = value;
        }
    }

    public new virtual IDbCommand UpdateCommand
    {
        get
        {
            return selectCountCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCountCommand = value;
        }
    }

    public new virtual IDbCommand DeleteCommand
    {
        get
        {
            return selectByProcedureIdAndPriorityCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByProcedureIdAndPriorityCommand = value;
        }
    }

    public ProcedureAdapter(ref IDbConnection connection) : base(ref connection)
    {
        this.InitializeCommands();
    }

    private void InitializeCommands()
    {
        DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.ProcedureTableName());
        base.SelectCommand = this.CreateCommand2(StringTable.ProcedureSelectSql());
        SecondaryCommand = base.CreateCommand2(StringTable.ProcedureSecondarySql());
        this.SelectCommand = this.CreateCommand2(StringTable.ProcedureSelectByProcedureSql());
        this.UpdateCommand = this.CreateCommand2(StringTable.ProcedureSelectCountSql());
        this.DeleteCommand = this.CreateCommand2(StringTable.ProcedureSelectByPrioritySql());
        base.InsertCommand = this.CreateCommand2(StringTable.ProcedureInsertSql());
        // The key parameter goes ahead of the shared list. Insert's parameter order is therefore
        // the procedure id followed by the fourteen from AddProcedureParameters.
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
        ProcedureAdapter.AddProcedureParameters(base.InsertCommand);
        base.UpdateCommand = this.CreateCommand2(StringTable.ProcedureUpdateSql());
        ProcedureAdapter.AddProcedureParameters(base.UpdateCommand);
        // Update's key uses the parameter name OriginalProcedureIdParam but still takes
        // ProcedureIdColumn as its source column, and it comes after the shared list. If the text
        // binds by position, it must list the key last.
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.OriginalProcedureIdParam(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
        base.DeleteCommand = this.CreateCommand2(StringTable.ProcedureDeleteSql());
        this.WriteCommand = base.CreateCommand2(StringTable.ProcedureWriteSql());
        // The hidden InsertCommand is filled last. It is a different slot from base.InsertCommand,
        // so this assignment leaves the insert command and its parameters intact.
        this.InsertCommand = this.CreateCommand2(StringTable.ProcedureCopyActionsSql());
    }

    /// <summary>
    /// Adds fourteen columns in a fixed order, each with the same string as parameter name and
    /// source column. Text columns take size 255 or 0, the priority Int16 takes 2 and booleans take
    /// 1. The three Int64 columns go through AddFullParameterNoValue with input direction and
    /// DataRowVersion.Current instead.
    /// </summary>
    private static void AddProcedureParameters(IDbCommand command)
    {
        DbAdapterHelper.AddSizedParameter(command, StringTable.CachedString742(), DbType.Guid, 0, StringTable.CachedString742());
        DbAdapterHelper.AddSizedParameter(command, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureStringColumn1(), DbType.String, 0, StringTable.ProcedureStringColumn1());
        DbAdapterHelper.AddFullParameterNoValue(command, StringTable.ProcedureLongColumn1(), DbType.Int64, 0, ParameterDirection.Input, false, 10, 0, StringTable.ProcedureLongColumn1(), DataRowVersion.Current);
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedurePriorityColumn(), DbType.Int16, 2, StringTable.ProcedurePriorityColumn());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureStringColumn2(), DbType.String, 0, StringTable.ProcedureStringColumn2());
        DbAdapterHelper.AddSizedParameter(command, StringTable.EnabledColumn(), DbType.Boolean, 1, StringTable.EnabledColumn());
        DbAdapterHelper.AddSizedParameter(command, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureStringColumn3(), DbType.String, 255, StringTable.ProcedureStringColumn3());
        DbAdapterHelper.AddFullParameterNoValue(command, StringTable.ProcedureLongColumn2(), DbType.Int64, 0, ParameterDirection.Input, false, 10, 0, StringTable.ProcedureLongColumn2(), DataRowVersion.Current);
        DbAdapterHelper.AddFullParameterNoValue(command, StringTable.ProcedureLongColumn3(), DbType.Int64, 0, ParameterDirection.Input, false, 10, 0, StringTable.ProcedureLongColumn3(), DataRowVersion.Current);
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureStringColumn4(), DbType.String, 255, StringTable.ProcedureStringColumn4());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureStringColumn5(), DbType.String, 255, StringTable.ProcedureStringColumn5());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureFlagColumn(), DbType.Boolean, 1, StringTable.ProcedureFlagColumn());
    }
}
