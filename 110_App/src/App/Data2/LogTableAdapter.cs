/*
 * Builds two table adapters on DataSync.AdapterBase. Constructing either one over a connection
 * maps a source table name to a data-set table and creates all of its commands through
 * CreateCommand2, using texts read from StringTable. Each class declares new SelectCommand,
 * InsertCommand, UpdateCommand and DeleteCommand properties that hide the inherited ones and are
 * backed by private fields. Inside the class, assignments through this therefore land in those
 * fields, while assignments through base reach the AdapterBase slots. The log adapter picks two of
 * its command texts by whether the connection is OleDb. The mail registry adapter splits setup
 * into one private method per command and attaches typed parameters to its base insert and update
 * commands and to the command behind its own SelectCommand.
 */
namespace App.Data2 {
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Runtime.InteropServices;
    using App.Data4;
    using App.Resources;

    /// <summary>
    /// ComVisible(true) exposes this adapter's public members to COM. Its hiding command properties
    /// and the earliest-row accessors are internal, so COM clients and other assemblies reach only
    /// the inherited members.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LogTableAdapter : DataSync.AdapterBase {
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectByTypeCommand")]
        private System.Data.IDbCommand selectByTypeCommand;

        /// <summary>
        /// Holds the command returned by the hiding InsertCommand property. InitializeCommands
        /// fills it with one of two texts, depending on whether the connection is OleDb.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("selectAllByFilterCommand")]
        private System.Data.IDbCommand selectAllByFilterCommand;

        /// <summary>
        /// Holds the command returned by the hiding UpdateCommand property. It is created once from
        /// CachedString16532 and gets no parameters.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("selectLogRowsCountCommand")]
        private System.Data.IDbCommand selectLogRowsCountCommand;
        
        /// <summary>
        /// Holds the command returned by the hiding DeleteCommand property. It is created once from
        /// CachedString16533 and gets no parameters.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("selectAllWithInfoCommand")]
        private System.Data.IDbCommand selectAllWithInfoCommand;
        
        /// <summary>
        /// No property wraps this field. It is reached only through GetSelectEarliestCommand and
        /// SetSelectEarliestCommand.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("selectEarliest")]
        private System.Data.IDbCommand selectEarliestCommand;

        /// <summary>
        /// Hides AdapterBase.SelectCommand. Code holding a LogTableAdapter-typed reference reads
        /// selectByTypeCommand, while code holding an AdapterBase reference, and base.SelectCommand
        /// inside this class, reaches the inherited command. Hiding is resolved by the static type
        /// of the reference, not by virtual dispatch, so the two never stand in for each other.
        /// </summary>
        internal new virtual System.Data.IDbCommand SelectCommand {
            get {
                return this.selectByTypeCommand;
            }
            // Synchronized makes the setter take a lock on this instance for the assignment. The
            // getter reads the field without that lock.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectByTypeCommand = value;
            }
        }

        /// <summary>
        /// Hides the inherited InsertCommand and is backed by selectAllByFilterCommand.
        /// InitializeCommands writes both this property and base.InsertCommand, and only the base
        /// one receives parameters.
        /// </summary>
        internal new virtual System.Data.IDbCommand InsertCommand {
            get {
                return this.selectAllByFilterCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectAllByFilterCommand = value;
            }
        }

        /// <summary>
        /// Hides the inherited UpdateCommand and is backed by selectLogRowsCountCommand. The
        /// inherited UpdateCommand is not assigned by this class.
        /// </summary>
        internal new virtual System.Data.IDbCommand UpdateCommand {
            get {
                return this.selectLogRowsCountCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectLogRowsCountCommand = value;
            }
        }

        /// <summary>
        /// Hides the inherited DeleteCommand and is backed by selectAllWithInfoCommand.
        /// </summary>
        internal new virtual System.Data.IDbCommand DeleteCommand {
            get {
                return this.selectAllWithInfoCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectAllWithInfoCommand = value;
            }
        }

        /// <summary>
        /// A getter and setter method pair stands in for a property here. The setter locks on the
        /// instance like the property setters do, and the getter does not.
        /// </summary>
        internal virtual System.Data.IDbCommand GetSelectEarliestCommand() {
            return this.selectEarliestCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal virtual void SetSelectEarliestCommand(System.Data.IDbCommand command) {
            this.selectEarliestCommand = command;
        }

        /// <summary>
        /// The connection is passed by ref, so any reassignment made by the base constructor
        /// reaches the caller's variable. InitializeCommands dereferences DataAdapter and passes
        /// Connection to GetConnectionKind, so both must be ready once the base constructor
        /// returns.
        /// </summary>
        public LogTableAdapter(ref System.Data.IDbConnection connection) : 
                base(ref connection) {
            InitializeCommands();
        }

        private void InitializeCommands() {
            // Maps source table ui() to aQZ(), so filled rows land in that data-set table. The
            // other two adapters map the same ui() source name to a different table each.
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aQZ());
            // Assigned through base, so this is the inherited SelectCommand that AdapterBase sees,
            // not selectByTypeCommand.
            base.SelectCommand = this.CreateCommand2(StringTable.CachedString16528());
            this.SecondaryCommand = this.CreateCommand2(StringTable.CachedString16529());
            // Both insert texts are fetched up front. The OleDb check below decides which one
            // becomes the hiding InsertCommand.
            string oleDbInsertText = StringTable.CachedString16530();
            string defaultInsertText = StringTable.CachedString16531();
            this.InsertCommand = null;
            // Only an OleDb connection takes oleDbInsertText. Every other connection kind takes
            // defaultInsertText.
            if ((DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)) {
                this.InsertCommand = this.CreateCommand2(oleDbInsertText);
            }
            else {
                this.InsertCommand = this.CreateCommand2(defaultInsertText);
            }
            this.UpdateCommand = this.CreateCommand2(StringTable.CachedString16532());
            this.DeleteCommand = this.CreateCommand2(StringTable.CachedString16533());
            this.SetSelectEarliestCommand(null);
            string defaultEarliestText = StringTable.CachedString16534();
            string oleDbEarliestText = StringTable.CachedString16534();
            // Makes the same OleDb-versus-other choice as for InsertCommand, storing the result
            // through the setter method because this command has no property.
            if ((DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)) {
                this.SetSelectEarliestCommand(this.CreateCommand2(oleDbEarliestText));
            }
            else {
                this.SetSelectEarliestCommand(this.CreateCommand2(defaultEarliestText));
            }
            // The inherited InsertCommand gets its own text and is the only command in this class
            // given parameters. The ten calls below attach them in a fixed order: four Guid, one
            // DateTime and five String, each with a DbType and a size argument.
            base.InsertCommand = this.CreateCommand2(StringTable.CachedString16535());
            // Guid and DateTime parameters pass 0 as size. Of the String parameters, three pass
            // 255 and two pass 0.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQX(), System.Data.DbType.Guid, 0, StringTable.CachedString16536());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CUd(), System.Data.DbType.DateTime, 0, StringTable.CachedString16537());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aqD(), System.Data.DbType.String, 255, StringTable.CachedString16538());
            // The apE/tP and LocalText649/CachedString747 Guid pairs also appear in the base
            // insert and update commands of the mail registry and Russian post adapters.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.apE(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aCA(), System.Data.DbType.String, 0, StringTable.vw());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aqg(), System.Data.DbType.String, 255, StringTable.CachedString16539());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CUe(), System.Data.DbType.Guid, 0, StringTable.CachedString16540());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CUF(), System.Data.DbType.String, 255, StringTable.CachedString16541());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16542(), System.Data.DbType.String, 0, StringTable.aQu());
        }
    }
}



namespace App.Data2 {
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Runtime.InteropServices;
    using App.Data4;
    using App.Resources;

    /// <summary>
    /// ComVisible(true) exposes this adapter to COM. Unlike the log adapter, its hiding properties
    /// and getter/setter methods are public, so COM clients and other assemblies can read and
    /// replace them.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class MailRegistryTableAdapter : DataSync.AdapterBase {
        /// <summary>
        /// Backs the hiding SelectCommand property. InitInsert396Command stores its command here
        /// with nine parameters.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("Insert396Command")]
        private System.Data.IDbCommand insert396Command;
        
        /// <summary>
        /// Backs the hiding InsertCommand property. InitSelectByIdCommand fills it with a command
        /// that has no parameters.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectbyIDCommand")]
        private System.Data.IDbCommand selectByIdCommand;
        
        /// <summary>
        /// Backs the hiding UpdateCommand property and is filled by InitSelectByFilterCommand.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectByFilterCommand")]
        private System.Data.IDbCommand selectByFilterCommand;
        
        /// <summary>
        /// Backs the hiding DeleteCommand property and is filled by InitLastRegistryNumberCommand.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("GetLastReestrNumberCommand")]
        private System.Data.IDbCommand lastRegistryNumberCommand;
        
        /// <summary>
        /// The six fields from here on have no property. Each is reached through its own Get/Set
        /// method pair and filled by one Init method.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteMailRegistryByManProcID")]
        private System.Data.IDbCommand deleteMailRegistryByManProcIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteMailRegistryByIDByManProcID")]
        private System.Data.IDbCommand deleteMailRegistryByIdByManProcIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("GetMailCountByRegistryIdCommand")]
        private System.Data.IDbCommand mailCountByRegistryIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateRegistryIdCommand")]
        private System.Data.IDbCommand updateRegistryIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateRussianPostIdByRegistryId")]
        private System.Data.IDbCommand updateRussianPostIdByRegistryIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateRussianPostInfoByRegistryId")]
        private System.Data.IDbCommand updateRussianPostInfoByRegistryIdCommand;

        /// <summary>
        /// Hides the inherited SelectCommand. Inside this class, this.SelectCommand means
        /// insert396Command, while base.SelectCommand, set by InitSelectCommand, is a different
        /// command. A caller's static type decides which one it gets.
        /// </summary>
        public new virtual System.Data.IDbCommand SelectCommand {
            get {
                return this.insert396Command;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.insert396Command = value;
            }
        }

        /// <summary>
        /// Hides the inherited InsertCommand. Its value is the unparameterised command from
        /// InitSelectByIdCommand, not the fourteen-parameter base.InsertCommand.
        /// </summary>
        public new virtual System.Data.IDbCommand InsertCommand {
            get {
                return this.selectByIdCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectByIdCommand = value;
            }
        }

        /// <summary>
        /// Hides the inherited UpdateCommand. It returns selectByFilterCommand, while the
        /// parameterised update lives in base.UpdateCommand.
        /// </summary>
        public new virtual System.Data.IDbCommand UpdateCommand {
            get {
                return this.selectByFilterCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectByFilterCommand = value;
            }
        }

        /// <summary>
        /// Hides the inherited DeleteCommand. It returns lastRegistryNumberCommand, while
        /// base.DeleteCommand is filled separately by InitDeleteCommand.
        /// </summary>
        public new virtual System.Data.IDbCommand DeleteCommand {
            get {
                return this.lastRegistryNumberCommand;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.lastRegistryNumberCommand = value;
            }
        }

        /// <summary>
        /// Each Get/Set pair below wraps one extra command field. Setters lock on the instance and
        /// getters do not.
        /// </summary>
        public virtual System.Data.IDbCommand GetDeleteMailRegistryByManProcIdCommand() {
            return this.deleteMailRegistryByManProcIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetDeleteMailRegistryByManProcIdCommand(System.Data.IDbCommand command) {
            this.deleteMailRegistryByManProcIdCommand = command;
        }

        public virtual System.Data.IDbCommand GetDeleteMailRegistryByIdByManProcIdCommand() {
            return this.deleteMailRegistryByIdByManProcIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetDeleteMailRegistryByIdByManProcIdCommand(System.Data.IDbCommand command) {
            this.deleteMailRegistryByIdByManProcIdCommand = command;
        }

        public virtual System.Data.IDbCommand GetMailCountByRegistryIdCommand() {
            return this.mailCountByRegistryIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetMailCountByRegistryIdCommand(System.Data.IDbCommand command) {
            this.mailCountByRegistryIdCommand = command;
        }

        public virtual System.Data.IDbCommand GetUpdateRegistryIdCommand() {
            return this.updateRegistryIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetUpdateRegistryIdCommand(System.Data.IDbCommand command) {
            this.updateRegistryIdCommand = command;
        }

        public virtual System.Data.IDbCommand GetUpdateRussianPostIdByRegistryIdCommand() {
            return this.updateRussianPostIdByRegistryIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetUpdateRussianPostIdByRegistryIdCommand(System.Data.IDbCommand command) {
            this.updateRussianPostIdByRegistryIdCommand = command;
        }

        public virtual System.Data.IDbCommand GetUpdateRussianPostInfoByRegistryIdCommand() {
            return this.updateRussianPostInfoByRegistryIdCommand;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        public virtual void SetUpdateRussianPostInfoByRegistryIdCommand(System.Data.IDbCommand command) {
            this.updateRussianPostInfoByRegistryIdCommand = command;
        }

        /// <summary>
        /// As in the log adapter, the connection goes to the base constructor by ref. DataAdapter
        /// must exist when the base constructor returns, because InitializeCommands adds a table
        /// mapping to it first.
        /// </summary>
        public MailRegistryTableAdapter(ref System.Data.IDbConnection connection) : 
                base(ref connection) {
            InitializeCommands();
        }

        /// <summary>
        /// DebuggerStepThrough makes the debugger step over this method instead of into it.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeCommands() {
            // Maps source table ui() to arV(), the same source name the log adapter maps to aQZ().
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arV());
            // These fifteen calls each fill a different slot. Five are inherited (four through
            // base plus SecondaryCommand) and ten belong to this class. No call reads a slot that
            // another one fills.
            InitInsertCommand();
            InitInsert396Command();
            InitSelectByIdCommand();
            InitSecondaryCommand();
            InitSelectCommand();
            InitSelectByFilterCommand();
            InitLastRegistryNumberCommand();
            InitMailCountCommand();
            InitUpdateRegistryIdCommand();
            InitUpdateCommand();
            InitUpdateRussianPostIdCommand();
            InitUpdateRussianPostInfoCommand();
            InitDeleteCommand();
            InitDeleteByManProcCommand();
            InitDeleteByIdByManProcCommand();
        }

        private void InitSelectByIdCommand() {
            // this.InsertCommand is the hiding property, so this command lands in
            // selectByIdCommand, not in the inherited insert command.
            this.InsertCommand = this.CreateCommand2(StringTable.CachedString16543());
        }

        private void InitSecondaryCommand() {
            this.SecondaryCommand = this.CreateCommand2(StringTable.CachedString16544());
        }

        private void InitSelectByFilterCommand() {
            // Goes through the hiding UpdateCommand into selectByFilterCommand. The inherited
            // update command is built in InitUpdateCommand.
            this.UpdateCommand = this.CreateCommand2(StringTable.CachedString16545());
        }

        private void InitSelectCommand() {
            // Written through base, so this is the inherited SelectCommand, kept separate from
            // insert396Command.
            base.SelectCommand = this.CreateCommand2(StringTable.CachedString16546());
        }

        private void InitLastRegistryNumberCommand() {
            // Goes through the hiding DeleteCommand into lastRegistryNumberCommand.
            this.DeleteCommand = this.CreateCommand2(StringTable.CachedString16547());
        }

        private void InitMailCountCommand() {
            this.SetMailCountByRegistryIdCommand(this.CreateCommand2(StringTable.CachedString16548()));
        }

        private void InitUpdateRegistryIdCommand() {
            this.SetUpdateRegistryIdCommand(this.CreateCommand2(StringTable.CachedString16549()));
        }

        private void InitUpdateCommand() {
            // Adds fourteen parameters to the inherited update command. They are the same pairs as
            // in InitInsertCommand but in a different order, ending with WX/LocalText697, which
            // the insert puts first. The ale/abB pair is Date here but DateTime in the insert, and
            // CHI/vY passes size 0 here but 255 in the insert.
            base.UpdateCommand = this.CreateCommand2(StringTable.CachedString16550());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16551(), System.Data.DbType.String, 255, StringTable.bLi());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16552(), System.Data.DbType.String, 50, StringTable.bLJ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ale(), System.Data.DbType.Date, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBq(), System.Data.DbType.Int32, 0, StringTable.CachedString16553());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHI(), System.Data.DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.uF(), System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.apE(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16554(), System.Data.DbType.String, 20, StringTable.CachedString16555());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16556(), System.Data.DbType.String, 20, StringTable.CachedString16557());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16558(), System.Data.DbType.String, 5, StringTable.CachedString16559());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16560(), System.Data.DbType.Int16, 0, StringTable.CachedString16561());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16562(), System.Data.DbType.Int16, 0, StringTable.CachedString16563());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.WX(), System.Data.DbType.Guid, 0, StringTable.LocalText697());
        }

        private void InitUpdateRussianPostIdCommand() {
            this.SetUpdateRussianPostIdByRegistryIdCommand(this.CreateCommand2(StringTable.CachedString16564()));
        }

        private void InitUpdateRussianPostInfoCommand() {
            this.SetUpdateRussianPostInfoByRegistryIdCommand(this.CreateCommand2(StringTable.CachedString16565()));
        }

        private void InitInsertCommand() {
            // Adds fourteen parameters to the inherited insert command, starting with the
            // WX/LocalText697 Guid pair. String sizes vary between 255, 50, 20 and 5, while Guid,
            // Int32, Int16 and DateTime parameters pass 0.
            base.InsertCommand = this.CreateCommand2(StringTable.CachedString16566());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.WX(), System.Data.DbType.Guid, 0, StringTable.LocalText697());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16551(), System.Data.DbType.String, 255, StringTable.bLi());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16552(), System.Data.DbType.String, 50, StringTable.bLJ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHI(), System.Data.DbType.String, 255, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.uF(), System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aBq(), System.Data.DbType.Int32, 0, StringTable.CachedString16553());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.apE(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ale(), System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16554(), System.Data.DbType.String, 20, StringTable.CachedString16555());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16556(), System.Data.DbType.String, 20, StringTable.CachedString16557());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16558(), System.Data.DbType.String, 5, StringTable.CachedString16559());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16560(), System.Data.DbType.Int16, 0, StringTable.CachedString16561());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16562(), System.Data.DbType.Int16, 0, StringTable.CachedString16563());
        }

        private void InitInsert396Command() {
            // this.SelectCommand is the hiding property, so the command and its nine parameters go
            // into insert396Command. Each parameter passes one string for both text arguments.
            // Those strings are the last arguments of InitInsertCommand's first nine pairs, in the
            // same order and with the same types and sizes, except abB, which is Date here and
            // DateTime in the insert.
            this.SelectCommand = this.CreateCommand2(StringTable.CachedString16567());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.LocalText697(), System.Data.DbType.Guid, 0, StringTable.LocalText697());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.bLi(), System.Data.DbType.String, 255, StringTable.bLi());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.bLJ(), System.Data.DbType.String, 50, StringTable.bLJ());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.vY(), System.Data.DbType.String, 255, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.Vt(), System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.CachedString16553(), System.Data.DbType.Int32, 0, StringTable.CachedString16553());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.CachedString747(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.tP(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.abB(), System.Data.DbType.Date, 0, StringTable.abB());
        }

        private void InitDeleteCommand() {
            // Written through base, so this is the inherited DeleteCommand, distinct from
            // lastRegistryNumberCommand returned by this.DeleteCommand.
            base.DeleteCommand = this.CreateCommand2(StringTable.CachedString16568());
        }

        private void InitDeleteByManProcCommand() {
            this.SetDeleteMailRegistryByManProcIdCommand(this.CreateCommand2(StringTable.CachedString16569()));
        }

        private void InitDeleteByIdByManProcCommand() {
            this.SetDeleteMailRegistryByIdByManProcIdCommand(this.CreateCommand2(StringTable.ao()));
        }
    }

}
