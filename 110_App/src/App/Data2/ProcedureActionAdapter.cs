/*
 * Configures a data adapter for the ProcedureAction table over one connection. It maps the source
 * table name and sets the AdapterBase select, insert, delete and secondary commands. It stores six
 * more command texts in four hidden properties plus SelectByDocumentIdCommand and CloneCommand. No
 * parameters are attached here, and the base UpdateCommand is not assigned in this class.
 * InitializeCommands fills every slot once, from the constructor.
 */
namespace App.Data2;

using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using App.Resources;
using DataSync;

[ComVisible(true)]
public class ProcedureActionAdapter : AdapterBase
{
    /// <summary>
    /// The attribute strings are metadata only. In this class each field is read and written solely
    /// through the property that returns it, which for this one is SelectCommand.
    /// </summary>
    [AccessedThroughProperty("SelectByProcedureIDCommand")]
    private IDbCommand selectByProcedureIdCommand;

    [AccessedThroughProperty("SelectByActionCommand")]
    private IDbCommand selectByActionCommand;

    [AccessedThroughProperty("SelectByDocumentAndProcedureCommand")]
    private IDbCommand selectByDocumentAndProcedureCommand;

    [AccessedThroughProperty("SelectByDocumentAndActionAndProcedureCommand")]
    private IDbCommand selectByDocumentAndActionAndProcedureCommand;

    [AccessedThroughProperty("SelectByDocumentIDCommand")]
    private IDbCommand selectByDocumentIdCommand;

    [AccessedThroughProperty("CloneCommand")]
    private IDbCommand cloneCommand;

    /// <summary>
    /// Because these four properties are declared with new, a caller holding the adapter as
    /// AdapterBase gets the base commands instead of these. The Synchronized setters lock on the
    /// adapter instance, while the getters read without a lock.
    /// </summary>
    public new virtual IDbCommand SelectCommand
    {
        get
        {
            return selectByProcedureIdCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByProcedureIdCommand = value;
        }
    }

    public new virtual IDbCommand InsertCommand
    {
        get
        {
            return selectByActionCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByActionCommand = value;
        }
    }

    public new virtual IDbCommand UpdateCommand
    {
        get
        {
            return selectByDocumentAndProcedureCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByDocumentAndProcedureCommand = value;
        }
    }

    public new virtual IDbCommand DeleteCommand
    {
        get
        {
            return selectByDocumentAndActionAndProcedureCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByDocumentAndActionAndProcedureCommand = value;
        }
    }

    public virtual IDbCommand SelectByDocumentIdCommand
    {
        get
        {
            return selectByDocumentIdCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            selectByDocumentIdCommand = value;
        }
    }

    public virtual IDbCommand CloneCommand
    {
        get
        {
            return cloneCommand;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            cloneCommand = value;
        }
    }

    public ProcedureActionAdapter(ref IDbConnection connection) : base(ref connection)
    {
        this.InitializeCommands();
    }

    /// <summary>
    /// base.CreateCommand2 and this.CreateCommand2 reach the same method, because this class
    /// declares none of its own.
    /// </summary>
    private void InitializeCommands()
    {
        DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.ProcedureActionTableName());
        // base.SelectCommand, base.InsertCommand and base.DeleteCommand are slots separate from
        // the hidden properties assigned through this, so both sets coexist without overwriting
        // each other.
        base.SelectCommand = this.CreateCommand2(StringTable.ProcedureActionSelectSql());
        SecondaryCommand = base.CreateCommand2(StringTable.ProcedureActionSecondarySql());
        this.SelectCommand = this.CreateCommand2(StringTable.SelectActionsByProcedureIdSql());
        this.InsertCommand = this.CreateCommand2(StringTable.SelectActionsByActionSql());
        this.UpdateCommand = this.CreateCommand2(StringTable.SelectActionsByDocumentAndProcedureSql());
        this.DeleteCommand = this.CreateCommand2(StringTable.SelectActionsByDocumentActionProcedureSql());
        this.SelectByDocumentIdCommand = this.CreateCommand2(StringTable.SelectActionsByDocumentIdSql());
        base.InsertCommand = this.CreateCommand2(StringTable.ProcedureActionInsertSql());
        base.DeleteCommand = this.CreateCommand2(StringTable.ProcedureActionDeleteSql());
        this.CloneCommand = this.CreateCommand2(StringTable.ProcedureActionCloneSql());
    }
}
