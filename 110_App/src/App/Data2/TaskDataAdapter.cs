/*
 * Builds all commands for one dataset table when the adapter is constructed. These are a table
 * mapping, a secondary command, a parameterized insert and update on the base slots, and eleven
 * more commands without parameters held in private fields. Four properties hide the base
 * SelectCommand, InsertCommand, UpdateCommand and DeleteCommand. Through this type, SelectCommand,
 * InsertCommand and UpdateCommand return extra commands, while the parameterized insert and update
 * stay reachable only as base members. The constructor calls one Init method per command; none of
 * them reads a slot another writes, so moving one call does not change which command ends up in
 * which slot. CreateSelectByGuidCommand builds a fresh command on each call.
 */
#pragma warning disable 1591

namespace App.Data2 {
    
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class TaskDataAdapter : global::DataSync.AdapterBase {
            
        /// <summary>
        /// Returned by SelectCommand on this type and filled by InitializeSelectByIdCommand.
        /// </summary>
        private global::System.Data.IDbCommand _commandSelectByID;
        
        /// <summary>
        /// Returned by InsertCommand on this type and filled by InitializeSelectByActionCommand.
        /// The parameterized insert is a different command, kept on base.InsertCommand.
        /// </summary>
        private global::System.Data.IDbCommand _commandSelectByActionID;
        
        /// <summary>
        /// Returned by UpdateCommand on this type and filled by InitSelectByManProcCommand.
        /// base.UpdateCommand holds the parameterized update.
        /// </summary>
        private global::System.Data.IDbCommand _commandSelectByManProcID;

        /// <summary>
        /// Returned by the hiding DeleteCommand property, and independent of base.DeleteCommand.
        /// </summary>
        private global::System.Data.IDbCommand _commandSelectByCalendarID;
        
        /// <summary>
        /// This field and the ones below each back one property and are filled by the Init method
        /// with the matching name. No parameters are added to any of them here.
        /// </summary>
        private global::System.Data.IDbCommand _commandSelectByPeriod;
        
        private global::System.Data.IDbCommand _commandUpdateTaskAuthor;
        
        private global::System.Data.IDbCommand _commandUpdateTaskAssignee;

        private global::System.Data.IDbCommand _commandUpdateIsRead;

        private global::System.Data.IDbCommand _commandUpdateSendToGoogleCalendarAll;

        private global::System.Data.IDbCommand _commandDeleteByID;
        
        private global::System.Data.IDbCommand _commandDeleteByActionID;
        
        private global::System.Data.IDbCommand _commandSelectByManProcAndPeriod;
        
        /// <summary>
        /// Hides the base SelectCommand and reads _commandSelectByID when accessed through this
        /// type. The setter is marked Synchronized, so it runs under a lock on the adapter
        /// instance; the getter takes no lock. Code holding the adapter as the base type still sees
        /// the base member.
        /// </summary>
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._commandSelectByID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByID = value;
            }
        }
        
        /// <summary>
        /// Hides the base InsertCommand. Through this type it returns the command built by
        /// InitializeSelectByActionCommand, while the 26-parameter insert is reachable only as
        /// base.InsertCommand.
        /// </summary>
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._commandSelectByActionID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByActionID = value;
            }
        }
        
        /// <summary>
        /// Hides the base UpdateCommand. Through this type it returns the command built by
        /// InitSelectByManProcCommand; the 26-parameter update stays on base.UpdateCommand.
        /// </summary>
        public new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this._commandSelectByManProcID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByManProcID = value;
            }
        }
        
        /// <summary>
        /// Hides the base DeleteCommand with its own backing field. Code using the base type still
        /// reaches the base member.
        /// </summary>
        public new virtual global::System.Data.IDbCommand DeleteCommand {
            get {
                return this._commandSelectByCalendarID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByCalendarID = value;
            }
        }
        
        /// <summary>
        /// A new property with no base counterpart and a synchronized setter.
        /// InitSelectByPeriodCommand fills it.
        /// </summary>
        public virtual global::System.Data.IDbCommand SelectByPeriodCommand {
            get {
                return this._commandSelectByPeriod;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByPeriod = value;
            }
        }
        
        /// <summary>
        /// Filled by InitUpdateTaskAuthorCommand. Like the other setters here, assignment locks on
        /// the adapter instance.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateTaskAuthorCommand {
            get {
                return this._commandUpdateTaskAuthor;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandUpdateTaskAuthor = value;
            }
        }
        
        /// <summary>
        /// Filled by InitUpdateTaskAssigneeCommand from its own text.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateTaskAssigneeCommand {
            get {
                return this._commandUpdateTaskAssignee;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandUpdateTaskAssignee = value;
            }
        }
        
        /// <summary>
        /// Filled by InitUpdateIsReadCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateIsReadCommand {
            get {
                return this._commandUpdateIsRead;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandUpdateIsRead = value;
            }
        }
        
        /// <summary>
        /// Filled by InitUpdateSendToGoogleCalendarAllCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateSendToGoogleCalendarAllCommand {
            get {
                return this._commandUpdateSendToGoogleCalendarAll;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandUpdateSendToGoogleCalendarAll = value;
            }
        }
        
        /// <summary>
        /// Filled by InitDeleteByIdCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand DeleteByIdCommand {
            get {
                return this._commandDeleteByID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandDeleteByID = value;
            }
        }
        
        /// <summary>
        /// Filled by InitDeleteByActionIdCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand DeleteByActionIdCommand {
            get {
                return this._commandDeleteByActionID;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandDeleteByActionID = value;
            }
        }
        
        /// <summary>
        /// Filled by InitSelectByManProcAndPeriodCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand SelectByManProcAndPeriodCommand {
            get {
                return this._commandSelectByManProcAndPeriod;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._commandSelectByManProcAndPeriod = value;
            }
        }
        
        /// <summary>
        /// Runs after the base constructor, which receives the connection by reference, and calls
        /// each Init method once. InitAdapter comes first only by placement, since no other Init
        /// method touches the table mapping.
        /// </summary>
        public TaskDataAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            this.InitAdapter();
            this.InitSecondaryCommand();
            this.InitInsertCommand();
            this.InitializeSelectByIdCommand();
            this.InitializeSelectByActionCommand();
            this.InitSelectByManProcCommand();
            this.InitSelectByManProcAndPeriodCommand();
            this.InitUpdateCommand();
            this.InitUpdateIsReadCommand();
            this.InitUpdateSendToGoogleCalendarAllCommand();
            this.InitDeleteByIdCommand();
            this.InitDeleteByActionIdCommand();
            this.InitSelectByPeriodCommand();
            this.InitUpdateTaskAuthorCommand();
            this.InitUpdateTaskAssigneeCommand();
        }
        
        /// <summary>
        /// Maps the source name from ui(), the same one the other adapters here use, to the dataset
        /// table name from wX(). DebuggerStepThrough makes the debugger step over this method.
        /// </summary>
        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitAdapter() {
            this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.wX());
        }
        
        /// <summary>
        /// Builds the insert text from sixteen fragments, six of them the same DAf() fragment in a
        /// row, then adds twenty-six parameters in a fixed order. The list and the text have to
        /// change together: with OleDb, parameters bind by position, so adding, dropping or moving
        /// one here shifts every later value onto the wrong placeholder.
        /// </summary>
        private void InitInsertCommand() {
            global::System.Text.StringBuilder sql = new global::System.Text.StringBuilder();
            sql.Append(global::App.Resources.StringTable.crD());
            sql.Append(global::App.Resources.StringTable.crd());
            sql.Append(global::App.Resources.StringTable.crE());
            sql.Append(global::App.Resources.StringTable.cre());
            sql.Append(global::App.Resources.StringTable.crF());
            sql.Append(global::App.Resources.StringTable.crf());
            sql.Append(global::App.Resources.StringTable.crG());
            sql.Append(global::App.Resources.StringTable.crg());
            sql.Append(global::App.Resources.StringTable.bFy());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAf());
            sql.Append(global::App.Resources.StringTable.DAG());
            // Stored in the base slot, not through the hiding InsertCommand property, which
            // InitializeSelectByActionCommand fills separately.
            base.InsertCommand = base.CreateCommand2(sql.ToString());
            // Every call passes the same string as name and as last argument. Guid, Int32, Boolean
            // and DateTime parameters all get size 0.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WA(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.WA());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vu(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vu());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vV(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vv(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.vv());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vW(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vW());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vw(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vX(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.vX());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vx(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vx());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vY(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vZ(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vZ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.vz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vz());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.czf(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.czf());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.DAg(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.DAg());
            // Only Wa, Wd and WD are sized 255 and DAH is sized 50; every other string parameter
            // gets 0. The update gives each name the same type and size.
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Wa(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Wa());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Wb(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.Wb());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WB(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.WB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WC(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.WC());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Wc(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.Wc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Wd(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Wd());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WD(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.WD());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.DAH(), global::System.Data.DbType.String, 50, global::App.Resources.StringTable.DAH());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.We(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.We());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WF(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.WF());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.WE(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.WE());
        }
        
        /// <summary>
        /// SecondaryCommand has no hiding property in this class, so this writes the base member.
        /// </summary>
        private void InitSecondaryCommand() {
            this.SecondaryCommand = base.CreateCommand2(global::App.Resources.StringTable.DAh());
        }
        
        /// <summary>
        /// Builds the update text from twenty-seven fragments and binds the same twenty-six names
        /// as the insert, with the same types and sizes, in another order. WA comes last,
        /// CachedString747 follows Wb, and WE comes before WF. Each list must stay in step with its
        /// own text, not with the other list.
        /// </summary>
        private void InitUpdateCommand() {
            global::System.Text.StringBuilder sql = new global::System.Text.StringBuilder();
            sql.Append(global::App.Resources.StringTable.DAI());
            sql.Append(global::App.Resources.StringTable.DAi());
            sql.Append(global::App.Resources.StringTable.DAJ());
            sql.Append(global::App.Resources.StringTable.DAj());
            sql.Append(global::App.Resources.StringTable.DAK());
            sql.Append(global::App.Resources.StringTable.DAk());
            sql.Append(global::App.Resources.StringTable.DAL());
            sql.Append(global::App.Resources.StringTable.DAl());
            sql.Append(global::App.Resources.StringTable.DAM());
            sql.Append(global::App.Resources.StringTable.DAm());
            sql.Append(global::App.Resources.StringTable.DAN());
            sql.Append(global::App.Resources.StringTable.DAn());
            sql.Append(global::App.Resources.StringTable.DAO());
            sql.Append(global::App.Resources.StringTable.DAo());
            sql.Append(global::App.Resources.StringTable.DAP());
            sql.Append(global::App.Resources.StringTable.DAp());
            sql.Append(global::App.Resources.StringTable.DAQ());
            sql.Append(global::App.Resources.StringTable.DAq());
            sql.Append(global::App.Resources.StringTable.DAR());
            sql.Append(global::App.Resources.StringTable.DAr());
            sql.Append(global::App.Resources.StringTable.DAS());
            sql.Append(global::App.Resources.StringTable.Cpe());
            sql.Append(global::App.Resources.StringTable.DAs());
            sql.Append(global::App.Resources.StringTable.DAT());
            sql.Append(global::App.Resources.StringTable.DAt());
            sql.Append(global::App.Resources.StringTable.DAU());
            sql.Append(global::App.Resources.StringTable.DAu());
            // Written to the base slot. this.UpdateCommand is a different command, set by
            // InitSelectByManProcCommand.
            base.UpdateCommand = base.CreateCommand2(sql.ToString());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vu(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vu());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vV(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vv(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.vv());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vW(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vW());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vw(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vX(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.vX());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vx(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vx());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vY(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vy(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vZ(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.vZ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.vz(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.vz());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.czf(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.czf());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.DAg(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.DAg());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Wa(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Wa());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Wb(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.Wb());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WB(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.WB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WC(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.WC());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Wc(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.Wc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Wd(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.Wd());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WD(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.WD());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.DAH(), global::System.Data.DbType.String, 50, global::App.Resources.StringTable.DAH());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.We(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.We());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WE(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.WE());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WF(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.WF());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.WA(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.WA());
        }
        
        /// <summary>
        /// Only the command is created here; no parameters are added.
        /// </summary>
        private void InitDeleteByActionIdCommand() {
            this.DeleteByActionIdCommand = base.CreateCommand2(global::App.Resources.StringTable.DAV());
        }
        
        /// <summary>
        /// Fills the hiding UpdateCommand property, that is _commandSelectByManProcID, not the base
        /// update built in InitUpdateCommand.
        /// </summary>
        private void InitSelectByManProcCommand() {
            this.UpdateCommand = base.CreateCommand2(global::App.Resources.StringTable.DAv());
        }
        
        /// <summary>
        /// Creates DeleteByIdCommand from its own text with no parameters.
        /// </summary>
        private void InitDeleteByIdCommand() {
            this.DeleteByIdCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16268());
        }
        
        /// <summary>
        /// Public, unlike most Init methods, so it can be called again after construction. Each
        /// call replaces the stored command with a new one built from the same text.
        /// </summary>
        public void InitializeSelectByIdCommand() {
            this.SelectCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16269());
        }
        
        /// <summary>
        /// Writes through the hiding InsertCommand property, so it sets _commandSelectByActionID
        /// and leaves the base insert from InitInsertCommand untouched.
        /// </summary>
        public void InitializeSelectByActionCommand() {
            this.InsertCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16270());
        }
        
        /// <summary>
        /// Creates UpdateIsReadCommand without parameters.
        /// </summary>
        private void InitUpdateIsReadCommand() {
            this.UpdateIsReadCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16271());
        }
        
        /// <summary>
        /// Creates UpdateSendToGoogleCalendarAllCommand from DAY() without parameters.
        /// </summary>
        private void InitUpdateSendToGoogleCalendarAllCommand() {
            this.UpdateSendToGoogleCalendarAllCommand = base.CreateCommand2(global::App.Resources.StringTable.DAY());
        }
        
        /// <summary>
        /// The author and assignee commands below each get their own text and no parameters.
        /// </summary>
        private void InitUpdateTaskAuthorCommand() {
            this.UpdateTaskAuthorCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16273());
        }
        
        private void InitUpdateTaskAssigneeCommand() {
            this.UpdateTaskAssigneeCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16274());
        }
        
        /// <summary>
        /// Creates SelectByPeriodCommand; the period and the manproc-and-period commands are built
        /// separately from different texts.
        /// </summary>
        private void InitSelectByPeriodCommand() {
            this.SelectByPeriodCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16275());
        }
        
        private void InitSelectByManProcAndPeriodCommand() {
            this.SelectByManProcAndPeriodCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16276());
        }
        
        /// <summary>
        /// Creates and returns a new command on every call, with query_id bound as a Guid parameter
        /// named by LocalText649(). CaseBookDocumentAdapter's select factories use the same
        /// parameter name. The adapter keeps no reference to the returned command.
        /// </summary>
        public global::System.Data.IDbCommand CreateSelectByGuidCommand(global::System.Guid query_id) {
            global::System.Data.IDbCommand cmd = base.CreateCommand2(global::App.Resources.StringTable.CachedString16277());
            global::App.Data4.DbAdapterHelper.AddParameter(cmd, global::App.Resources.StringTable.LocalText649(), query_id, global::System.Data.DbType.Guid);
            return cmd;
        }
    }
}

#pragma warning restore 1591
