/*
 * Creates the commands for one dataset table and stores them in the base adapter's own command
 * slots, because this class declares no hiding properties. The insert and update share three
 * parameters, and a separate lookup command is kept in a public field. The constructor calls
 * InitCommands once the base constructor has run.
 */
#pragma warning disable 1591

namespace App.Data2 {
    
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ItemAdapter : global::DataSync.AdapterBase {
        
        internal global::System.Data.IDbCommand lookupCommand;
        
        public global::System.Data.IDbCommand ItemLookupCommand;
        
        public ItemAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            this.InitCommands();
        }
        
        /// <summary>
        /// Because this class hides nothing, `this.SelectCommand` and the others resolve to the
        /// base members, so these writes land in the base slots.
        /// </summary>
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.aRX());
            this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16284());
            this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16285());
            this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16286());
            // Each parameter call passes two different strings, for example Wz() and
            // CachedString16287(). The string parameter is sized 255; the Guid and Boolean ones
            // get 0.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.Wz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16287());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.CachedString16288(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.CachedString16289());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.InsertCommand, global::App.Resources.StringTable.CachedString16290(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16291());
            // The update binds the same three parameters with the same types and sizes but puts
            // the Guid one last. With OleDb, parameters bind by position, so this order must
            // follow the placeholders in the update text.
            this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16292());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.CachedString16288(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.CachedString16289());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.CachedString16290(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CachedString16291());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.UpdateCommand, global::App.Resources.StringTable.Wz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16287());
            // ItemLookupCommand and the delete command below get no parameters here.
            this.ItemLookupCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16293());
            this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16294());
        }
    }
}

#pragma warning restore 1591
