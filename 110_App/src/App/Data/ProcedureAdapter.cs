/*
 * Holds the command set for one table mapping on top of DataSync.AdapterBase, taking every SQL
 * text from App.Resources.StringTable. The constructor passes the connection to the base and runs
 * InitCommands. InitCommands registers the mapping and fills the inherited slots, then picks two
 * private select texts by a feature flag and fills the remaining private slots through their
 * setters. The inherited insert and update commands share one 71-parameter block from
 * AddDebtorParameters and differ only in where the bdP key goes. Three public factory methods
 * build further commands on demand, and the CreateCommand2 declared here hides the inherited one,
 * which is why InitCommands calls base.CreateCommand2.
 */
namespace App.Data {
    using System;
    using System.Data;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// ComVisible(true) exposes this class, including its public factory methods and virtual
    /// accessor methods, to COM clients.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcedureAdapter : DataSync.AdapterBase {
        /// <summary>
        /// Twelve private command slots, each read and written in this class only through its
        /// accessor pair below and each filled once in InitCommands.
        /// </summary>
        [AccessedThroughProperty("selectButProcedureByCategoryCommand")]
        private IDbCommand selectButProcedureByCategoryCommand;

        [AccessedThroughProperty("selectButProcedureNotIncludeCategoryCommand")]
        private IDbCommand selectButProcedureNotIncludeCategoryCommand;

        [AccessedThroughProperty("selectByManagerIDCommand")]
        private IDbCommand selectByManagerIdCommand;

        [AccessedThroughProperty("selectByContactCommand")]
        private IDbCommand selectByContactCommand;

        [AccessedThroughProperty("updateCloseDeptorCommand")]
        private IDbCommand updateCloseDebtorCommand;

        [AccessedThroughProperty("selectByContactIDCommand")]
        private IDbCommand selectByContactIdCommand;

        [AccessedThroughProperty("selectByNameINNCommand")]
        private IDbCommand selectByNameInnCommand;

        [AccessedThroughProperty("selectByNameINNManagerCommand")]
        private IDbCommand selectByNameInnManagerCommand;

        [AccessedThroughProperty("updateCategoryDeptorCommand")]
        private IDbCommand updateCategoryDebtorCommand;

        [AccessedThroughProperty("selectForOpenedProcedures")]
        private IDbCommand selectForOpenedProcedures;

        [AccessedThroughProperty("selectByManprocId")]
        private IDbCommand selectByManprocId;

        [AccessedThroughProperty("selectAllDebtorInn")]
        private IDbCommand selectAllDebtorInn;

        /// <summary>
        /// Each get_/set_ method is a plain virtual method. The getters take no lock, while every
        /// setter is Synchronized and so locks on this instance for the assignment. The select pair
        /// backs onto selectButProcedureByCategoryCommand, separate from the inherited
        /// SelectCommand.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_SelectCommand() {
            return this.selectButProcedureByCategoryCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_SelectCommand(IDbCommand value) {
            this.selectButProcedureByCategoryCommand = value;
        }

        /// <summary>
        /// The insert, update and delete pairs store into three private fields that are distinct
        /// from base.InsertCommand, base.UpdateCommand and base.DeleteCommand. InitCommands fills
        /// both kinds, and writing one kind never changes the other.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand get_InsertCommand() {
            return this.selectButProcedureNotIncludeCategoryCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_InsertCommand(IDbCommand value) {
            this.selectButProcedureNotIncludeCategoryCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand get_UpdateCommand() {
            return this.selectByManagerIdCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_UpdateCommand(IDbCommand value) {
            this.selectByManagerIdCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand get_DeleteCommand() {
            return this.selectByContactCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void set_DeleteCommand(IDbCommand value) {
            this.selectByContactCommand = value;
        }

        /// <summary>
        /// From here each slot's getter and setter are overloads of one name, told apart by the
        /// IDbCommand argument: call with none to read, with one to replace.
        /// </summary>
        [SpecialName]
        public virtual IDbCommand UpdateCloseDebtorCommand() {
            return this.updateCloseDebtorCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void UpdateCloseDebtorCommand(IDbCommand value) {
            this.updateCloseDebtorCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectByContactIdCommand() {
            return this.selectByContactIdCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectByContactIdCommand(IDbCommand value) {
            this.selectByContactIdCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectByNameInnCommand() {
            return this.selectByNameInnCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectByNameInnCommand(IDbCommand value) {
            this.selectByNameInnCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectByNameInnManagerCommand() {
            return this.selectByNameInnManagerCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectByNameInnManagerCommand(IDbCommand value) {
            this.selectByNameInnManagerCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand UpdateCategoryDebtorCommand() {
            return this.updateCategoryDebtorCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void UpdateCategoryDebtorCommand(IDbCommand value) {
            this.updateCategoryDebtorCommand = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectForOpenedProceduresCommand() {
            return this.selectForOpenedProcedures;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectForOpenedProceduresCommand(IDbCommand value) {
            this.selectForOpenedProcedures = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectByManprocIdCommand() {
            return this.selectByManprocId;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectByManprocIdCommand(IDbCommand value) {
            this.selectByManprocId = value;
        }

        [SpecialName]
        public virtual IDbCommand SelectAllDebtorInnCommand() {
            return this.selectAllDebtorInn;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName]
        public virtual void SelectAllDebtorInnCommand(IDbCommand value) {
            this.selectAllDebtorInn = value;
        }

        /// <summary>
        /// InitCommands runs after the base constructor has stored the connection, since it uses
        /// this.DataAdapter and base.CreateCommand2.
        /// </summary>
        public ProcedureAdapter(ref IDbConnection connection)
            : base(ref connection) {
            this.InitCommands();
        }

        private void InitCommands() {
            // Maps the source table name ui to the DataSet table name arJ for fills through
            // DataAdapter.
            this.DataAdapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.arJ());
            // Every command in this method is created through base.CreateCommand2, because the
            // CreateCommand2 declared in this class treats its argument as a parameter value and
            // always uses the DkY text. An unqualified call here would bind to that method and
            // produce DkY commands instead.
            base.SelectCommand = base.CreateCommand2(App.Resources.StringTable.CachedString16320());
            this.SecondaryCommand = base.CreateCommand2(App.Resources.StringTable.Dkf());
            // The flag is read once per instance, at construction, and picks the text pair for the
            // select and insert slots: DkG and Dkg when set, DkH and Dkh otherwise. Adapters built
            // before the flag changes keep their texts, so picking up a new flag value needs new
            // instances.
            if (AmaCore.FeatureFlags.IsFeatureEnabled) {
                this.set_SelectCommand(base.CreateCommand2(App.Resources.StringTable.DkG()));
                this.set_InsertCommand(base.CreateCommand2(App.Resources.StringTable.Dkg()));
            } else {
                this.set_SelectCommand(base.CreateCommand2(App.Resources.StringTable.DkH()));
                this.set_InsertCommand(base.CreateCommand2(App.Resources.StringTable.Dkh()));
            }

            // These eight private slots get fixed texts regardless of the flag, each through its
            // setter and so under the instance lock.
            this.set_UpdateCommand(base.CreateCommand2(App.Resources.StringTable.DkI()));
            this.set_DeleteCommand(base.CreateCommand2(App.Resources.StringTable.Dki()));
            this.SelectByContactIdCommand(base.CreateCommand2(App.Resources.StringTable.DkJ()));
            this.SelectByNameInnCommand(base.CreateCommand2(App.Resources.StringTable.Dkj()));
            this.SelectByNameInnManagerCommand(base.CreateCommand2(App.Resources.StringTable.DkK()));
            this.SelectForOpenedProceduresCommand(base.CreateCommand2(App.Resources.StringTable.Dkk()));
            this.SelectAllDebtorInnCommand(base.CreateCommand2(App.Resources.StringTable.DkL()));
            this.SelectByManprocIdCommand(base.CreateCommand2(App.Resources.StringTable.Dkl()));
            // The inherited insert command receives the bdP Guid first and then the 71 shared
            // parameters, 72 in all. For a provider that binds by position, such as OleDb, the DkM
            // text must list its placeholders in that order.
            base.InsertCommand = base.CreateCommand2(App.Resources.StringTable.DkM());
            App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.bdP(), DbType.Guid, 0, App.Resources.StringTable.bdP());
            AddDebtorParameters(base.InsertCommand);
            // The update command receives the same 71 parameters first and bdP last, so the key
            // moves from front to back compared with insert. The Dkm text must follow this order,
            // and moving the bdP call above AddDebtorParameters would shift every placeholder by
            // one.
            base.UpdateCommand = base.CreateCommand2(App.Resources.StringTable.Dkm());
            AddDebtorParameters(base.UpdateCommand);
            App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.bdP(), DbType.Guid, 0, App.Resources.StringTable.bdP());
            // The delete command gets no parameters here.
            base.DeleteCommand = base.CreateCommand2(App.Resources.StringTable.CRq());
            // WriteCommand uses DkA, the same resource DebtorAdapter uses for its write command.
            base.WriteCommand = base.CreateCommand2(App.Resources.StringTable.DkA());
            // The close and category slots are filled last and, like the other private slots, get
            // no parameters from this class.
            this.UpdateCloseDebtorCommand(base.CreateCommand2(App.Resources.StringTable.DkN()));
            this.UpdateCategoryDebtorCommand(base.CreateCommand2(App.Resources.StringTable.Dkn()));
        }

        /// <summary>
        /// Appends 71 parameters to the given command in a fixed order, each using the same
        /// resource string for its name and for its last argument. Insert and update both call this
        /// method, so adding, removing or moving a line changes both commands at once and must be
        /// matched in the DkM and Dkm texts. Every non-string type passes size 0, and so do several
        /// strings.
        /// </summary>
        private static void AddDebtorParameters(IDbCommand command) {
            // Nonzero string sizes range from 4 to 255: for example acG takes 4, ach, acj and acg
            // take 6, ain takes 9, cBS takes 10 and aiJ takes 14.
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aii(), DbType.String, 255, App.Resources.StringTable.aii());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Ks(), DbType.String, 255, App.Resources.StringTable.Ks());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Csk(), DbType.String, 100, App.Resources.StringTable.Csk());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.LocalText702(), DbType.String, 50, App.Resources.StringTable.LocalText702());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ain(), DbType.String, 9, App.Resources.StringTable.ain());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acJ(), DbType.String, 255, App.Resources.StringTable.acJ());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.LocalText703(), DbType.String, 50, App.Resources.StringTable.LocalText703());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aFK(), DbType.String, 50, App.Resources.StringTable.aFK());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.bmS(), DbType.String, 0, App.Resources.StringTable.bmS());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Bew(), DbType.String, 50, App.Resources.StringTable.Bew());
            // Guid appears four times in the block, for DkO, DGg, DkW and BbL.
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkO(), DbType.Guid, 0, App.Resources.StringTable.DkO());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DGg(), DbType.Guid, 0, App.Resources.StringTable.DGg());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiK(), DbType.String, 150, App.Resources.StringTable.aiK());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aij(), DbType.String, 50, App.Resources.StringTable.aij());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aik(), DbType.String, 50, App.Resources.StringTable.aik());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiP(), DbType.Int32, 0, App.Resources.StringTable.aiP());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ach(), DbType.String, 6, App.Resources.StringTable.ach());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.bmR(), DbType.Int32, 0, App.Resources.StringTable.bmR());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.bmr(), DbType.String, 255, App.Resources.StringTable.bmr());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acI(), DbType.String, 255, App.Resources.StringTable.acI());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aci(), DbType.String, 100, App.Resources.StringTable.aci());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.cBS(), DbType.String, 10, App.Resources.StringTable.cBS());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiR(), DbType.String, 25, App.Resources.StringTable.aiR());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiQ(), DbType.String, 25, App.Resources.StringTable.aiQ());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiq(), DbType.String, 25, App.Resources.StringTable.aiq());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acj(), DbType.String, 6, App.Resources.StringTable.acj());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acK(), DbType.String, 255, App.Resources.StringTable.acK());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ack(), DbType.String, 100, App.Resources.StringTable.ack());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acL(), DbType.String, 255, App.Resources.StringTable.acL());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.blN(), DbType.Boolean, 0, App.Resources.StringTable.blN());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dko(), DbType.String, 50, App.Resources.StringTable.Dko());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkP(), DbType.Date, 0, App.Resources.StringTable.DkP());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkp(), DbType.Int16, 0, App.Resources.StringTable.Dkp());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkQ(), DbType.Double, 0, App.Resources.StringTable.DkQ());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkq(), DbType.String, 50, App.Resources.StringTable.Dkq());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkR(), DbType.String, 50, App.Resources.StringTable.DkR());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiL(), DbType.String, 50, App.Resources.StringTable.aiL());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ail(), DbType.String, 50, App.Resources.StringTable.ail());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiM(), DbType.String, 50, App.Resources.StringTable.aiM());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.air(), DbType.Boolean, 0, App.Resources.StringTable.air());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiJ(), DbType.String, 14, App.Resources.StringTable.aiJ());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acG(), DbType.String, 4, App.Resources.StringTable.acG());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acg(), DbType.String, 6, App.Resources.StringTable.acg());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.acH(), DbType.String, 255, App.Resources.StringTable.acH());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aMH(), DbType.Date, 0, App.Resources.StringTable.aMH());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiN(), DbType.String, 255, App.Resources.StringTable.aiN());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiS(), DbType.String, 50, App.Resources.StringTable.aiS());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aim(), DbType.String, 0, App.Resources.StringTable.aim());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkr(), DbType.Date, 0, App.Resources.StringTable.Dkr());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkS(), DbType.String, 0, App.Resources.StringTable.DkS());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dks(), DbType.String, 0, App.Resources.StringTable.Dks());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkT(), DbType.Boolean, 0, App.Resources.StringTable.DkT());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkt(), DbType.Boolean, 0, App.Resources.StringTable.Dkt());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkU(), DbType.Boolean, 0, App.Resources.StringTable.DkU());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiO(), DbType.Int32, 0, App.Resources.StringTable.aiO());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aio(), DbType.Int32, 0, App.Resources.StringTable.aio());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aip(), DbType.String, 0, App.Resources.StringTable.aip());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.bmQ(), DbType.Date, 0, App.Resources.StringTable.bmQ());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ais(), DbType.Date, 0, App.Resources.StringTable.ais());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.ait(), DbType.String, 0, App.Resources.StringTable.ait());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiU(), DbType.String, 0, App.Resources.StringTable.aiU());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiT(), DbType.Date, 0, App.Resources.StringTable.aiT());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.aiu(), DbType.Boolean, 0, App.Resources.StringTable.aiu());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dku(), DbType.Boolean, 0, App.Resources.StringTable.Dku());
            // DkV and Dkv are the only Byte parameters, and Dkp above is the only Int16 one.
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkV(), DbType.Byte, 0, App.Resources.StringTable.DkV());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkv(), DbType.Byte, 0, App.Resources.StringTable.Dkv());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkW(), DbType.Guid, 0, App.Resources.StringTable.DkW());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkw(), DbType.Boolean, 0, App.Resources.StringTable.Dkw());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.DkX(), DbType.String, 0, App.Resources.StringTable.DkX());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.BbL(), DbType.Guid, 0, App.Resources.StringTable.BbL());
            App.Data4.DbAdapterHelper.AddSizedParameter(command, App.Resources.StringTable.Dkx(), DbType.String, 0, App.Resources.StringTable.Dkx());
        }

        /// <summary>
        /// Despite its name, the argument here is not command text: the method always uses the DkY
        /// text and binds value to the acy parameter as a String. It hides the inherited
        /// CreateCommand2 only for callers that hold a ProcedureAdapter reference. Calls through an
        /// AdapterBase reference, and every base.CreateCommand2 call in this class, still reach the
        /// inherited method.
        /// </summary>
        public IDbCommand CreateCommand2(string value) {
            string sql = App.Resources.StringTable.DkY();
            // Creates the command directly from this.Connection rather than through
            // base.CreateCommand2.
            IDbCommand command = this.Connection.CreateCommand();
            command.CommandText = sql;
            App.Data4.DbAdapterHelper.AddParameter(command, App.Resources.StringTable.acy(), value, DbType.String);
            return command;
        }

        /// <summary>
        /// Builds the command from the Dky text through the inherited helper and binds id to the vf
        /// parameter as a Guid, passing Guid.Empty through unchanged like any other value.
        /// </summary>
        public IDbCommand CreateByIdCommand(Guid id) {
            string sql = App.Resources.StringTable.Dky();
            IDbCommand command = base.CreateCommand2(sql);
            App.Data4.DbAdapterHelper.AddParameter(command, App.Resources.StringTable.vf(), id, DbType.Guid);
            return command;
        }

        /// <summary>
        /// Binds two parameters in order: name under Dkz as a String, then id under vf as a Guid.
        /// The DkZ text must expect them in that order when the provider binds by position.
        /// </summary>
        public IDbCommand CreateByNameAndIdCommand(string name, Guid id) {
            string sql = App.Resources.StringTable.DkZ();
            IDbCommand command = base.CreateCommand2(sql);
            // name first passes through RecordHelper.ToDbValue. RuntimeHelpers.GetObjectValue then
            // returns a boxed copy if that result is a value type, or the same reference
            // otherwise.
            App.Data4.DbAdapterHelper.AddParameter(command, App.Resources.StringTable.Dkz(), RuntimeHelpers.GetObjectValue(App.Data4.RecordHelper.ToDbValue(name)), DbType.String);
            App.Data4.DbAdapterHelper.AddParameter(command, App.Resources.StringTable.vf(), id, DbType.Guid);
            return command;
        }
    }
}
