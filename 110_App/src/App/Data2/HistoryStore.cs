/*
 * Builds the SQL commands for a history table and the records grouped with it under outcome,
 * transfer, payment and root names. The constructor builds them once through InitializeCommands
 * and exposes them as public fields or properties for callers to run. SQL text comes from
 * StringTable entries, sometimes joined with SqlConstants fragments. Several statements differ by
 * connection kind, taking an OleDb variant or another variant at build time. The inherited insert,
 * update and delete commands get typed, sized parameters, while four hiding properties hold
 * separate commands under the same names. CreateRootLookup and CreateOutcomeLookup build a fresh
 * parameterized command on each call.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data2
{
    /// <summary>
    /// Commands are public state set in the constructor; callers read them and run them on the
    /// connection given at construction, and any caller may replace the plain public fields
    /// afterwards.
    /// </summary>
    [ComVisible(true)]
    public class HistoryStore : AdapterBase
    {


        /// <summary>
        /// Join condition comparing hist_id with root_id on the CCH alias, so a row matches only
        /// when its history id equals its root id.
        /// </summary>
        public const string HistRootJoinClause = "CCH.hist_id=CCH.root_id";


        public IDbCommand SelectRootByHistId;

        public IDbCommand SelectOutcomeByFlag;

        [AccessedThroughProperty("deleteByOutcomeId")]
        private IDbCommand _deleteByOutcomeId;

        /// <summary>
        /// Hides the inherited SelectCommand with a slot backed by _deleteByOutcomeId; writes to
        /// base.SelectCommand reach the inherited member instead, so after InitializeCommands the
        /// two names hold different commands.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return _deleteByOutcomeId;
            }
            // Synchronized locks on this instance for each set, so concurrent setters run one at a
            // time; the getter takes no lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _deleteByOutcomeId = value;
            }
        }

        public IDbCommand InsertHistory;

        public IDbCommand UpdateHistory;

        public IDbCommand DeleteHistory;

        public IDbCommand SelectHistory;

        public IDbCommand SelectHistoryByRoot;

        public IDbCommand SelectHistoryWithoutRoot;

        public IDbCommand CountHistory;

        public IDbCommand SelectHistoryTotals;

        public IDbCommand SelectOutcomes;

        public IDbCommand SelectOutcomeById;

        public IDbCommand UpdateOutcome;

        public IDbCommand InsertOutcome;

        public IDbCommand DeleteOutcome;

        public IDbCommand SelectOutcomeTotals;

        public IDbCommand UpdateOutcomeTotals;

        public IDbCommand SelectTransfers;

        public IDbCommand UpdateTransfers;

        public IDbCommand SelectTransferById;

        public IDbCommand UpdateTransferById;

        public IDbCommand SelectPaidOutcomes;

        public IDbCommand UpdatePaidOutcomes;

        public IDbCommand SelectRootsByStatus;

        public IDbCommand SelectRootsByState;

        public IDbCommand InsertRoot;

        [AccessedThroughProperty("selectRootsByClaimId")]
        private IDbCommand _selectRootsByClaimId;

        /// <summary>
        /// Hides the inherited InsertCommand; this.InsertCommand and base.InsertCommand are
        /// distinct slots, and only the base one gets parameters in InitializeCommands.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._selectRootsByClaimId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectRootsByClaimId = value;
            }
        }

        public IDbCommand SelectOutcomeKeys;

        [AccessedThroughProperty("selectByOutcomeId")]
        private IDbCommand _selectByOutcomeId;

        /// <summary>
        /// Hides the inherited UpdateCommand; this slot is set from DIz, apart from the
        /// parameterized base.UpdateCommand.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._selectByOutcomeId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectByOutcomeId = value;
            }
        }

        [AccessedThroughProperty("selectByTransferAccountTransactions")]
        private IDbCommand _selectByTransferAccountTransactions;

        /// <summary>
        /// Hides the inherited DeleteCommand; this slot is set from DiA, while base.DeleteCommand
        /// is built from DiL.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return this._selectByTransferAccountTransactions;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectByTransferAccountTransactions = value;
            }
        }

        public IDbCommand SelectPayments;

        public IDbCommand SelectPaymentsByClaim;

        public IDbCommand SelectPaymentsByOutcome;

        public IDbCommand SelectPaymentsByHist;

        public IDbCommand SelectTransferAccount;

        public IDbCommand SelectTransferByOutcome;

        [AccessedThroughProperty("updateOutcomeIdByHistId")]
        private IDbCommand _updateOutcomeIdByHistId;

        public virtual IDbCommand UpdateOutcomeIdByHistId
        {
            get
            {
                return this._updateOutcomeIdByHistId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._updateOutcomeIdByHistId = value;
            }
        }

        [AccessedThroughProperty("updateDatePaidByOutcomeIdInfo")]
        private IDbCommand _updateDatePaidByOutcomeIdInfo;

        public virtual IDbCommand UpdateDatePaidByOutcomeIdInfo
        {
            get
            {
                return this._updateDatePaidByOutcomeIdInfo;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._updateDatePaidByOutcomeIdInfo = value;
            }
        }

        [AccessedThroughProperty("updateSumPaidByHistId")]
        private IDbCommand _updateSumPaidByHistId;

        public virtual IDbCommand UpdateSumPaidByHistId
        {
            get
            {
                return this._updateSumPaidByHistId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._updateSumPaidByHistId = value;
            }
        }

        [AccessedThroughProperty("clearOutcomeId")]
        private IDbCommand _clearOutcomeId;

        /// <summary>
        /// Set once in InitializeCommands with a single Guid parameter; the other three
        /// property-backed commands above get none there.
        /// </summary>
        public virtual IDbCommand ClearOutcomeId
        {
            get
            {
                return this._clearOutcomeId;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._clearOutcomeId = value;
            }
        }

        /// <summary>
        /// The base constructor runs first, so Connection is available when InitializeCommands
        /// checks the connection kind.
        /// </summary>
        public HistoryStore(ref IDbConnection connection)
            : base(ref connection)
        {
            this.InitializeCommands();
        }

        /// <summary>
        /// Returns cFb for OleDb connections and cFC for any other kind; Interaction.IIf evaluates
        /// both arguments, so both StringTable calls run each time. It supplies the first
        /// provider-dependent piece of the inherited insert and update SQL.
        /// </summary>
        private string GetFirstProviderFragment()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, (object)StringTable.cFb(), (object)StringTable.cFC()));
        }

        /// <summary>
        /// Second provider-dependent piece of the same insert and update SQL: cFc for OleDb, cFD
        /// otherwise.
        /// </summary>
        private string GetSecondProviderFragment()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, (object)StringTable.cFc(), (object)StringTable.cFD()));
        }

        /// <summary>
        /// Commands assigned through base. land in AdapterBase members, while this.SelectCommand,
        /// InsertCommand, UpdateCommand and DeleteCommand land in the hiding properties, so each of
        /// those names ends up holding two different commands.
        /// </summary>
        private void InitializeCommands()
        {
            // Maps source table ui to data set table aSx on the shared adapter, so fills that
            // return source table ui produce table aSx.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aSx());
            this.InsertHistory = this.CreateCommand2(StringTable.DIT());
            this.UpdateHistory = this.CreateCommand2(StringTable.DIt());
            this.DeleteHistory = this.CreateCommand2(StringTable.DIU());
            base.SelectCommand = this.CreateCommand2(StringTable.DIu());
            this.SecondaryCommand = this.CreateCommand2(StringTable.DIV());
            this.SelectHistory = this.CreateCommand2(StringTable.DIv());
            // SelectHistoryByRoot and SelectHistoryWithoutRoot both splice SqlConstants.lmu
            // between two StringTable pieces; only the surrounding text differs.
            this.SelectHistoryByRoot = this.CreateCommand2(StringTable.DIW() + SqlConstants.lmu + StringTable.DIw());
            this.SelectOutcomeKeys = this.CreateCommand2(StringTable.DIX() + SqlConstants.lmq);
            this.SelectHistoryWithoutRoot = this.CreateCommand2(StringTable.DIx() + SqlConstants.lmu + StringTable.DIY());
            this.CountHistory = this.CreateCommand2(StringTable.DIy());
            // Goes to the hiding InsertCommand property, not to the inherited one that is built
            // later with parameters.
            this.InsertCommand = this.CreateCommand2(StringTable.DIZ());
            this.UpdateCommand = this.CreateCommand2(StringTable.DIz());
            this.DeleteCommand = this.CreateCommand2(StringTable.DiA());
            this.SelectTransferById = this.CreateCommand2(StringTable.Dia());
            this.SelectTransfers = this.CreateCommand2(StringTable.DiB());
            this.UpdateTransfers = this.CreateCommand2(StringTable.Dib());
            this.SelectHistoryTotals = this.CreateCommand2(StringTable.DiC());
            this.SelectOutcomes = this.CreateCommand2(StringTable.Dic());
            this.SelectOutcomeById = this.CreateCommand2(StringTable.DiD());
            this.UpdateOutcome = this.CreateCommand2(StringTable.Did());
            this.InsertOutcome = this.CreateCommand2(StringTable.DiE());
            this.DeleteOutcome = this.CreateCommand2(StringTable.Die());
            this.SelectOutcomeTotals = this.CreateCommand2(StringTable.DiF());
            this.UpdateOutcomeTotals = this.CreateCommand2(StringTable.Dif());
            this.UpdateTransferById = this.CreateCommand2(StringTable.DiG());
            // The status and state queries share Dig and DiH and differ only in the middle
            // constant, lms versus lmt.
            this.SelectRootsByStatus = this.CreateCommand2(StringTable.Dig() + SqlConstants.lms + StringTable.DiH());
            this.SelectRootsByState = this.CreateCommand2(StringTable.Dig() + SqlConstants.lmt + StringTable.DiH());
            this.SelectPaidOutcomes = this.CreateCommand2(StringTable.Dih());
            this.UpdatePaidOutcomes = this.CreateCommand2(StringTable.DiI());
            this.InsertRoot = this.CreateCommand2(StringTable.Dii());
            // Inherited insert SQL is DiJ, first provider piece, LocalText487, second provider
            // piece, then Dij, so its text depends on the connection kind. Fifteen parameters
            // follow in a fixed order; with positional placeholders as OleDb uses, that order must
            // match the placeholders in the SQL.
            base.InsertCommand = this.CreateCommand2(StringTable.DiJ() + this.GetFirstProviderFragment() + StringTable.LocalText487() + this.GetSecondProviderFragment() + StringTable.Dij());
            // Guid, Int64, DateTime and Currency parameters pass size 0, while strings get 255 or
            // 100.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aHu(), DbType.Guid, 0, StringTable.aHu());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText696(), DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azP(), DbType.Int64, 0, StringTable.azP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aGJ(), DbType.String, 255, StringTable.aGJ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText700(), DbType.DateTime, 0, StringTable.LocalText700());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bIu(), DbType.DateTime, 0, StringTable.bIu());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azq(), DbType.String, 255, StringTable.azq());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bkz(), DbType.Currency, 0, StringTable.bkz());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CVB(), DbType.Currency, 0, StringTable.CVB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CVb(), DbType.String, 100, StringTable.CVb());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bIU(), DbType.Currency, 0, StringTable.bIU());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azQ(), DbType.Guid, 0, StringTable.azQ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.azp(), DbType.Guid, 0, StringTable.azp());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aHU(), DbType.Guid, 0, StringTable.aHU());
            // Same fifteen parameters as the insert except aHu, which moves from first to last, so
            // under positional binding it fills the final placeholder of this statement.
            base.UpdateCommand = this.CreateCommand2(StringTable.DiK() + this.GetFirstProviderFragment() + StringTable.DfV() + this.GetSecondProviderFragment() + StringTable.Dik());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText696(), DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azP(), DbType.Int64, 0, StringTable.azP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aGJ(), DbType.String, 255, StringTable.aGJ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText700(), DbType.DateTime, 0, StringTable.LocalText700());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bIu(), DbType.DateTime, 0, StringTable.bIu());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azq(), DbType.String, 255, StringTable.azq());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bkz(), DbType.Currency, 0, StringTable.bkz());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CVB(), DbType.Currency, 0, StringTable.CVB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CVb(), DbType.String, 100, StringTable.CVb());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bIU(), DbType.Currency, 0, StringTable.bIU());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azQ(), DbType.Guid, 0, StringTable.azQ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.azp(), DbType.Guid, 0, StringTable.azp());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aHU(), DbType.Guid, 0, StringTable.aHU());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aHu(), DbType.Guid, 0, StringTable.aHu());
            // The inherited delete takes only aHu.
            base.DeleteCommand = this.CreateCommand2(StringTable.DiL());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.aHu(), DbType.Guid, 0, StringTable.aHu());
            this.SelectRootByHistId = this.CreateCommand2(StringTable.Dil());
            DbAdapterHelper.AddSizedParameter(this.SelectRootByHistId, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            this.SelectOutcomeByFlag = this.CreateCommand2(StringTable.DiM());
            // The parameter is named aFO while the fifth argument is LocalText696, which the
            // insert uses as its own parameter name; the payment and transfer lookups by outcome
            // below repeat this pairing.
            DbAdapterHelper.AddSizedParameter(this.SelectOutcomeByFlag, StringTable.aFO(), DbType.Guid, 0, StringTable.LocalText696());
            // Assigns the hiding SelectCommand property, not base.SelectCommand, which was set
            // earlier from DIu.
            this.SelectCommand = this.CreateCommand2(StringTable.Dim());
            // Named aHr with aHU as the fifth argument; ClearOutcomeId below uses the same pair.
            DbAdapterHelper.AddSizedParameter(this.SelectCommand, StringTable.aHr(), DbType.Guid, 0, StringTable.aHU());
            this.SelectPayments = this.CreateCommand2(StringTable.DiN());
            this.SelectPaymentsByClaim = this.CreateCommand2(StringTable.Din());
            DbAdapterHelper.AddSizedParameter(this.SelectPaymentsByClaim, StringTable.aHX(), DbType.Guid, 0, StringTable.aHX());
            this.SelectPaymentsByOutcome = this.CreateCommand2(StringTable.DiO());
            DbAdapterHelper.AddSizedParameter(this.SelectPaymentsByOutcome, StringTable.aFO(), DbType.Guid, 0, StringTable.LocalText696());
            this.SelectPaymentsByHist = this.CreateCommand2(StringTable.Dio());
            DbAdapterHelper.AddSizedParameter(this.SelectPaymentsByHist, StringTable.aHp(), DbType.Guid, 0, StringTable.aHu());
            this.SelectTransferByOutcome = this.CreateCommand2(StringTable.DiP());
            DbAdapterHelper.AddSizedParameter(this.SelectTransferByOutcome, StringTable.aFO(), DbType.Guid, 0, StringTable.LocalText696());
            // SelectTransferAccount is the only field chosen by an explicit branch: Dip for OleDb,
            // DiQ for every other kind.
            if ((DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb))
            {
                this.SelectTransferAccount = this.CreateCommand2(StringTable.Dip());
            }
            else
            {
                this.SelectTransferAccount = this.CreateCommand2(StringTable.DiQ());
            }
            this.UpdateOutcomeIdByHistId = this.CreateCommand2(StringTable.Diq());
            this.UpdateDatePaidByOutcomeIdInfo = this.CreateCommand2(StringTable.DiR());
            this.UpdateSumPaidByHistId = this.CreateCommand2(StringTable.Dir());
            this.ClearOutcomeId = this.CreateCommand2(StringTable.DiS());
            DbAdapterHelper.AddSizedParameter(this.ClearOutcomeId, StringTable.aHr(), DbType.Guid, 0, StringTable.aHU());
        }

        /// <summary>
        /// Builds a new command per call from four fixed pieces and binds id as the Guid parameter
        /// LocalText649. The command is returned and not stored on the instance, so only the caller
        /// holds it.
        /// </summary>
        public IDbCommand CreateRootLookup(System.Guid id)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.Dis());
            sql.Append(StringTable.DiT());
            sql.Append(StringTable.DIq());
            // Formats Dit with SqlConstants.lmu as argument 0.
            sql.AppendFormat(StringTable.Dit(), SqlConstants.lmu);
            IDbCommand command = CreateCommand2(sql.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
            return command;
        }

        /// <summary>
        /// Like CreateRootLookup, returns a fresh command with id bound as LocalText649. The
        /// leading piece depends on the connection: DiU for OleDb, Diu for Npgsql, nothing for any
        /// other kind; for Npgsql the SQL is Diu + bIR + LocalText691 + DiV + Div.
        /// </summary>
        public IDbCommand CreateOutcomeLookup(System.Guid id)
        {
            StringBuilder sql = new StringBuilder();
            if ((DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb))
            {
                sql.Append(StringTable.DiU());
            }
            else if ((DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.Npgsql))
            {
                sql.Append(StringTable.Diu());
            }
            sql.Append(StringTable.bIR());
            sql.Append(StringTable.LocalText691());
            sql.Append(StringTable.DiV());
            sql.Append(StringTable.Div());
            IDbCommand command = CreateCommand2(sql.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
            return command;
        }
    }
}
