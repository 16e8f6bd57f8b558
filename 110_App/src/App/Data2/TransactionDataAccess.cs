/*
 * Builds and holds the database commands that read, insert, update and delete account transaction
 * rows for an adapter derived from DataSync.AdapterBase. The constructor hands the connection to
 * the base by reference and then calls InitializeCommands. That method maps the adapter's default
 * table to ACCOUNTTRANSACTIONS, creates the base select, insert, update and delete commands, and
 * creates most of the named commands kept in the properties. Some command text depends on the
 * connection kind reported by DbConnectionManager, so one class serves Npgsql and other providers.
 * Other commands are built per call: BuildAccountSummaryCommand gets its condition and parameters
 * from BuildAccountSummaryFilter, and GetAmountsCommand creates its command lazily on first use.
 */
using System;
using System.Data;
using System.Runtime.InteropServices; 
using GARTARO.Domain;
using App.Data4;
using App.Resources;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace App.Data2
{
    /// <summary>
    /// Обеспечивает доступ к источнику данных.
    /// </summary>
    [ComVisible(true)]
    public class TransactionDataAccess: global::DataSync.AdapterBase
    {
        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByDocInfo")]
        private IDbCommand _selectByDocInfo;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByMergeIdCommand")]
        private IDbCommand _selectByMergeIdCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectAccountOpeningTransactionCommand")]
        private IDbCommand _selectAccountOpeningTransactionCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListByAccountCommand")]
        private IDbCommand _selectListByAccountCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListByAccountAndTypeCommand")]
        private IDbCommand _selectListByAccountAndTypeCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListOrderByDateCommand")]
        private IDbCommand _selectListOrderByDateCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListByTypeCommand")]
        private IDbCommand _selectListByTypeCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListByTypeCommand2")]
        private IDbCommand _selectListByTypeCommand2;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectIncomeByAccountAndManprocIdCommand")]
        private IDbCommand _selectIncomeByAccountAndManprocIdCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectIncomeByAccountAndManprocIdIsConfirmedCommand")]
        private IDbCommand _selectIncomeByAccountAndManprocIdIsConfirmedCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectListByAccountNameAndTypeCommand")]
        private IDbCommand _selectListByAccountNameAndTypeCommand;

        /// <summary>
        /// Исполняемая комманда для удаления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("deleteMergedCommand")]
        private IDbCommand _deleteMergedCommand;

        /// <summary>
        /// Исполняемая комманда для удаления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("deleteWithNoPairCommand")]
        private IDbCommand _deleteWithNoPairCommand;

        /// <summary>
        /// Исполняемая комманда для удаления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("deleteByCurrentClaimId")]
        private IDbCommand _deleteByCurrentClaimId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByTypeAccountIDCommand")]
        private IDbCommand _selectByTypeAccountIDCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectAllTransactionForSearchCommand")]
        private IDbCommand _selectAllTransactionForSearchCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectAccountSummaryTransactionsByManProcId")]
        private IDbCommand _selectAccountSummaryTransactionsByManProcId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByAccountID")]
        private IDbCommand _selectByAccountID;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByCurrentClaimId")]
        private IDbCommand _selectByCurrentClaimId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByDebtorAccountId")]
        private IDbCommand _selectByDebtorAccountId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectBalanceGridDataCommand")]
        private IDbCommand _selectBalanceGridDataCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectAccountTransactionsFedresursNumberAndDebtors")]
        private IDbCommand _selectAccountTransactionsFedresursNumberAndDebtors;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectIncomePrimaryAccountTransactionsCommand")]
        private IDbCommand _selectIncomePrimaryAccountTransactionsCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByDebtorDebtID")]
        private IDbCommand _selectByDebtorDebtID;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectIncomeByManProcId")]
        private IDbCommand _selectIncomeByManProcId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectOutcomeByManProcIdLivingWage")]
        private IDbCommand _selectOutcomeByManProcIdLivingWage;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectIncomeByManProcIdAndDebtorDebtId")]
        private IDbCommand _selectIncomeByManProcIdAndDebtorDebtId;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectTransactionIdAndOutcomeIsConfirmedByManprocId")]
        private IDbCommand _selectTransactionIdAndOutcomeIsConfirmedByManprocId;

        /// <summary>
        /// Исполняемая комманда для выборки данных ByManProcIdForPeriod
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectByManProcIdForPeriodCommand")]
        private IDbCommand _selectByManProcIdForPeriodCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectBySaleItemIdComand")]
        private IDbCommand _selectBySaleItemIdComand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectBySaleDebtorDebtIdComand")]
        private IDbCommand _selectBySaleDebtorDebtIdComand;

        /// <summary>
        /// Исполняемая комманда для обновления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("updateTransactionByCurrentClaimCommand")]
        private IDbCommand _updateTransactionByCurrentClaimCommand;

        /// <summary>
        /// Исполняемая комманда для обновления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("updateTransactionByCurrentClaimHistCommand")]
        private IDbCommand _updateTransactionByCurrentClaimHistCommand;

        /// <summary>
        /// Исполняемая комманда для обновления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("updateHasPinnedFileCommand")]
        private IDbCommand _updateHasPinnedFileCommand;

        /// <summary>
        /// Исполняемая комманда для обновления данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("updateHasPinnedFileAllToFalseCommand")]
        private IDbCommand _updateHasPinnedFileAllToFalseCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("hasAccountTransactionsCommand")]
        private IDbCommand _hasAccountTransactionsCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных.
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("selectAccountTransactionsCommand")]
        private IDbCommand _selectAccountTransactionsCommand;

        /// <summary>
        /// Исполняемая комманда для выборки данных "Вся информация по транзанкциям по параметрам"
        /// </summary>
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("_selectAmountsByManprocId")]
        private IDbCommand __selectAmountsByManprocId;

        /// <summary>
        /// Wraps _selectByDocInfo. The setter is marked Synchronized, so the runtime locks on this
        /// object for the assignment. Setters of every wrapper in this class share that one
        /// object-wide lock and therefore run one at a time.
        /// </summary>
        internal virtual IDbCommand selectByDocInfo
        {
            // The getter takes no lock, so a read can run while another thread is inside a
            // synchronized setter.
            get { return this._selectByDocInfo; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByDocInfo = value; }
        }

        /// <summary>
        /// Assigned once from InitializeCommands, like the other wrappers. Replacing it later
        /// through this setter swaps the command object for every later caller.
        /// </summary>
        internal virtual IDbCommand selectByMergeIdCommand
        {
            get { return this._selectByMergeIdCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByMergeIdCommand = value; }
        }

        /// <summary>
        /// Its command text is built in InitializeCommands by appending the integer 5 to a fixed
        /// string.
        /// </summary>
        internal virtual IDbCommand selectAccountOpeningTransactionCommand
        {
            get { return this._selectAccountOpeningTransactionCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectAccountOpeningTransactionCommand = value; }
        }

        internal virtual IDbCommand selectListByAccountCommand
        {
            get { return this._selectListByAccountCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListByAccountCommand = value; }
        }

        internal virtual IDbCommand selectListByAccountAndTypeCommand
        {
            get { return this._selectListByAccountAndTypeCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListByAccountAndTypeCommand = value; }
        }

        internal virtual IDbCommand selectListOrderByDateCommand
        {
            get { return this._selectListOrderByDateCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListOrderByDateCommand = value; }
        }

        /// <summary>
        /// This command and selectListByTypeCommand2 are separate objects built from different
        /// texts. Changing one does not change the other.
        /// </summary>
        internal virtual IDbCommand selectListByTypeCommand
        {
            get { return this._selectListByTypeCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListByTypeCommand = value; }
        }

        internal virtual IDbCommand selectListByTypeCommand2
        {
            get { return this._selectListByTypeCommand2; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListByTypeCommand2 = value; }
        }

        /// <summary>
        /// This command and the IsConfirmed variant below are created from separate texts in
        /// InitializeCommands. No parameters are attached to either of them there.
        /// </summary>
        internal virtual IDbCommand selectIncomeByAccountAndManprocIdCommand
        {
            get { return this._selectIncomeByAccountAndManprocIdCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectIncomeByAccountAndManprocIdCommand = value; }
        }

        internal virtual IDbCommand selectIncomeByAccountAndManprocIdIsConfirmedCommand
        {
            get { return this._selectIncomeByAccountAndManprocIdIsConfirmedCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectIncomeByAccountAndManprocIdIsConfirmedCommand = value; }
        }

        internal virtual IDbCommand selectListByAccountNameAndTypeCommand
        {
            get { return this._selectListByAccountNameAndTypeCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectListByAccountNameAndTypeCommand = value; }
        }

        /// <summary>
        /// Created in InitializeCommands as a command object separate from the base DeleteCommand
        /// and from deleteWithNoPairCommand.
        /// </summary>
        internal virtual IDbCommand deleteMergedCommand
        {
            get { return this._deleteMergedCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._deleteMergedCommand = value; }
        }

        internal virtual IDbCommand deleteWithNoPairCommand
        {
            get { return this._deleteWithNoPairCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._deleteWithNoPairCommand = value; }
        }

        internal virtual IDbCommand deleteByCurrentClaimId
        {
            get { return this._deleteByCurrentClaimId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._deleteByCurrentClaimId = value; }
        }

        internal virtual IDbCommand selectByTypeAccountIDCommand
        {
            get { return this._selectByTypeAccountIDCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByTypeAccountIDCommand = value; }
        }

        /// <summary>
        /// From this wrapper down to selectAccountTransactionsCommand, the properties are public
        /// rather than internal. Code outside the assembly can therefore read or replace these
        /// commands.
        /// </summary>
        public virtual IDbCommand selectAllTransactionForSearchCommand
        {
            get { return this._selectAllTransactionForSearchCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectAllTransactionForSearchCommand = value; }
        }

        public virtual IDbCommand selectAccountSummaryTransactionsByManProcId
        {
            get { return this._selectAccountSummaryTransactionsByManProcId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectAccountSummaryTransactionsByManProcId = value; }
        }

        /// <summary>
        /// Created in InitializeCommands with fixed text and no parameters attached.
        /// </summary>
        public virtual IDbCommand selectByAccountID
        {
            get { return this._selectByAccountID; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByAccountID = value; }
        }

        public virtual IDbCommand selectByCurrentClaimId
        {
            get { return this._selectByCurrentClaimId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByCurrentClaimId = value; }
        }

        public virtual IDbCommand selectByDebtorAccountId
        {
            get { return this._selectByDebtorAccountId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByDebtorAccountId = value; }
        }

        /// <summary>
        /// Created in InitializeCommands like the other selects. The parameters it may need are not
        /// added in this class.
        /// </summary>
        public virtual IDbCommand selectBalanceGridDataCommand
        {
            get { return this._selectBalanceGridDataCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectBalanceGridDataCommand = value; }
        }

        public virtual IDbCommand selectAccountTransactionsFedresursNumberAndDebtors
        {
            get { return this._selectAccountTransactionsFedresursNumberAndDebtors; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectAccountTransactionsFedresursNumberAndDebtors = value; }
        }

        public virtual IDbCommand selectIncomePrimaryAccountTransactionsCommand
        {
            get { return this._selectIncomePrimaryAccountTransactionsCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectIncomePrimaryAccountTransactionsCommand = value; }
        }

        public virtual IDbCommand selectByDebtorDebtID
        {
            get { return this._selectByDebtorDebtID; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByDebtorDebtID = value; }
        }

        public virtual IDbCommand selectIncomeByManProcId
        {
            get { return this._selectIncomeByManProcId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectIncomeByManProcId = value; }
        }

        public virtual IDbCommand selectOutcomeByManProcIdLivingWage
        {
            get { return this._selectOutcomeByManProcIdLivingWage; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectOutcomeByManProcIdLivingWage = value; }
        }

        public virtual IDbCommand selectIncomeByManProcIdAndDebtorDebtId
        {
            get { return this._selectIncomeByManProcIdAndDebtorDebtId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectIncomeByManProcIdAndDebtorDebtId = value; }
        }

        public virtual IDbCommand selectTransactionIdAndOutcomeIsConfirmedByManprocId
        {
            get { return this._selectTransactionIdAndOutcomeIsConfirmedByManprocId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectTransactionIdAndOutcomeIsConfirmedByManprocId = value; }
        }

        /// <summary>
        /// Created in InitializeCommands with fixed text. Nothing in this class binds period bounds
        /// to it.
        /// </summary>
        public virtual IDbCommand selectByManProcIdForPeriodCommand
        {
            get { return this._selectByManProcIdForPeriodCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectByManProcIdForPeriodCommand = value; }
        }

        public virtual IDbCommand selectBySaleItemIdComand
        {
            get { return this._selectBySaleItemIdComand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectBySaleItemIdComand = value; }
        }

        public virtual IDbCommand selectBySaleDebtorDebtIdComand
        {
            get { return this._selectBySaleDebtorDebtIdComand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectBySaleDebtorDebtIdComand = value; }
        }

        /// <summary>
        /// Assigned in InitializeCommands after the base DeleteCommand and the two extra delete
        /// commands. Its history counterpart is created on the next line of that method.
        /// </summary>
        public virtual IDbCommand updateTransactionByCurrentClaimCommand
        {
            get { return this._updateTransactionByCurrentClaimCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._updateTransactionByCurrentClaimCommand = value; }
        }

        public virtual IDbCommand updateTransactionByCurrentClaimHistCommand
        {
            get { return this._updateTransactionByCurrentClaimHistCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._updateTransactionByCurrentClaimHistCommand = value; }
        }

        /// <summary>
        /// This command and updateHasPinnedFileAllToFalseCommand are created one after the other in
        /// InitializeCommands, with no parameters attached to either.
        /// </summary>
        public virtual IDbCommand updateHasPinnedFileCommand
        {
            get { return this._updateHasPinnedFileCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._updateHasPinnedFileCommand = value; }
        }

        public virtual IDbCommand updateHasPinnedFileAllToFalseCommand
        {
            get { return this._updateHasPinnedFileAllToFalseCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._updateHasPinnedFileAllToFalseCommand = value; }
        }

        /// <summary>
        /// The entire command text of this command is one table name, which
        /// GetHasAccountTransactionsText chooses by connection kind.
        /// </summary>
        public virtual IDbCommand hasAccountTransactionsCommand
        {
            get { return this._hasAccountTransactionsCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._hasAccountTransactionsCommand = value; }
        }

        public virtual IDbCommand selectAccountTransactionsCommand
        {
            get { return this._selectAccountTransactionsCommand; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this._selectAccountTransactionsCommand = value; }
        }

        /// <summary>
        /// Private wrapper over the double-underscore field. Inside this class, GetAmountsCommand
        /// is the only code that reads or writes it. Its setter shares the object-wide lock used by
        /// the other synchronized setters.
        /// </summary>
        private IDbCommand _selectAmountsByManprocId
        {
            get { return this.__selectAmountsByManprocId; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set { this.__selectAmountsByManprocId = value; }
        }

        /// <summary>
        /// Returns the cached command and creates it through CreateCommand2 only while the wrapper
        /// still holds null. Every later call gets the same object, so parameters a caller adds to
        /// it stay attached for the next caller.
        /// </summary>
        public IDbCommand GetAmountsCommand()
        {
            if (this._selectAmountsByManprocId == null)
            {
                this._selectAmountsByManprocId = base.CreateCommand2("cs1");
            }
            return this._selectAmountsByManprocId;
        }

        /// <summary>
        /// Конструктор, устанавливает провайдер передачи данных.
        /// </summary>
        /// <param name="connection">
        /// Соединение.
        /// </param>
        public TransactionDataAccess(ref IDbConnection connection) : base(ref connection)
        {
            // This must run after the base constructor because InitializeCommands uses
            // base.DataAdapter, base.CreateCommand2 and this.Connection, which all come from
            // AdapterBase.
            this.InitializeCommands();
        }

        /// <summary>
        /// Chooses a source name by provider: the literal PERSONS for an Npgsql connection, or the
        /// text from StringTable.LocalText511 for any other kind. InitializeCommands calls it four
        /// times for each of the two list commands it builds.
        /// </summary>
        private string GetDebtorsSource()
        {
            string source;
            // Any connection kind other than Npgsql, including OleDb, falls through to the else
            // branch.
            if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                source = "PERSONS";
            }
            else
            {
                source = StringTable.LocalText511();
            }
            return source;
        }

        /// <summary>
        /// Returns a single table name: INDIVIDUALENTREPRENEURS for Npgsql and DEBTORS for any
        /// other connection kind. InitializeCommands passes this result straight to CreateCommand2
        /// as the command text.
        /// </summary>
        private string GetHasAccountTransactionsText()
        {
            string text;
            if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                text = "INDIVIDUALENTREPRENEURS";
            }
            else
            {
                text = "DEBTORS";
            }
            return text;
        }

        /// <summary>
        /// Создаёт и настраивает команды модификации данных в источнике.
        /// </summary>
        private void InitializeCommands()
        {
            // Maps the default source table name Table to ACCOUNTTRANSACTIONS, so filled rows land
            // in a DataTable of that name. The mapping collection throws on a duplicate source
            // table name, so this may run only once per adapter. That holds because only the
            // constructor calls this private method.
            base.DataAdapter.TableMappings.Add("Table", "ACCOUNTTRANSACTIONS");

            // Assigns the base SelectCommand. The named select commands that follow are stored in
            // this class's own properties and are separate objects.
            base.SelectCommand = base.CreateCommand2("cs2");
            this.selectAllTransactionForSearchCommand = base.CreateCommand2("cs3");
            this.selectByDocInfo = base.CreateCommand2("cs4");
            this.selectByMergeIdCommand = base.CreateCommand2("cs5");
            // String concatenation turns the integer 5 into its decimal text, so the command text
            // simply ends with the character 5.
            this.selectAccountOpeningTransactionCommand = base.CreateCommand2("cs6" + 5);
            // The provider-dependent source name from GetDebtorsSource is spliced between fixed
            // pieces four times. Each call re-reads the connection kind, so all four insertions
            // agree as long as that kind does not change.
            this.selectListOrderByDateCommand = base.CreateCommand2("cs7" + this.GetDebtorsSource() + "cs8" + this.GetDebtorsSource() + "cs9" + this.GetDebtorsSource() + "cs10" + this.GetDebtorsSource() + "cs11");
            // Uses the same middle fragments and source insertions as selectListOrderByDateCommand
            // and differs only in its first and last pieces. An edit to the shared middle text has
            // to be repeated on both lines to keep the two commands in step.
            this.selectListByAccountCommand = base.CreateCommand2("cs12" + this.GetDebtorsSource() + "cs8" + this.GetDebtorsSource() + "cs9" + this.GetDebtorsSource() + "cs10" + this.GetDebtorsSource() + "cs13");
            // From here to selectAccountTransactionsCommand, the named commands get fixed text and
            // no parameters. In this method, only the insert and update commands receive parameter
            // lists.
            this.selectListByAccountAndTypeCommand = base.CreateCommand2("cs14");
            this.selectListByTypeCommand = base.CreateCommand2("cs15");
            this.selectListByTypeCommand2 = base.CreateCommand2("cs16");
            this.selectIncomeByAccountAndManprocIdCommand = base.CreateCommand2("cs17");
            this.selectIncomeByAccountAndManprocIdIsConfirmedCommand = base.CreateCommand2("cs18");
            this.selectListByAccountNameAndTypeCommand = base.CreateCommand2("cs19");
            this.selectIncomePrimaryAccountTransactionsCommand = base.CreateCommand2("cs20");
            this.selectByTypeAccountIDCommand = base.CreateCommand2("cs21");
            this.selectByAccountID = base.CreateCommand2("cs22");
            this.selectByDebtorDebtID = base.CreateCommand2("cs23");
            this.selectIncomeByManProcId = base.CreateCommand2("cs24");
            this.selectOutcomeByManProcIdLivingWage = base.CreateCommand2("cs25");
            this.selectIncomeByManProcIdAndDebtorDebtId = base.CreateCommand2("cs26");
            this.selectByCurrentClaimId = base.CreateCommand2("cs27");
            this.selectByDebtorAccountId = base.CreateCommand2("cs28");
            this.selectBalanceGridDataCommand = base.CreateCommand2("cs29");
            this.selectAccountTransactionsFedresursNumberAndDebtors = base.CreateCommand2("cs30");
            this.selectTransactionIdAndOutcomeIsConfirmedByManprocId = base.CreateCommand2("cs31");
            this.selectByManProcIdForPeriodCommand = base.CreateCommand2("cs32");
            this.selectBySaleItemIdComand = base.CreateCommand2("cs33");
            this.selectBySaleDebtorDebtIdComand = base.CreateCommand2("cs34");
            this.selectAccountTransactionsCommand = base.CreateCommand2("cs35");
            // Each AddSizedParameter call passes a name, a DbType, a size and a source column, and
            // here every name equals its column. Size 255 is used for most text columns, 12 for
            // INCOMETRANSACTIONNUMBER, and 0 for fixed-width types and SALELOTROOTITEM. Providers
            // that bind by position, such as OleDb, need this order to match the placeholder order
            // in the insert text.
            base.InsertCommand = base.CreateCommand2("cs36");
            // The row key comes first in the insert list, which holds 30 parameters in total.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ACCOUNTTRANSACTIONID", System.Data.DbType.Guid, 0, "ACCOUNTTRANSACTIONID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ASSIGNEDDEBTORID", System.Data.DbType.Guid, 0, "ASSIGNEDDEBTORID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "CHECKID", System.Data.DbType.Int32, 0, "CHECKID");
            // Date and time go in separate parameters. DbType.Date carries only the date part,
            // while AMOUNTTIME is bound as a full DateTime.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "AMOUNTDATE", System.Data.DbType.Date, 0, "AMOUNTDATE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "AMOUNTTIME", System.Data.DbType.DateTime, 0, "AMOUNTTIME");
            // DbType.Currency corresponds to a decimal value, so the amount is bound as decimal
            // rather than double.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "AMOUNT", System.Data.DbType.Currency, 0, "AMOUNT");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "OUTCOMEVSEEDOCUMENTTYPE", System.Data.DbType.String, 255, "OUTCOMEVSEEDOCUMENTTYPE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "OUTCOMEVSEEDOCUMENTNUMBER", System.Data.DbType.String, 255, "OUTCOMEVSEEDOCUMENTNUMBER");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "SALELOTROOTITEM", System.Data.DbType.String, 0, "SALELOTROOTITEM");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "LEASINGPAYMENTSSCHEDULEID", System.Data.DbType.Guid, 0, "LEASINGPAYMENTSSCHEDULEID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "CLAIMID", System.Data.DbType.Guid, 0, "CLAIMID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "INCOMEVSEEDOCUMENTTYPE", System.Data.DbType.String, 255, "INCOMEVSEEDOCUMENTTYPE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "OUTCOMEVSEEDOCUMENTDATE", System.Data.DbType.Date, 0, "OUTCOMEVSEEDOCUMENTDATE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "INCOMEVSEEDOCUMENTNUMBER", System.Data.DbType.String, 255, "INCOMEVSEEDOCUMENTNUMBER");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "TRANSFERISSUEDBY", System.Data.DbType.String, 255, "TRANSFERISSUEDBY");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "INCOMEVSEEDOCUMENTDATE", System.Data.DbType.Date, 0, "INCOMEVSEEDOCUMENTDATE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "INCOMPLETEOPERATION", System.Data.DbType.String, 255, "INCOMPLETEOPERATION");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ORIGINALTRANSACTIONID", System.Data.DbType.Guid, 0, "ORIGINALTRANSACTIONID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "PARENTDEBTORID", System.Data.DbType.Guid, 0, "PARENTDEBTORID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "HASPROBLEMS", System.Data.DbType.Boolean, 0, "HASPROBLEMS");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ISARCHIVE", System.Data.DbType.Boolean, 0, "ISARCHIVE");
            // Unlike the Guid-typed parent identifiers around it, this one is bound as a 64-bit
            // integer, so the row column has to hold a value convertible to long.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "PARENTDEPOSITAGREEMENTID", System.Data.DbType.Int64, 0, "PARENTDEPOSITAGREEMENTID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "SIGNATURE", System.Data.DbType.Boolean, 0, "SIGNATURE");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "MANPROCID", System.Data.DbType.Guid, 0, "MANPROCID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "OUTCOMEISCONFIRMED", System.Data.DbType.Boolean, 0, "OUTCOMEISCONFIRMED");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ISPRIMARYINCOME", System.Data.DbType.Boolean, 0, "ISPRIMARYINCOME");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "PARENTDEBTID", System.Data.DbType.Guid, 0, "PARENTDEBTID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "REDIRECTTOACCOUNTID", System.Data.DbType.Guid, 0, "REDIRECTTOACCOUNTID");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "ISPRIMARYOUTCOME", System.Data.DbType.Boolean, 0, "ISPRIMARYOUTCOME");
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, "INCOMETRANSACTIONNUMBER", System.Data.DbType.String, 12, "INCOMETRANSACTIONNUMBER");
            // The update list repeats the insert's 29 data parameters in the same order and then
            // appends the key as its 30th parameter. A positional provider therefore binds the key
            // to the last placeholder in the update text.
            base.UpdateCommand = base.CreateCommand2("cs37");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ASSIGNEDDEBTORID", System.Data.DbType.Guid, 0, "ASSIGNEDDEBTORID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "CHECKID", System.Data.DbType.Int32, 0, "CHECKID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "AMOUNTDATE", System.Data.DbType.Date, 0, "AMOUNTDATE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "AMOUNTTIME", System.Data.DbType.DateTime, 0, "AMOUNTTIME");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "AMOUNT", System.Data.DbType.Currency, 0, "AMOUNT");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "OUTCOMEVSEEDOCUMENTTYPE", System.Data.DbType.String, 255, "OUTCOMEVSEEDOCUMENTTYPE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "OUTCOMEVSEEDOCUMENTNUMBER", System.Data.DbType.String, 255, "OUTCOMEVSEEDOCUMENTNUMBER");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "SALELOTROOTITEM", System.Data.DbType.String, 0, "SALELOTROOTITEM");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "LEASINGPAYMENTSSCHEDULEID", System.Data.DbType.Guid, 0, "LEASINGPAYMENTSSCHEDULEID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "CLAIMID", System.Data.DbType.Guid, 0, "CLAIMID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "INCOMEVSEEDOCUMENTTYPE", System.Data.DbType.String, 255, "INCOMEVSEEDOCUMENTTYPE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "OUTCOMEVSEEDOCUMENTDATE", System.Data.DbType.Date, 0, "OUTCOMEVSEEDOCUMENTDATE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "INCOMEVSEEDOCUMENTNUMBER", System.Data.DbType.String, 255, "INCOMEVSEEDOCUMENTNUMBER");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "TRANSFERISSUEDBY", System.Data.DbType.String, 255, "TRANSFERISSUEDBY");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "INCOMEVSEEDOCUMENTDATE", System.Data.DbType.Date, 0, "INCOMEVSEEDOCUMENTDATE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "INCOMPLETEOPERATION", System.Data.DbType.String, 255, "INCOMPLETEOPERATION");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ORIGINALTRANSACTIONID", System.Data.DbType.Guid, 0, "ORIGINALTRANSACTIONID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "PARENTDEBTORID", System.Data.DbType.Guid, 0, "PARENTDEBTORID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "HASPROBLEMS", System.Data.DbType.Boolean, 0, "HASPROBLEMS");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ISARCHIVE", System.Data.DbType.Boolean, 0, "ISARCHIVE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "PARENTDEPOSITAGREEMENTID", System.Data.DbType.Int64, 0, "PARENTDEPOSITAGREEMENTID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "SIGNATURE", System.Data.DbType.Boolean, 0, "SIGNATURE");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "MANPROCID", System.Data.DbType.Guid, 0, "MANPROCID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "OUTCOMEISCONFIRMED", System.Data.DbType.Boolean, 0, "OUTCOMEISCONFIRMED");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ISPRIMARYINCOME", System.Data.DbType.Boolean, 0, "ISPRIMARYINCOME");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "PARENTDEBTID", System.Data.DbType.Guid, 0, "PARENTDEBTID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "REDIRECTTOACCOUNTID", System.Data.DbType.Guid, 0, "REDIRECTTOACCOUNTID");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ISPRIMARYOUTCOME", System.Data.DbType.Boolean, 0, "ISPRIMARYOUTCOME");
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "INCOMETRANSACTIONNUMBER", System.Data.DbType.String, 12, "INCOMETRANSACTIONNUMBER");
            // The parameter is named ACOUNTTRANSACTIONID, but its source column is
            // ACCOUNTTRANSACTIONID. The row value comes from the source column. A provider that
            // binds by name matches the parameter name exactly as written here against the update
            // text.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, "ACOUNTTRANSACTIONID", System.Data.DbType.Guid, 0, "ACCOUNTTRANSACTIONID");
            // Unlike the insert and update commands, the base DeleteCommand gets no parameters in
            // this method.
            base.DeleteCommand = base.CreateCommand2("cs38");
            this.deleteMergedCommand = base.CreateCommand2("cs39");
            this.deleteWithNoPairCommand = base.CreateCommand2("cs40");
            // The claim update and its history counterpart are created as a pair with fixed text.
            // Neither gets parameters here.
            this.updateTransactionByCurrentClaimCommand = base.CreateCommand2("cs41");
            this.updateTransactionByCurrentClaimHistCommand = base.CreateCommand2("cs42");
            this.updateHasPinnedFileCommand = base.CreateCommand2("cs43");
            this.updateHasPinnedFileAllToFalseCommand = base.CreateCommand2("cs44");
            // Created last. GetHasAccountTransactionsText checks the connection kind again, and
            // its returned table name becomes the whole command text.
            this.hasAccountTransactionsCommand = base.CreateCommand2(this.GetHasAccountTransactionsText());
        }

        /// <summary>
        /// Выбирает обороты расчетного счета должника, участвующие в определении состояния расчетного счета.
        /// </summary>
        /// <param name="accountId">
        /// Идентификатор расчетного счета.
        /// </param>
        /// <param name="debtorIds">
        /// Идентификаторы дел должников.
        /// </param>
        /// <param name="settings">
        /// Параметры отображения сводки по счёту, в том числе параметры фильтрации.
        /// </param>
        /// <returns>
        /// Исполняемая команда.
        /// </returns>
        public object BuildAccountSummaryCommand(Guid accountId, IEnumerable<Guid> debtorIds, AccountSummarySettings settings = null)
        {
            // The command comes straight from the connection rather than through CreateCommand2.
            // The text is collected in a StringBuilder and assigned only at the end, after the
            // filter builder has added every parameter. The method's declared return type is
            // object, but the value returned is the IDbCommand built here.
            StringBuilder query = new StringBuilder();
            IDbCommand command = this.Connection.CreateCommand();
            // The filter must be built before the query is assembled. It adds the account,
            // operation-type, date and per-debtor parameters to the command and returns the
            // condition text that is spliced in further down.
            string filter = this.BuildAccountSummaryFilter(command, settings, accountId, debtorIds);
            // Computed once and reused by both ShowFirst50Rows checks below.
            bool isOleDb = DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb;
            query.Append("cs45");
            // With ShowFirst50Rows on an OleDb connection, the row-limit fragment goes right after
            // the opening piece. With any other provider nothing is added here, and the limit is
            // appended after the closing piece instead.
            if (settings.ShowFirst50Rows)
            {
                if (isOleDb)
                {
                    query.Append("cs46");
                }
            }
            // The fixed body fragments are concatenated in this order with no separators added
            // between them, so each fragment has to carry its own spacing.
            query.Append("cs47");
            query.Append("cs48");
            query.Append("cs49");
            query.Append("cs50");
            query.Append("cs51");
            query.Append("cs52");
            query.Append("cs53");
            query.Append("cs54");
            query.Append("cs55");
            query.Append("cs56");
            query.Append("cs57");
            query.Append("cs58");
            query.Append("cs59");
            query.Append("cs76");
            // AppendFormat substitutes the filter text into placeholder {0} of this fragment. Any
            // literal brace in the fragment would have to be doubled, or AppendFormat throws a
            // FormatException.
            query.AppendFormat("cs60", filter);
            query.Append("cs61");
            // This is the non-OleDb side of the row limit: the limit fragment goes after
            // everything else, including the closing piece.
            if (settings.ShowFirst50Rows && !isOleDb)
            {
                query.Append("cs62");
            }
            // The text is set only now, and the command is returned without being executed.
            command.CommandText = query.ToString();
            return command;
        }


        /// <summary>
        /// Grows the condition text and the command's parameter list together: each named
        /// placeholder appended to the text gets a parameter on the same command. The account
        /// parameter is always added, under the name from StringTable.LocalText649, which
        /// CreateAccountSearchCommand also uses for its transaction id. BuildAccountSummaryCommand
        /// splices the returned string into its query.
        /// </summary>
        private string BuildAccountSummaryFilter(IDbCommand command, AccountSummarySettings settings, Guid accountId, IEnumerable<Guid> debtorIds)
        {
            StringBuilder filter = new StringBuilder();
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), accountId, System.Data.DbType.Guid);
            filter.Append("cs63");
            // When incomes are hidden, rows with operation type 1 or 3 are excluded. The codes are
            // bound as Int32 parameters ACCOUNTTRANSACTIONTYPE and PRIMARYPAYMENTTYPE rather than
            // written into the text.
            if (!settings.ShowIncomes)
            {
                filter.Append(" and a.operationtype <> :ACCOUNTTRANSACTIONTYPE ");
                DbAdapterHelper.AddParameter(command, "ACCOUNTTRANSACTIONTYPE", 1, System.Data.DbType.Int32);
                filter.Append(" and  a.operationtype <> :PRIMARYPAYMENTTYPE");
                DbAdapterHelper.AddParameter(command, "PRIMARYPAYMENTTYPE", 3, System.Data.DbType.Int32);
            }
            // There are three outcome cases. If outcomes and unaccepted outcomes are both shown,
            // nothing is added. If outcomes are shown but unaccepted ones are hidden, a type 2 row
            // stays only if outcomeisconfirmed is nonzero or outcomevseedocumenttype is above 0.
            // If outcomes are hidden, the else branch applies.
            if (settings.ShowOutcomes)
            {
                if (!settings.ShowUnacceptedOutcomes)
                {
                    // The parenthesis opened here is closed by the fragment two lines down, so the
                    // three alternatives are grouped before being joined with and. For example, an
                    // unconfirmed type 2 row with document type 0 fails all three and is dropped,
                    // while the same row with document type 1 is kept.
                    filter.Append(" and  (a.operationtype <> :OUTCOMING or a.outcomeisconfirmed <> 0 ");
                    DbAdapterHelper.AddParameter(command, "OUTCOMING", 2, System.Data.DbType.Int32);
                    filter.Append(" or a.outcomevseedocumenttype > 0 )");
                    // IndexOf returns -1 when no parameter of that name exists yet. The check
                    // keeps PRIMARYPAYMENTTYPE from being added a second time when the
                    // hidden-incomes branch has already added it.
                    if (command.Parameters.IndexOf("PRIMARYPAYMENTTYPE") == -1)
                    {
                        DbAdapterHelper.AddParameter(command, "PRIMARYPAYMENTTYPE", 3, System.Data.DbType.Int32);
                    }
                }
            }
            else
            {
                // This branch excludes every outcome row (type 2), whether confirmed or not.
                filter.Append(" and ((a.operationtype <> :OUTCOMING)");
                // OUTCOMING is added in exactly one of the two outcome branches, since they are
                // the two sides of one if, so it needs no duplicate check.
                DbAdapterHelper.AddParameter(command, "OUTCOMING", 2, System.Data.DbType.Int32);
                filter.Append(")");
                // Same guard as in the other branch, against adding PRIMARYPAYMENTTYPE a second
                // time.
                if (command.Parameters.IndexOf("PRIMARYPAYMENTTYPE") == -1)
                {
                    DbAdapterHelper.AddParameter(command, "PRIMARYPAYMENTTYPE", 3, System.Data.DbType.Int32);
                }
            }
            // Dates are filtered only when ShowForAllTime is false. With a DateBegin, BETWEEN
            // keeps rows from DateBegin through DateEnd, both ends included. Without a DateBegin,
            // only the upper bound DateEnd applies.
            if (!settings.ShowForAllTime)
            {
                if (settings.DateBegin != null)
                {
                    filter.Append(" and (a.amountdatetime BETWEEN :DATEBEGIN and :DATEEND)");
                    // AddValueParameter receives no DbType, unlike the other parameters here. The
                    // settings values are passed exactly as they are.
                    DbAdapterHelper.AddValueParameter(command, "DATEBEGIN", settings.DateBegin);
                    DbAdapterHelper.AddValueParameter(command, "DATEEND", settings.DateEnd);
                }
                else
                {
                    filter.Append(" and (a.amountdatetime <= :DATEEND)");
                    DbAdapterHelper.AddValueParameter(command, "DATEEND", settings.DateEnd);
                }
            }

            // Debtor conditions are collected separately and joined with or. A row matches if any
            // listed id equals its dt.debtorid, its dt.persentrepreneurid or its
            // a.assigneddebtorid.
            StringBuilder debtorFilter = new StringBuilder();
            foreach (Guid debtorId in debtorIds)
            {
                if (debtorFilter.Length > 0)
                {
                    debtorFilter.Append(" or ");
                }

                // The parameter name is the Guid's default text with hyphens replaced by
                // underscores. For example, 1b4e28ba-2fa1-11d2-883f-0016d3cca427 becomes
                // 1b4e28ba_2fa1_11d2_883f_0016d3cca427. The name appears three times in the text
                // but is added once per loop pass.
                string parameterName =
                    String.Format("{0}", debtorId).Replace("-", "_");
                debtorFilter.AppendFormat(" (dt.debtorid = :{0}) or (dt.persentrepreneurid = :{0}) or (a.assigneddebtorid = :{0}) ", parameterName);
                // If the same Guid appears twice in debtorIds, it produces the same parameter name
                // twice, and the command receives a parameter of that name on each pass.
                DbAdapterHelper.AddParameter(command, parameterName, debtorId, System.Data.DbType.Guid);
            }
            // An empty debtorIds leaves debtorFilter empty. In that case no debtor condition is
            // added and rows are not restricted by debtor at all.
            if (debtorFilter.Length > 0)
            {
                filter.AppendFormat("and ({0})", debtorFilter);
            }
            return filter.ToString();
        }


        /// <summary>
        /// Выбирает первое положительное вхождение оборота расчетного счета по идентификатору операции согласия.
        /// </summary>
        /// <param name="manProcId">
        /// Идентификатор операции согласия в источнике данных, значение параметра.
        /// </param>
        /// <returns>
        /// Исполняемая команда.
        /// </returns>
        public IDbCommand CreateTransactionByIdCommand(Guid manProcId)
        {
            // Two fixed fragments are joined and turned into a command through CreateCommand2. The
            // command then gets one Guid parameter, MANPROCID, holding the value passed in, so the
            // returned command already carries its value.
            StringBuilder query = new StringBuilder();
            query.Append("cs64");
            query.Append("cs65");
            IDbCommand command = base.CreateCommand2(query.ToString());
            DbAdapterHelper.AddParameter(command, "MANPROCID", manProcId, System.Data.DbType.Guid);
            return command;
        }


        /// <summary>
        /// Выбирает данные оборота расчетного счета, установившего переадресацию на данный расчетный счет.
        /// </summary>
        /// <returns>
        /// Исполняемая команда.
        /// </returns>
        public IDbCommand CreateSelectTransactionsCommand()
        {
            // Four fixed fragments form the text. Unlike CreateTransactionByIdCommand, the three
            // parameters are added by name, type and source column with no value, so their values
            // come from the matching row columns or have to be set on the returned command before
            // it runs.
            StringBuilder query = new StringBuilder();
            query.Append("cs66");
            query.Append("cs67");
            query.Append("cs68");
            query.Append("cs69");
            IDbCommand command = base.CreateCommand2(query.ToString());
            DbAdapterHelper.AddSizedParameter(command, "MANPROCID", System.Data.DbType.Guid, 0, "MANPROCID");
            DbAdapterHelper.AddSizedParameter(command, "OUTCOMEISCONFIRMED", System.Data.DbType.Boolean, 0, "OUTCOMEISCONFIRMED");
            DbAdapterHelper.AddSizedParameter(command, "ACCOUNTTRANSACTIONID", System.Data.DbType.Guid, 0, "ACCOUNTTRANSACTIONID");
            return command;
        }

        /// <summary>
        /// Выбирает данные оборота расчетного счета.
        /// </summary>
        /// <param name="transactionId">
        /// Идентификатор оборота, значение параметра.
        /// </param>
        /// <param name="fields">
        /// Выбираемые поля.
        /// </param>
        /// <returns>
        /// Исполняемая команда.
        /// </returns>
        public IDbCommand CreateAccountSearchCommand(Guid transactionId, string fields = "T.*")
        {
            // The fields argument is substituted into the first fragment as plain text, not as a
            // parameter, and defaults to T.*. The transaction id is bound under the same
            // StringTable.LocalText649 name that BuildAccountSummaryFilter uses for the account
            // id.
            StringBuilder query = new StringBuilder();
            query.AppendFormat("cs70", fields);
            query.Append("cs71");
            query.Append("cs72");
            query.Append("cs73");
            query.Append("cs74");
            query.Append("cs75");
            // The six fragments are concatenated with no separators before CreateCommand2 receives
            // them. The single parameter is added after the command exists.
            IDbCommand command = base.CreateCommand2(query.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), transactionId, System.Data.DbType.Guid);
            return command;
        }


    }
}
