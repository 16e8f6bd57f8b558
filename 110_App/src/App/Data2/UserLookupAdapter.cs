/*
 * Configures a data adapter for the User table on one connection. It adds a source-to-User table
 * mapping and sets the AdapterBase secondary, select, insert, update and delete commands. It also
 * builds six lookup commands, stored in four hidden properties and two extra ones. Only the insert
 * and update commands receive parameters, added inline rather than through a shared helper, and
 * the two lists differ in length and order. InitializeCommands sets everything during
 * construction.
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
public class UserLookupAdapter : AdapterBase
{
    /// <summary>
    /// Lookup commands are kept in these fields: by code behind SelectCommand, by access behind
    /// InsertCommand, by email behind UpdateCommand, and by access and email behind DeleteCommand.
    /// The last two sit behind properties of their own names.
    /// </summary>
    [AccessedThroughProperty("SelectCommandByCode")]
    private IDbCommand selectCommandByCode;

    [AccessedThroughProperty("SelectCommandByAccess")]
    private IDbCommand selectCommandByAccess;

    [AccessedThroughProperty("SelectCommandByEmail")]
    private IDbCommand selectCommandByEmail;

    [AccessedThroughProperty("SelectCommandByAccessAndEmail")]
    private IDbCommand selectCommandByAccessAndEmail;

    [AccessedThroughProperty("SelectCommandByINNAndEmail")]
    private IDbCommand selectCommandByInnAndEmail;

    [AccessedThroughProperty("SelectCommandByOGRNAndEmail")]
    private IDbCommand selectCommandByOgrnAndEmail;

    /// <summary>
    /// Passes the connection by reference to AdapterBase, then builds every command, so all slots
    /// are assigned when the constructor returns.
    /// </summary>
    public UserLookupAdapter(ref IDbConnection connection) : base(ref connection)
    {
        this.InitializeCommands();
    }

    /// <summary>
    /// As a new member, this is reached only through a reference typed as UserLookupAdapter;
    /// through AdapterBase the base SelectCommand applies. The Synchronized setter locks on this
    /// instance, and the getter does not.
    /// </summary>
    public new virtual IDbCommand SelectCommand
    {
        get
        {
            return selectCommandByCode;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByCode = value;
        }
    }

    public new virtual IDbCommand InsertCommand
    {
        get
        {
            return selectCommandByAccess;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByAccess = value;
        }
    }

    public new virtual IDbCommand UpdateCommand
    {
        get
        {
            return selectCommandByEmail;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByEmail = value;
        }
    }

    public new virtual IDbCommand DeleteCommand
    {
        get
        {
            return selectCommandByAccessAndEmail;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByAccessAndEmail = value;
        }
    }

    /// <summary>
    /// Has no AdapterBase counterpart, so it is reachable only through a UserLookupAdapter
    /// reference.
    /// </summary>
    public virtual IDbCommand SelectCommandByInnAndEmail
    {
        get
        {
            return selectCommandByInnAndEmail;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByInnAndEmail = value;
        }
    }

    public virtual IDbCommand SelectCommandByOgrnAndEmail
    {
        get
        {
            return selectCommandByOgrnAndEmail;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectCommandByOgrnAndEmail = value;
        }
    }

    private void InitializeCommands()
    {
        // Adds the table mapping before any command is built.
        DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.UserTableName());
        SecondaryCommand = this.CreateCommand2(StringTable.UserSecondarySql());
        base.SelectCommand = this.CreateCommand2(StringTable.UserSelectSql());
        this.SelectCommand = this.CreateCommand2(StringTable.SelectUserByCodeSql());
        this.InsertCommand = this.CreateCommand2(StringTable.SelectUserByAccessSql());
        this.UpdateCommand = this.CreateCommand2(StringTable.SelectUserByEmailSql());
        // Here DeleteCommand holds the lookup by access and email. The base delete command is
        // assigned separately at the end.
        this.DeleteCommand = this.CreateCommand2(StringTable.SelectUserByAccessAndEmailSql());
        this.SelectCommandByInnAndEmail = this.CreateCommand2(StringTable.SelectUserByInnAndEmailSql());
        this.SelectCommandByOgrnAndEmail = this.CreateCommand2(StringTable.SelectUserByOgrnAndEmailSql());
        // Insert takes twelve parameters with the user id first. Sizes are 20 and 50 for
        // LocalText702 and LocalText703, 255 for UserStringColumn2 and the name, and 0 for the
        // rest, including the Int32, DateTime and Guid columns.
        base.InsertCommand = this.CreateCommand2(StringTable.UserInsertSql());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserIdColumn(), DbType.Guid, 0, StringTable.UserIdColumn());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserStringColumn1(), DbType.String, 0, StringTable.UserStringColumn1());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserStringColumn2(), DbType.String, 255, StringTable.UserStringColumn2());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText702(), DbType.String, 20, StringTable.LocalText702());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText703(), DbType.String, 50, StringTable.LocalText703());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString773(), DbType.Int32, 0, StringTable.CachedString773());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserDateColumn1(), DbType.DateTime, 0, StringTable.UserDateColumn1());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserDateColumn2(), DbType.DateTime, 0, StringTable.UserDateColumn2());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserIntColumn1(), DbType.Int32, 0, StringTable.UserIntColumn1());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserIntColumn2(), DbType.Int32, 0, StringTable.UserIntColumn2());
        DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.UserGuidColumn(), DbType.Guid, 0, StringTable.UserGuidColumn());
        // Update takes thirteen parameters: the same eleven non-key columns in the same order as
        // insert, then UserStringColumn3, which insert does not set, and the user id last. If the
        // command text binds by position, its placeholders must follow this order.
        base.UpdateCommand = this.CreateCommand2(StringTable.UserUpdateSql());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserStringColumn1(), DbType.String, 0, StringTable.UserStringColumn1());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserStringColumn2(), DbType.String, 255, StringTable.UserStringColumn2());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText702(), DbType.String, 20, StringTable.LocalText702());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText703(), DbType.String, 50, StringTable.LocalText703());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString773(), DbType.Int32, 0, StringTable.CachedString773());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserDateColumn1(), DbType.DateTime, 0, StringTable.UserDateColumn1());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserDateColumn2(), DbType.DateTime, 0, StringTable.UserDateColumn2());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserIntColumn1(), DbType.Int32, 0, StringTable.UserIntColumn1());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.NameColumn(), DbType.String, 255, StringTable.NameColumn());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserIntColumn2(), DbType.Int32, 0, StringTable.UserIntColumn2());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserGuidColumn(), DbType.Guid, 0, StringTable.UserGuidColumn());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserStringColumn3(), DbType.String, 0, StringTable.UserStringColumn3());
        DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.UserIdColumn(), DbType.Guid, 0, StringTable.UserIdColumn());
        // No parameters are attached to the delete command in this class.
        base.DeleteCommand = this.CreateCommand2(StringTable.UserDeleteSql());
    }
}
