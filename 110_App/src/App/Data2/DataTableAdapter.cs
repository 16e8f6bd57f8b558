/*
 * Builds the database commands that a sync adapter uses for one table. On construction it maps a
 * table name and creates select, insert, update, delete, write and refresh commands through
 * CreateCommand2 from string-table entries. It then attaches typed parameters to the insert,
 * update and delete commands. One shared list of amount columns feeds both insert and update
 * through AddAmountParameters, so both bind the same 62 Double parameters. All setup runs once
 * inside the constructor, so no later initialization call is needed.
 */
namespace App.Data2 {
    using System;
    
    
    /// <summary>
    /// ComVisible(true) exposes the public members, including the five command fields, to COM
    /// clients.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DataTableAdapter : global::DataSync.AdapterBase {
        
        /// <summary>
        /// InitializeCommands assigns this field, along with the other four, during construction.
        /// </summary>
        public global::System.Data.IDbCommand SelectCommand;
        
        public global::System.Data.IDbCommand InsertCommand;
        
        public global::System.Data.IDbCommand UpdateCommand;
        
        public global::System.Data.IDbCommand DeleteCommand;
        
        public global::System.Data.IDbCommand RefreshCommand;
        
        /// <summary>
        /// The connection reaches the base constructor by reference before InitializeCommands runs,
        /// so every CreateCommand2 call happens after the base constructor has completed.
        /// </summary>
        public DataTableAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            this.InitializeCommands();
        }
        
        /// <summary>
        /// Returns a new array of 62 column names in a fixed order on every call. Because insert
        /// and update both draw on this one list, adding or removing an entry changes both commands
        /// together.
        /// </summary>
        private static string[] AmountColumns() {
            return new string[] {
                global::App.Resources.StringTable.CachedString11194(),
                global::App.Resources.StringTable.CachedString11195(),
                global::App.Resources.StringTable.CachedString11196(),
                global::App.Resources.StringTable.CachedString11197(),
                global::App.Resources.StringTable.CachedString11198(),
                global::App.Resources.StringTable.CachedString11199(),
                global::App.Resources.StringTable.CachedString11200(),
                global::App.Resources.StringTable.CachedString11201(),
                global::App.Resources.StringTable.CachedString11202(),
                global::App.Resources.StringTable.CachedString11203(),
                global::App.Resources.StringTable.CachedString11204(),
                global::App.Resources.StringTable.CachedString11205(),
                global::App.Resources.StringTable.CachedString11206(),
                global::App.Resources.StringTable.CachedString11208(),
                global::App.Resources.StringTable.CachedString11209(),
                global::App.Resources.StringTable.CachedString11210(),
                global::App.Resources.StringTable.CachedString11211(),
                global::App.Resources.StringTable.CachedString11213(),
                global::App.Resources.StringTable.CachedString11215(),
                global::App.Resources.StringTable.CachedString11216(),
                global::App.Resources.StringTable.CachedString11217(),
                global::App.Resources.StringTable.CachedString11218(),
                global::App.Resources.StringTable.CachedString11219(),
                global::App.Resources.StringTable.CachedString11220(),
                global::App.Resources.StringTable.CachedString11221(),
                global::App.Resources.StringTable.CachedString11222(),
                global::App.Resources.StringTable.CachedString11223(),
                global::App.Resources.StringTable.CachedString11224(),
                global::App.Resources.StringTable.CachedString11225(),
                global::App.Resources.StringTable.CachedString11226(),
                global::App.Resources.StringTable.CachedString11227(),
                global::App.Resources.StringTable.CachedString11228(),
                global::App.Resources.StringTable.CachedString11229(),
                global::App.Resources.StringTable.CachedString11230(),
                global::App.Resources.StringTable.CachedString11231(),
                global::App.Resources.StringTable.CachedString11232(),
                global::App.Resources.StringTable.CachedString11234(),
                global::App.Resources.StringTable.CachedString11235(),
                global::App.Resources.StringTable.CachedString11236(),
                global::App.Resources.StringTable.CachedString11237(),
                global::App.Resources.StringTable.CachedString11239(),
                global::App.Resources.StringTable.CachedString11240(),
                global::App.Resources.StringTable.CachedString11241(),
                global::App.Resources.StringTable.CachedString11242(),
                global::App.Resources.StringTable.CachedString11243(),
                global::App.Resources.StringTable.CachedString11244(),
                global::App.Resources.StringTable.CachedString11245(),
                global::App.Resources.StringTable.CachedString11246(),
                global::App.Resources.StringTable.CachedString11247(),
                global::App.Resources.StringTable.CachedString11248(),
                global::App.Resources.StringTable.CachedString11250(),
                global::App.Resources.StringTable.CachedString11251(),
                global::App.Resources.StringTable.CachedString11252(),
                global::App.Resources.StringTable.CachedString11253(),
                global::App.Resources.StringTable.CachedString11254(),
                global::App.Resources.StringTable.CachedString11255(),
                global::App.Resources.StringTable.CachedString11256(),
                global::App.Resources.StringTable.CachedString11257(),
                global::App.Resources.StringTable.CachedString11258(),
                global::App.Resources.StringTable.CachedString11259(),
                global::App.Resources.StringTable.CachedString16442(),
                global::App.Resources.StringTable.CachedString16443()
            };
        }
        
        /// <summary>
        /// Adds one Double input parameter per amount column, in AmountColumns order, with size 0,
        /// the flag true, the fixed settings 18 and 2, and DataRowVersion.Current. The column name
        /// serves as both the parameter name and the source column.
        /// </summary>
        private static void AddAmountParameters(global::System.Data.IDbCommand command) {
            foreach (string column in AmountColumns()) {
                global::App.Data4.DbAdapterHelper.AddFullParameterNoValue(command, column, global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, ((byte)(18)), ((byte)(2)), column, global::System.Data.DataRowVersion.Current);
            }
        }
        
        /// <summary>
        /// DebuggerStepThrough makes the debugger step over this method instead of into it.
        /// </summary>
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeCommands() {
            // Adds a table mapping from the first string-table name to the second, before any
            // command is created.
            DataAdapter.TableMappings.Add(global::App.Resources.StringTable.CachedString2149(), global::App.Resources.StringTable.CachedString4547());
            // SecondaryCommand receives no parameters in this method.
            this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16434());
            this.set_SelectCommand(this.CreateCommand2(global::App.Resources.StringTable.CachedString16435()));
            // These three field assignments receive no parameters in this method. The
            // parameterized insert, update and delete commands are assigned later through
            // set_InsertCommand, set_UpdateCommand and set_DeleteCommand.
            this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16436());
            this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16437());
            this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16438());
            // This is the SelectCommand field's only assignment, separate from the
            // set_SelectCommand call above. It must stay before the next line, which reads
            // SelectCommand.CommandText; while the field is still null, that read would throw a
            // NullReferenceException.
            this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16439());
            // The insert command reuses the CommandText of the SelectCommand field instead of
            // taking its own string-table entry.
            this.set_InsertCommand(this.CreateCommand2(SelectCommand.CommandText));
            // Insert parameters go in this order: CachedString16440 as Guid, CachedString16420 as
            // Guid, CachedString16441 as DateTime, then the 62 amount columns, for 65 in all. Each
            // name doubles as its own source column.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_InsertCommand(), global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_InsertCommand(), global::App.Resources.StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16420());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_InsertCommand(), global::App.Resources.StringTable.CachedString16441(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.CachedString16441());
            AddAmountParameters(this.get_InsertCommand());
            // Update gets its own command text, unlike insert, which copied the select text.
            this.set_UpdateCommand(this.CreateCommand2(global::App.Resources.StringTable.CachedString16444()));
            // Update binds CachedString16420 and CachedString16441 first, then the amounts, and
            // CachedString16440 last. That is also 65 parameters, but CachedString16440 moves from
            // first place to last compared with insert. If the update text binds by position, keep
            // it in step with this order.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_UpdateCommand(), global::App.Resources.StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16420());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_UpdateCommand(), global::App.Resources.StringTable.CachedString16441(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.CachedString16441());
            AddAmountParameters(this.get_UpdateCommand());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_UpdateCommand(), global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            // Delete takes a single Guid parameter, CachedString16440, the same name that opens
            // the insert list and closes the update list.
            this.set_DeleteCommand(this.CreateCommand2(global::App.Resources.StringTable.CachedString16445()));
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.get_DeleteCommand(), global::App.Resources.StringTable.CachedString16440(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16440());
            // The write and refresh commands receive no parameters here, so any values they need
            // must come from their command text or from elsewhere.
            this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16446());
            this.RefreshCommand = this.CreateCommand2(global::App.Resources.StringTable.CachedString16447());
        }
    }
}
