/*
 * Configures a data adapter over one connection. It maps the source table to the ManagerProcedure
 * table and sets the AdapterBase select, insert, update, delete and secondary commands. It also
 * adds three more commands through hidden SelectCommand, InsertCommand and UpdateCommand
 * properties. Insert and update get their parameters from two shared static helpers, called in
 * opposite orders for the two commands. InitializeCommands runs once from the constructor, so
 * construction alone builds everything.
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
public class ManagerProcedureAdapter : AdapterBase
{
    [AccessedThroughProperty("SelectByProcedureCommand")]
    private IDbCommand selectByProcedureCommand;

    [AccessedThroughProperty("SelectCountByProcedureCommand")]
    private IDbCommand selectCountByProcedureCommand;

    [AccessedThroughProperty("DeleteAllByManProcId")]
    private IDbCommand deleteAllByManProcId;

    /// <summary>
    /// Hides the base SelectCommand. Inside this class, this.SelectCommand is this field and
    /// base.SelectCommand is the base command, so each assignment must name its slot explicitly, as
    /// InitializeCommands does.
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

    public new virtual IDbCommand InsertCommand
    {
        get
        {
            return selectCountByProcedureCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCountByProcedureCommand = value;
        }
    }

    public new virtual IDbCommand UpdateCommand
    {
        get
        {
            return deleteAllByManProcId;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            deleteAllByManProcId = value;
        }
    }

    public ManagerProcedureAdapter(ref IDbConnection connection) : base(ref connection)
    {
        this.InitializeCommands();
    }

    /// <summary>
    /// Each base.X line and the this.X line with the same name fill two separate slots, so their
    /// relative order does not matter. What matters is that each parameter call comes after the
    /// assignment of the command it targets.
    /// </summary>
    private void InitializeCommands()
    {
        DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.ManagerProcedureTableName());
        SecondaryCommand = this.CreateCommand2(StringTable.ManagerProcedureSecondarySql());
        base.SelectCommand = this.CreateCommand2(StringTable.ManagerProcedureSelectSql());
        this.SelectCommand = this.CreateCommand2(StringTable.SelectManagerProceduresByProcedureSql());
        this.InsertCommand = this.CreateCommand2(StringTable.SelectManagerProcedureCountSql());
        base.InsertCommand = this.CreateCommand2(StringTable.ManagerProcedureInsertSql());
        // Insert receives the two Guid id parameters first and the flag and date parameters after
        // them, while update below gets the reverse order. If the command text binds parameters by
        // position, these call orders must match it.
        ManagerProcedureAdapter.AddIdParameters(base.InsertCommand);
        ManagerProcedureAdapter.AddFlagAndDateParameters(base.InsertCommand);
        base.UpdateCommand = this.CreateCommand2(StringTable.ManagerProcedureUpdateSql());
        ManagerProcedureAdapter.AddFlagAndDateParameters(base.UpdateCommand);
        ManagerProcedureAdapter.AddIdParameters(base.UpdateCommand);
        base.DeleteCommand = this.CreateCommand2(StringTable.ManagerProcedureDeleteSql());
        // This is the same StringTable text that DocumentCleanupAdapter places in its
        // InsertCommand.
        this.UpdateCommand = this.CreateCommand2(StringTable.DeleteActionStatusSql());
    }

    /// <summary>
    /// Adds six parameters, each using its column name as both parameter name and source column:
    /// one string with size 0, three booleans with size 1, and two DateTime values with size 0.
    /// </summary>
    private static void AddFlagAndDateParameters(IDbCommand command)
    {
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureStringColumn(), DbType.String, 0, StringTable.ManagerProcedureStringColumn());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureFlagColumn1(), DbType.Boolean, 1, StringTable.ManagerProcedureFlagColumn1());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureDateColumn1(), DbType.DateTime, 0, StringTable.ManagerProcedureDateColumn1());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureDateColumn2(), DbType.DateTime, 0, StringTable.ManagerProcedureDateColumn2());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureFlagColumn2(), DbType.Boolean, 1, StringTable.ManagerProcedureFlagColumn2());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ManagerProcedureFlagColumn3(), DbType.Boolean, 1, StringTable.ManagerProcedureFlagColumn3());
    }

    private static void AddIdParameters(IDbCommand command)
    {
        DbAdapterHelper.AddSizedParameter(command, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
        DbAdapterHelper.AddSizedParameter(command, StringTable.ProcedureIdColumn(), DbType.Guid, 0, StringTable.ProcedureIdColumn());
    }
}
