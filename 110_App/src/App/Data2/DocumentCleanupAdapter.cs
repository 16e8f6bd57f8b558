/*
 * Builds four commands from StringTable text for one connection and exposes them through
 * SelectCommand, InsertCommand, UpdateCommand and DeleteCommand properties, each of which hides
 * the AdapterBase member of the same name. The constructor hands the connection to AdapterBase,
 * then InitializeCommands fills all four slots, so they are set before the object is returned.
 * Unlike the other adapters here, it adds no table mapping, no parameters and no base-class
 * commands.
 */
namespace App.Data2;

using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using App.Resources;
using DataSync;

[ComVisible(true)]
public class DocumentCleanupAdapter : AdapterBase
{
    [AccessedThroughProperty("UpdateManagerProcedure")]
    private IDbCommand updateManagerProcedure;

    [AccessedThroughProperty("DeleteActionStatus")]
    private IDbCommand deleteActionStatus;

    [AccessedThroughProperty("DeleteDocumentArchive")]
    private IDbCommand deleteDocumentArchive;

    [AccessedThroughProperty("DeleteDocumentParamValue")]
    private IDbCommand deleteDocumentParamValue;

    /// <summary>
    /// Declared with new, so code holding the object as AdapterBase reaches the base SelectCommand,
    /// while code holding it as DocumentCleanupAdapter reaches this field. The Synchronized setter
    /// locks on the adapter instance while it assigns, and the getter takes no lock.
    /// </summary>
    public new virtual IDbCommand SelectCommand
    {
        get
        {
            return updateManagerProcedure;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            updateManagerProcedure = value;
        }
    }

    public new virtual IDbCommand InsertCommand
    {
        get
        {
            return deleteActionStatus;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            deleteActionStatus = value;
        }
    }

    public new virtual IDbCommand UpdateCommand
    {
        get
        {
            return deleteDocumentArchive;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            deleteDocumentArchive = value;
        }
    }

    public new virtual IDbCommand DeleteCommand
    {
        get
        {
            return deleteDocumentParamValue;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            deleteDocumentParamValue = value;
        }
    }

    public DocumentCleanupAdapter(ref IDbConnection connection) : base(ref connection)
    {
        this.InitializeCommands();
    }

    private void InitializeCommands()
    {
        this.SelectCommand = this.CreateCommand2(StringTable.UpdateManagerProcedureSql());
        this.InsertCommand = this.CreateCommand2(StringTable.DeleteActionStatusSql());
        this.UpdateCommand = this.CreateCommand2(StringTable.DeleteDocumentArchiveSql());
        this.DeleteCommand = this.CreateCommand2(StringTable.DeleteDocumentParamValueSql());
    }
}
