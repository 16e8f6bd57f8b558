/*
 * Builds the database commands for one dataset table, once per instance. It sets the base
 * adapter's select, secondary, insert, update and delete commands, and six more commands that it
 * keeps in its own fields and exposes through properties. Four of those properties reuse the base
 * names with `new`. Code holding the adapter as this type therefore reaches the extra commands,
 * while code going through the base type reaches the ones set on base. The constructor runs
 * InitCommands right after the base constructor, and the count command's text is chosen by
 * connection kind. Two factory methods build a fresh parameterized select on each call.
 */
#pragma warning disable 1591

namespace App.Data2 {
    
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class CaseBookDocumentAdapter : global::DataSync.AdapterBase {
        
        /// <summary>
        /// Backs the SelectCommand property declared here. InitCommands fills it with a command
        /// that is separate from base.SelectCommand.
        /// </summary>
        private global::System.Data.IDbCommand _selectByManprocIdCommand;
        
        /// <summary>
        /// Backs the InsertCommand property declared here. It holds a command built from its own
        /// text with no parameters, unlike base.InsertCommand, which gets eleven.
        /// </summary>
        private global::System.Data.IDbCommand _selectByCasebookDocIdCommand;
        
        /// <summary>
        /// Backs the UpdateCommand property declared here. InitCommands fills it from its own text
        /// and adds no parameters.
        /// </summary>
        private global::System.Data.IDbCommand _selectDocumentByDateAndManProcId;
        
        /// <summary>
        /// Backs the DeleteCommand property declared here. It is independent of base.DeleteCommand,
        /// which InitCommands sets separately from a different text.
        /// </summary>
        private global::System.Data.IDbCommand _selectCaseBookCourtDocMaxDate;
        
        /// <summary>
        /// Filled in InitCommands with a command that has no parameters. It is reached only through
        /// SelectByManprocIdAndCaseBookDocIdCommand.
        /// </summary>
        private global::System.Data.IDbCommand _selectByManprocIdAndCaseBookDocIdCommand;

        /// <summary>
        /// Filled only when the connection kind is OleDb or Npgsql. For any other kind it keeps its
        /// default null.
        /// </summary>
        private global::System.Data.IDbCommand _SelectCountByManprocId;

        /// <summary>
        /// Hides the base SelectCommand. Through this type it reads and writes the private field,
        /// while base.SelectCommand, set in InitCommands from another text, stays a separate
        /// command. The setter is marked Synchronized, so it runs under a lock on the adapter
        /// instance; the getter takes no lock.
        /// </summary>
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._selectByManprocIdCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectByManprocIdCommand = value;
            }
        }
        
        /// <summary>
        /// Hides the base InsertCommand in the same way. On this type, `InsertCommand` returns the
        /// parameterless command from CachedString16303, not the eleven-parameter insert stored on
        /// base.
        /// </summary>
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._selectByCasebookDocIdCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectByCasebookDocIdCommand = value;
            }
        }
        
        /// <summary>
        /// Hides the base UpdateCommand. The update with eleven parameters lives only on
        /// base.UpdateCommand; this property returns the command from CachedString16305.
        /// </summary>
        public new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this._selectDocumentByDateAndManProcId;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectDocumentByDateAndManProcId = value;
            }
        }
        
        /// <summary>
        /// Hides the base DeleteCommand. Read through this type it gives the command from
        /// CachedString16306; read through the base type it gives the one from CachedString16301.
        /// </summary>
        public new virtual global::System.Data.IDbCommand DeleteCommand {
            get {
                return this._selectCaseBookCourtDocMaxDate;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectCaseBookCourtDocMaxDate = value;
            }
        }
        
        /// <summary>
        /// A new property with no base counterpart. It has the same synchronized setter as the
        /// hiding properties above.
        /// </summary>
        public virtual global::System.Data.IDbCommand SelectByManprocIdAndCaseBookDocIdCommand {
            get {
                return this._selectByManprocIdAndCaseBookDocIdCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectByManprocIdAndCaseBookDocIdCommand = value;
            }
        }
        
        /// <summary>
        /// May be null: InitCommands assigns it only for OleDb and Npgsql connections, so reading
        /// it on any other connection kind returns null.
        /// </summary>
        public virtual global::System.Data.IDbCommand SelectCountByManprocIdCommand {
            get {
                return this._SelectCountByManprocId;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._SelectCountByManprocId = value;
            }
        }
        
        #pragma warning disable 0109
        /// <summary>
        /// The base constructor runs first and receives the connection by reference. InitCommands
        /// is called only after that, because it reads DataAdapter and Connection from the base.
        /// </summary>
        public CaseBookDocumentAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            this.InitCommands();
        }
        
        /// <summary>
        /// Fills the command slots in a fixed sequence: table mapping, then the base commands, then
        /// the hiding properties, then the count command. Base slots are written through `base.`
        /// and this type's properties through `this.`. Swapping the prefix on an assignment would
        /// overwrite the other slot instead.
        /// </summary>
        private void InitCommands() {
            // Maps the source table name from ui() to the dataset table name from arb(). The other
            // adapters here pass the same ui() source name, so only the dataset name differs
            // between them.
            this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.arb());
            base.SelectCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16295());
            // SecondaryCommand has no hiding property in this class, so this sets the base member;
            // no parameters are added.
            this.SecondaryCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16296());
            // The insert gets eleven parameters. Each call passes the same string as both the name
            // and the last argument. Only Ks and aQV are sized 255; the rest, including the string
            // aQu, get 0.
            base.InsertCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16297());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.BEB(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.BEB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.aQt(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.aQt());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.aQU(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.aQU());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.aQu(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.aQu());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.aQV(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.aQV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16298(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16298());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16283(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16283());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString16299(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16299());
            // The update binds the same eleven names with the same types and sizes, but moves BEB
            // and CachedString747 to the end. OleDb binds parameters by position, so this order
            // must match the placeholders in the update text, not the insert's order.
            base.UpdateCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16300());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Ks(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Ks());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.aQt(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.aQt());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.aQU(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.aQU());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.aQu(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.aQu());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.aQV(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.aQV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16298(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16298());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16283(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16283());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString16299(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16299());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.BEB(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.BEB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
            // The base delete command gets no parameters here.
            base.DeleteCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16301());
            // From here on, assignments go through the hiding properties and fill this type's
            // private fields, not the base slots set above.
            this.SelectCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16302());
            this.InsertCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16303());
            this.SelectByManprocIdAndCaseBookDocIdCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16304());
            this.UpdateCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16305());
            this.DeleteCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16306());
            // The count command's text depends on the provider. For OleDb it takes one text and
            // returns early, so the second check is skipped. For Npgsql it takes another text. Any
            // other connection kind leaves SelectCountByManprocIdCommand null.
            if (global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.OleDb) {
                this.SelectCountByManprocIdCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16307());
                return;
            }
            if (global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.Npgsql) {
                this.SelectCountByManprocIdCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16308());
            }
        }
        
        /// <summary>
        /// Returns a new command on every call, built by joining three fragments, with a Guid
        /// parameter named by LocalText649() holding manprocId. Nothing is stored on the adapter.
        /// Only the first fragment differs from CreateSelectByCaseBookCommand.
        /// </summary>
        public global::System.Data.IDbCommand CreateSelectByManprocIdCommand(global::System.Guid manprocId) {
            global::System.Text.StringBuilder sql = new global::System.Text.StringBuilder();
            sql.Append(global::App.Resources.StringTable.CachedString16309());
            sql.Append(global::App.Resources.StringTable.cQS());
            sql.Append(global::App.Resources.StringTable.CachedString16310());
            global::System.Data.IDbCommand cmd = base.CreateCommand2(sql.ToString());
            // The id is bound as a parameter rather than appended to the text, so the SQL string
            // is the same for every manprocId.
            global::App.Data4.DbAdapterHelper.AddParameter(cmd, global::App.Resources.StringTable.LocalText649(), manprocId, global::System.Data.DbType.Guid);
            return cmd;
        }
        
        /// <summary>
        /// Same shape as CreateSelectByManprocIdCommand, with a different first fragment and the
        /// same shared tail and Guid parameter. For example, two calls with the same manprocId
        /// return two separate command objects.
        /// </summary>
        public global::System.Data.IDbCommand CreateSelectByCaseBookCommand(global::System.Guid manprocId) {
            global::System.Text.StringBuilder sql = new global::System.Text.StringBuilder();
            sql.Append(global::App.Resources.StringTable.CachedString16311());
            sql.Append(global::App.Resources.StringTable.cQS());
            sql.Append(global::App.Resources.StringTable.CachedString16310());
            global::System.Data.IDbCommand cmd = base.CreateCommand2(sql.ToString());
            global::App.Data4.DbAdapterHelper.AddParameter(cmd, global::App.Resources.StringTable.LocalText649(), manprocId, global::System.Data.DbType.Guid);
            return cmd;
        }
    }
}

#pragma warning restore 1591
