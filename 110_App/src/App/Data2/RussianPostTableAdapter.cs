/*
 * Builds an adapter whose constructor maps source table ui() to tj() and then creates thirty
 * commands through CreateCommand2 from StringTable texts. Six of them go into inherited slots:
 * InsertCommand, SecondaryCommand, SelectCommand, UpdateCommand, DeleteCommand and WriteCommand.
 * The other twenty-four go into public fields. The class declares no hiding properties, so
 * this.InsertCommand and the like refer to the inherited members. Only three commands get
 * parameters: the insert and the inherited update with twenty-three each, and
 * updateRussianPostCommand with seventeen. One command text is assembled from nine fragments.
 */
namespace App.Data2 {
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Runtime.InteropServices;
    using App.Data4;
    using App.Resources;
    
    
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RussianPostTableAdapter : DataSync.AdapterBase {
        /// <summary>
        /// All twenty-four command fields are public and writable. Any code can replace one after
        /// construction, and there is no synchronized setter as in the other adapters.
        /// </summary>
        public System.Data.IDbCommand byIdCommand;
        
        public System.Data.IDbCommand byDateCommand;
        
        public System.Data.IDbCommand byRegistryCommand;
        
        public System.Data.IDbCommand byStatusCommand;
        
        public System.Data.IDbCommand byManProcCommand;
        
        /// <summary>
        /// Distinct from the inherited UpdateCommand despite the similar name.
        /// InitUpdateRecordCommand fills this field with a parameterless command, while
        /// InitUpdateCommand gives the inherited one twenty-three parameters.
        /// </summary>
        public System.Data.IDbCommand updateCommand;
        
        /// <summary>
        /// Distinct from the inherited DeleteCommand. InitDeleteRecordCommand fills this field from
        /// DdL(), and InitDeleteCommand fills the inherited slot from Ddo().
        /// </summary>
        public System.Data.IDbCommand deleteCommand;
        
        public System.Data.IDbCommand countCommand;
        
        /// <summary>
        /// Filled by InitUpdateRussianPostCommand with seventeen parameters drawn from the update
        /// command's pairs.
        /// </summary>
        public System.Data.IDbCommand updateRussianPostCommand;
        
        public System.Data.IDbCommand selectRecordCommand;
        
        /// <summary>
        /// Built from a different text than byRegistryCommand, so the two fields hold different
        /// commands.
        /// </summary>
        public System.Data.IDbCommand selectByRegistryCommand;
        
        public System.Data.IDbCommand lastNumberCommand;
        
        public System.Data.IDbCommand selectOpenCommand;
        
        public System.Data.IDbCommand selectClosedCommand;
        
        public System.Data.IDbCommand selectPendingCommand;
        
        public System.Data.IDbCommand selectArchivedCommand;
        
        public System.Data.IDbCommand selectTransferCommand;
        
        public System.Data.IDbCommand selectReturnCommand;
        
        public System.Data.IDbCommand selectDeliveredCommand;
        
        /// <summary>
        /// Built from the same text as byIdCommand, but by a separate CreateCommand2 call.
        /// </summary>
        public System.Data.IDbCommand selectByIdAltCommand;
        
        public System.Data.IDbCommand selectByRegionCommand;
        
        /// <summary>
        /// Holds the command whose text InitComplexCommand assembles from nine fragments.
        /// </summary>
        public System.Data.IDbCommand selectComplexCommand;
        
        public System.Data.IDbCommand selectTrackingCommand;
        
        public System.Data.IDbCommand selectLastCommand;
        
        /// <summary>
        /// The connection is passed by ref to the base constructor, so a reassignment there reaches
        /// the caller. DataAdapter must exist afterwards, because InitTableMappings runs first.
        /// </summary>
        public RussianPostTableAdapter(ref System.Data.IDbConnection connection) : 
                base(ref connection) {
            // The mapping is added before any command is created. Each later call fills a
            // different slot, and none reads a slot another one fills.
            InitTableMappings();
            InitInsertCommand();
            InitSecondaryCommand();
            InitSelectCommand();
            InitByIdCommand();
            InitByDateCommand();
            InitByRegistryCommand();
            InitByStatusCommand();
            InitByManProcCommand();
            InitComplexCommand();
            InitUpdateRecordCommand();
            InitDeleteRecordCommand();
            InitCountCommand();
            InitLastNumberCommand();
            InitSelectByRegistryCommand();
            InitSelectOpenCommand();
            InitSelectClosedCommand();
            InitSelectPendingCommand();
            InitSelectArchivedCommand();
            InitSelectTransferCommand();
            InitSelectReturnCommand();
            InitSelectDeliveredCommand();
            InitSelectByIdAltCommand();
            InitSelectByRegionCommand();
            InitSelectTrackingCommand();
            InitUpdateCommand();
            InitUpdateRussianPostCommand();
            InitSelectRecordCommand();
            InitSelectLastCommand();
            InitDeleteCommand();
            InitWriteCommand();
        }

        private void InitInsertCommand() {
            // Adds twenty-three parameters to the inherited insert command, starting with the
            // aaP/alK pair: six Guid, eight String, three DateTime, four Boolean, one Int32 and
            // one Int16. Three of the Booleans and the Int16 pass a size of 2, VH passes 0, and
            // String sizes are 50, 255 or 0.
            this.InsertCommand = this.CreateCommand2(StringTable.CachedString16570());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aaP(), System.Data.DbType.Guid, 0, StringTable.alK());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aaq(), System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CHg(), System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CHH(), System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.wK(), System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString16571(), System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString16573(), System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aJU(), System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ale(), System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aBE(), System.Data.DbType.DateTime, 0, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString16575(), System.Data.DbType.DateTime, 0, StringTable.CachedString16576());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.apE(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CHI(), System.Data.DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aaQ(), System.Data.DbType.Boolean, 2, StringTable.CachedString16577());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.Chc(), System.Data.DbType.String, 0, StringTable.CachedString16578());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString16579(), System.Data.DbType.String, 0, StringTable.bHa());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.ChC(), System.Data.DbType.Int32, 0, StringTable.CachedString16580());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.VH(), System.Data.DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aBc(), System.Data.DbType.Boolean, 2, StringTable.CachedString16581());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aFO(), System.Data.DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.CachedString16582(), System.Data.DbType.Int16, 2, StringTable.BnR());
            DbAdapterHelper.AddSizedParameter(this.InsertCommand, StringTable.aBb(), System.Data.DbType.Boolean, 2, StringTable.CachedString16583());
        }

        private void InitSecondaryCommand() {
            this.SecondaryCommand = this.CreateCommand2(StringTable.CachedString16584());
        }

        private void InitSelectCommand() {
            // this.SelectCommand is the inherited member here, since this class does not hide it.
            this.SelectCommand = this.CreateCommand2(StringTable.CachedString16585());
        }

        private void InitByIdCommand() {
            this.byIdCommand = this.CreateCommand2(StringTable.CachedString16586());
        }

        private void InitByDateCommand() {
            this.byDateCommand = this.CreateCommand2(StringTable.CachedString16587());
        }

        private void InitSelectByRegistryCommand() {
            // Uses CachedString16588, while byRegistryCommand uses CachedString16590.
            this.selectByRegistryCommand = this.CreateCommand2(StringTable.CachedString16588());
        }

        private void InitLastNumberCommand() {
            this.lastNumberCommand = this.CreateCommand2(StringTable.CachedString16589());
        }

        private void InitByRegistryCommand() {
            this.byRegistryCommand = this.CreateCommand2(StringTable.CachedString16590());
        }

        private void InitSelectOpenCommand() {
            this.selectOpenCommand = this.CreateCommand2(StringTable.CachedString16591());
        }

        private void InitSelectClosedCommand() {
            this.selectClosedCommand = this.CreateCommand2(StringTable.CachedString16592());
        }

        private void InitSelectPendingCommand() {
            this.selectPendingCommand = this.CreateCommand2(StringTable.CachedString16593());
        }

        private void InitSelectArchivedCommand() {
            this.selectArchivedCommand = this.CreateCommand2(StringTable.CachedString16594());
        }

        private void InitSelectTransferCommand() {
            this.selectTransferCommand = this.CreateCommand2(StringTable.CachedString16595());
        }

        private void InitSelectReturnCommand() {
            this.selectReturnCommand = this.CreateCommand2(StringTable.DdE());
        }

        private void InitSelectDeliveredCommand() {
            this.selectDeliveredCommand = this.CreateCommand2(StringTable.Dde());
        }

        private void InitSelectByIdAltCommand() {
            // Same text as InitByIdCommand, giving a second command object for that text in a
            // separate field.
            this.selectByIdAltCommand = this.CreateCommand2(StringTable.CachedString16586());
        }

        private void InitSelectTrackingCommand() {
            this.selectTrackingCommand = this.CreateCommand2(StringTable.DdF());
        }

        private void InitByStatusCommand() {
            this.byStatusCommand = this.CreateCommand2(StringTable.Ddf());
        }

        private void InitByManProcCommand() {
            this.byManProcCommand = this.CreateCommand2(StringTable.DdG());
        }

        private void InitComplexCommand() {
            // Appends nine StringTable fragments in order with nothing added between them. Each
            // fragment must therefore carry any spacing it needs at its boundaries. The command is
            // created once from the joined result.
            System.Text.StringBuilder sql = new System.Text.StringBuilder();
            sql.Append(StringTable.acP());
            sql.Append(StringTable.Ddg());
            sql.Append(StringTable.DdH());
            sql.Append(StringTable.Ddh());
            sql.Append(StringTable.DdI());
            sql.Append(StringTable.Ddi());
            sql.Append(StringTable.DdJ());
            sql.Append(StringTable.Ddj());
            sql.Append(StringTable.DdK());
            this.selectComplexCommand = this.CreateCommand2(sql.ToString());
        }

        private void InitUpdateRecordCommand() {
            // Fills the updateCommand field, not the inherited UpdateCommand, and adds no
            // parameters.
            this.updateCommand = this.CreateCommand2(StringTable.Ddk());
        }

        private void InitDeleteRecordCommand() {
            this.deleteCommand = this.CreateCommand2(StringTable.DdL());
        }

        private void InitCountCommand() {
            this.countCommand = this.CreateCommand2(StringTable.Ddl());
        }

        private void InitSelectByRegionCommand() {
            this.selectByRegionCommand = this.CreateCommand2(StringTable.DdM());
        }

        private void InitUpdateCommand() {
            // Uses the same twenty-three pairs as InitInsertCommand, in a different order. The
            // aaP/alK pair moves from first to last. The CachedString16575 and aBE DateTime pairs
            // swap places, as do the Chc and CachedString16579 String pairs. The CachedString16582
            // Int16 pair passes size 0 here instead of 2.
            this.UpdateCommand = this.CreateCommand2(StringTable.Ddm());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aaq(), System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CHg(), System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CHH(), System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.wK(), System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString16571(), System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString16573(), System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aJU(), System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ale(), System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString16575(), System.Data.DbType.DateTime, 0, StringTable.CachedString16576());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aBE(), System.Data.DbType.DateTime, 0, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.apE(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CHI(), System.Data.DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aaQ(), System.Data.DbType.Boolean, 2, StringTable.CachedString16577());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString16579(), System.Data.DbType.String, 0, StringTable.bHa());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.Chc(), System.Data.DbType.String, 0, StringTable.CachedString16578());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.ChC(), System.Data.DbType.Int32, 0, StringTable.CachedString16580());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.VH(), System.Data.DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aBc(), System.Data.DbType.Boolean, 2, StringTable.CachedString16581());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aFO(), System.Data.DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.CachedString16582(), System.Data.DbType.Int16, 0, StringTable.BnR());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aBb(), System.Data.DbType.Boolean, 2, StringTable.CachedString16583());
            DbAdapterHelper.AddSizedParameter(this.UpdateCommand, StringTable.aaP(), System.Data.DbType.Guid, 0, StringTable.alK());
        }

        private void InitUpdateRussianPostCommand() {
            // Seventeen parameters, each using one string for both text arguments. They are the
            // last arguments of the update command's pairs, in the same order, with the ChC, VH,
            // aBc, aFO, CachedString16582 and aBb pairs dropped, so alK again comes last. vY
            // passes size 255 here where the update passes 0.
            this.updateRussianPostCommand = this.CreateCommand2(StringTable.DdN());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.cTx(), System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString747(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.abA(), System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.bLI(), System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.LocalText698(), System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString16572(), System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString16574(), System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.bLc(), System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.abB(), System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString16576(), System.Data.DbType.DateTime, 0, StringTable.CachedString16576());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.LocalText701(), System.Data.DbType.DateTime, 0, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.tP(), System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.vY(), System.Data.DbType.String, 255, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString16577(), System.Data.DbType.Boolean, 2, StringTable.CachedString16577());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.bHa(), System.Data.DbType.String, 0, StringTable.bHa());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.CachedString16578(), System.Data.DbType.String, 0, StringTable.CachedString16578());
            DbAdapterHelper.AddSizedParameter(this.updateRussianPostCommand, StringTable.alK(), System.Data.DbType.Guid, 0, StringTable.alK());
        }

        private void InitSelectLastCommand() {
            this.selectLastCommand = this.CreateCommand2(StringTable.Ddn());
        }

        private void InitSelectRecordCommand() {
            this.selectRecordCommand = this.CreateCommand2(StringTable.DdO());
        }

        private void InitDeleteCommand() {
            // Assigns the inherited DeleteCommand, separate from the deleteCommand field filled by
            // InitDeleteRecordCommand.
            this.DeleteCommand = this.CreateCommand2(StringTable.Ddo());
        }

        private void InitWriteCommand() {
            // WriteCommand is an inherited slot that only this adapter fills. It gets no
            // parameters.
            this.WriteCommand = this.CreateCommand2(StringTable.DdP());
        }

        /// <summary>
        /// DebuggerStepThrough makes the debugger step over this method.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitTableMappings() {
            // Maps source table ui() to tj(), the same source name the log and mail registry
            // adapters map to their own tables.
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tj());
        }
    }
}
