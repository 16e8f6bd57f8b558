/*
 * Builds and holds the database commands for one table mapping on top of DataSync.AdapterBase,
 * taking every SQL text from App.Resources.StringTable. The constructor hands the connection to
 * the base and then runs InitCommands. InitCommands picks two dialect fragments from the
 * connection kind and registers the table mapping. It then fills three groups of slots: the
 * inherited command members, public fields declared here, and five private fields reached through
 * get_/set_ method pairs. Only the inherited insert, update and delete commands get parameters
 * here, and the public setters let callers replace any private slot afterwards.
 */
namespace App.Data {
    using System;
    using System.Data;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// ComVisible(true) exposes this class to COM clients, so its public fields and virtual
    /// get_/set_ methods are part of what those clients can reach; renaming them changes that
    /// surface.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorAdapter : DataSync.AdapterBase {
        /// <summary>
        /// Each of the five private fields backs one accessor pair below and is filled through its
        /// setter during InitCommands; inside this class nothing reads them except their own
        /// getters.
        /// </summary>
        [AccessedThroughProperty("selectByDeptorIDCommand")]
        private IDbCommand selectByDebtorIdCommand;

        [AccessedThroughProperty("selectByDeptorIDAndContactAccountIDCommand")]
        private IDbCommand selectByDebtorIdAndContactAccountIdCommand;

        [AccessedThroughProperty("selectByDeptorIDOpenCommand")]
        private IDbCommand selectByDebtorIdOpenCommand;

        [AccessedThroughProperty("selectMainDeptorAccountIdByManProcID")]
        private IDbCommand selectMainDebtorAccountIdByManProcId;

        [AccessedThroughProperty("selectWithAppointNotClosedByManprocId")]
        private IDbCommand selectWithAppointNotClosedByManprocId;

        /// <summary>
        /// Three of these public fields share names with inherited members that InitCommands
        /// reaches through base., so inside this class this.UpdateCommand, this.DeleteCommand and
        /// this.InsertCommand mean these fields, not the inherited commands that carry parameters.
        /// </summary>
        public IDbCommand SelectDebtorCommand;

        public IDbCommand UpdateCommand;

        public IDbCommand DeleteCommand;

        public IDbCommand InsertCommand;

        /// <summary>
        /// The get_/set_ pairs are ordinary virtual methods, so a subclass can override either
        /// half; getters take no lock, while each setter is Synchronized and so locks on this
        /// instance for the assignment. The select pair backs onto selectByDebtorIdCommand, a
        /// separate slot from base.SelectCommand.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_SelectCommand() {
            return this.selectByDebtorIdCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_SelectCommand(IDbCommand value) {
            this.selectByDebtorIdCommand = value;
        }

        /// <summary>
        /// The insert pair stores into and reads back selectByDebtorIdAndContactAccountIdCommand,
        /// which is separate from base.InsertCommand and from the public InsertCommand field, so
        /// setting one never changes the others.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_InsertCommand() {
            return this.selectByDebtorIdAndContactAccountIdCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_InsertCommand(IDbCommand value) {
            this.selectByDebtorIdAndContactAccountIdCommand = value;
        }

        /// <summary>
        /// The update pair uses selectByDebtorIdOpenCommand, independent of base.UpdateCommand and
        /// of the UpdateCommand field.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_UpdateCommand() {
            return this.selectByDebtorIdOpenCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_UpdateCommand(IDbCommand value) {
            this.selectByDebtorIdOpenCommand = value;
        }

        /// <summary>
        /// The delete pair uses selectMainDebtorAccountIdByManProcId, independent of
        /// base.DeleteCommand and of the DeleteCommand field.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_DeleteCommand() {
            return this.selectMainDebtorAccountIdByManProcId;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_DeleteCommand(IDbCommand value) {
            this.selectMainDebtorAccountIdByManProcId = value;
        }

        /// <summary>
        /// Getter and setter here are two overloads of one name, told apart only by the IDbCommand
        /// argument: call with none to read the slot, with one to replace it.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand SelectWithAppointNotClosedByManprocIdCommand() {
            return this.selectWithAppointNotClosedByManprocId;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectWithAppointNotClosedByManprocIdCommand(IDbCommand value) {
            this.selectWithAppointNotClosedByManprocId = value;
        }

        /// <summary>
        /// The connection goes to the base by reference. InitCommands runs only after the base
        /// constructor returns, because it reads this.Connection and this.DataAdapter and calls
        /// base.CreateCommand2.
        /// </summary>
        public DebtorAdapter(ref IDbConnection connection)
            : base(ref connection) {
            this.InitCommands();
        }

        private void InitCommands() {
            // Both fragments start empty and the branch always replaces them: an OleDb connection
            // takes Cvc and mw, and any other kind takes DKF and aRk. Each composite select text
            // below splices in the prefix once and the token five times, so the branch affects all
            // six of those commands.
            string dialectPrefix = string.Empty;
            string dialectToken = string.Empty;
            if (App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == App.Data4.DbConnectionManager.ConnectionKind.OleDb) {
                dialectPrefix = App.Resources.StringTable.Cvc();
                dialectToken = App.Resources.StringTable.mw();
            } else {
                dialectPrefix = App.Resources.StringTable.DKF();
                dialectToken = App.Resources.StringTable.aRk();
            }

            // Maps the source table name ui to the DataSet table name aSz, so fills through
            // DataAdapter land in that table.
            this.DataAdapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.aSz());
            // Every composite text has the same stem, DKf + prefix + DKG + token + DKg + token +
            // DKH + token + DKh + token + DKI + token, and differs only in its last fragment: DKi
            // here, then DKJ, DKK, DKk, DKL and DKl. A change to the stem must be copied to all
            // six lines to keep them in step.
            base.SelectCommand = base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKi());
            this.SecondaryCommand = base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKJ());
            // The read command uses DKj alone, with no dialect fragments, so it is the same for
            // every connection kind.
            base.ReadCommand = base.CreateCommand2(App.Resources.StringTable.DKj());
            // These three calls fill private slots through their setters, each under the instance
            // lock, and leave base.SelectCommand from above untouched.
            this.set_SelectCommand(base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKK()));
            this.set_UpdateCommand(base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKk()));
            this.set_InsertCommand(base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKL()));
            this.SelectDebtorCommand = base.CreateCommand2(App.Resources.StringTable.DKf() + dialectPrefix + App.Resources.StringTable.DKG() + dialectToken + App.Resources.StringTable.DKg() + dialectToken + App.Resources.StringTable.DKH() + dialectToken + App.Resources.StringTable.DKh() + dialectToken + App.Resources.StringTable.DKI() + dialectToken + App.Resources.StringTable.DKl());
            // From here every text is a single resource string with no dialect fragments. The
            // delete and appointment slots are private, while the next three assignments go to
            // this class's public fields.
            this.set_DeleteCommand(base.CreateCommand2(App.Resources.StringTable.DKM()));
            this.SelectWithAppointNotClosedByManprocIdCommand(base.CreateCommand2(App.Resources.StringTable.DKm()));
            this.UpdateCommand = base.CreateCommand2(App.Resources.StringTable.DKN());
            this.DeleteCommand = base.CreateCommand2(App.Resources.StringTable.DKn());
            this.InsertCommand = base.CreateCommand2(App.Resources.StringTable.DKO());
            // base.InsertCommand gets 16 parameters with the VE Guid first. Each call passes a
            // name, a DbType, a size and a second resource string, with size 50 for aIM and DKT
            // and 0 for every other parameter, including the DKS string. With a provider that
            // binds by position, as OleDb does, this order must match the placeholders in the DKo
            // text.
            base.InsertCommand = base.CreateCommand2(App.Resources.StringTable.DKo());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.VE(), DbType.Guid, 0, App.Resources.StringTable.cyx());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.vf(), DbType.Guid, 0, App.Resources.StringTable.bdP());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aIM(), DbType.String, 50, App.Resources.StringTable.aFK());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aIf(), DbType.Guid, 0, App.Resources.StringTable.DGg());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKP(), DbType.Boolean, 0, App.Resources.StringTable.DKp());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKQ(), DbType.Boolean, 0, App.Resources.StringTable.Bnx());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKq(), DbType.DateTime, 0, App.Resources.StringTable.aIh());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKR(), DbType.DateTime, 0, App.Resources.StringTable.DKr());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKS(), DbType.String, 0, App.Resources.StringTable.DKs());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKT(), DbType.String, 50, App.Resources.StringTable.DKt());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aII(), DbType.Int32, 0, App.Resources.StringTable.BnY());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKU(), DbType.Int32, 0, App.Resources.StringTable.DKu());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKV(), DbType.Double, 0, App.Resources.StringTable.DKv());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKW(), DbType.Date, 0, App.Resources.StringTable.DKw());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKX(), DbType.Boolean, 0, App.Resources.StringTable.DKx());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DKY(), DbType.DateTime, 0, App.Resources.StringTable.DKy());
            // base.UpdateCommand reuses the same 15 non-key parameters in the same order and puts
            // VE last instead of first, so it also has 16. The DKZ text must expect them in this
            // order, which differs from the insert order only in where the key sits.
            base.UpdateCommand = base.CreateCommand2(App.Resources.StringTable.DKZ());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.vf(), DbType.Guid, 0, App.Resources.StringTable.bdP());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aIM(), DbType.String, 50, App.Resources.StringTable.aFK());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aIf(), DbType.Guid, 0, App.Resources.StringTable.DGg());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKP(), DbType.Boolean, 0, App.Resources.StringTable.DKp());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKQ(), DbType.Boolean, 0, App.Resources.StringTable.Bnx());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKq(), DbType.DateTime, 0, App.Resources.StringTable.aIh());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKR(), DbType.DateTime, 0, App.Resources.StringTable.DKr());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKS(), DbType.String, 0, App.Resources.StringTable.DKs());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKT(), DbType.String, 50, App.Resources.StringTable.DKt());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aII(), DbType.Int32, 0, App.Resources.StringTable.BnY());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKU(), DbType.Int32, 0, App.Resources.StringTable.DKu());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKV(), DbType.Double, 0, App.Resources.StringTable.DKv());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKW(), DbType.Date, 0, App.Resources.StringTable.DKw());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKX(), DbType.Boolean, 0, App.Resources.StringTable.DKx());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DKY(), DbType.DateTime, 0, App.Resources.StringTable.DKy());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.VE(), DbType.Guid, 0, App.Resources.StringTable.cyx());
            // The delete command takes only the VE key, with the same type and second string as in
            // insert and update.
            base.DeleteCommand = base.CreateCommand2(App.Resources.StringTable.DKz());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.DeleteCommand, App.Resources.StringTable.VE(), DbType.Guid, 0, App.Resources.StringTable.cyx());
            // The write command is built from DkA with no parameters here; ProcedureAdapter builds
            // its write command from the same resource.
            base.WriteCommand = base.CreateCommand2(App.Resources.StringTable.DkA());
        }
    }
}
