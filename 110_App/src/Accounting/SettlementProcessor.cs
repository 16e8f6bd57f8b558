/*
 * Reads a bank exchange file, matches its header value to a loading procedure, and reconciles
 * every payment record in it against the database. The constructor runs Init, which builds the
 * procedure list from the package details and resolves each procedure's source through
 * ProcedureForGroup. ProcessByReference and ProcessByAlternateReference read the header and
 * records, reset the per-run debit and credit running totals, and pass each record to UploadRecord
 * through UploadRecords. UploadRecord writes the matched values into the record and returns a
 * StatusCode that becomes the record's State. Entries and Reference expose the last result, and
 * BuildSummary counts it by Kind and State.
 */
using GARTARO.DBHelpers;
using GARTARO.Domain;
using AmaCore;
using App.Resources;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;

namespace Accounting
{
    /// <summary>
    /// Пакетный загрузчик Банка
    /// </summary>
    internal class SettlementProcessor
    {
        #region Поля
        /// <summary>
        /// Слой доступа к данным.
        /// </summary>
        private PaymentService _DataLayer;
        /// <summary>
        /// Идентификатор загрузки
        /// </summary>
        private Guid _LoadingPackageId;
        /// <summary>
        /// Результат загрузки
        /// </summary>
        private ItemGroup _LoadingPackageResult;
        /// <summary>
        /// Последовательность процедур загрузки
        /// </summary>
        private IEnumerable<ReferenceNode> _UploadingProcedures;
        /// <summary>
        /// Задача в фоновом потоке для загрузки деталей записи
        /// </summary>
        private System.ComponentModel.BackgroundWorker _Worker;
        /// <summary>
        /// Тип загружаемого пакета данных.
        /// </summary>
        private IShellWindow _LoadingPackage;
        /// <summary>
        /// Идентификатор источника записи
        /// </summary>
        private Guid _MortgageObligationSourceId = new Guid(StringTable.Cvc());
        /// <summary>
        /// Идентификатор источника записи
        /// </summary>
        private Guid _MortgageObligationSourceId2 = new Guid(StringTable.BJw());
        /// <summary>
        /// Блокировщик записи исторических сумм.
        /// </summary>
        private Dictionary<Guid, decimal> _DebitsSums = new Dictionary<Guid, decimal>();
        /// <summary>
        /// Блокировщик записи исторических сумм.
        /// </summary>
        private Dictionary<Guid, decimal> _CreditsSums = new Dictionary<Guid, decimal>();
        #endregion

        #region Свойства

        /// <summary>
        /// Возвращает результат работы пакетного загрузчика. Null, если загрузка еще не выполнялась.
        /// </summary>
        public List<Transaction2> Entries()
        {
            // The constructor and each Process call first install a group built with an empty name
            // and a new empty list, so this returns that placeholder's items until a run completes
            // without cancellation.
            return this._LoadingPackageResult.Items();
        }
        public string Reference()
        {
            // Empty after construction; after a run it holds the header value read from the file,
            // even when no procedure matched that value.
            return this._LoadingPackageResult.Name();
        }
        /// <summary>
        /// Возвращает отформатированный список загружаемых данных. Null, если загрузка еще не выполнялась.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ReferenceNode> Candidates()
        {
            // Built once by Init during construction and not refreshed afterwards, so procedures
            // added to the package later are not seen by this instance.
            return this._UploadingProcedures;
        }
        /// <summary>
        /// Исторические суммы записей в дебет по балансовым счетам ИПО.
        /// </summary>
        public Dictionary<System.Guid, decimal> Allocated()
        {
            // These running debit totals are keyed by obligation row id; UploadRecord adds each
            // allocated record amount to them, so later records in the same run see a smaller
            // remainder.
            return this._DebitsSums;
        }
        /// <summary>
        /// Исторические суммы записей в дебет по балансовым счетам ИПО.
        /// </summary>
        public void Allocated(Dictionary<System.Guid, decimal> value)
        {
            // Replaces the reference without copying, so the caller's dictionary is the one
            // UploadRecord mutates; both Process methods install a fresh empty dictionary before
            // each run.
            this._DebitsSums = value;
        }
        /// <summary>
        /// Исторические суммы записей в кредит по балансовым счетам ИПО.
        /// </summary>
        public Dictionary<System.Guid, decimal> Reserved()
        {
            // These running credit totals are keyed by LedgerEntry Id and grow by each record
            // amount assigned to that entry during the current run.
            return this._CreditsSums;
        }
        /// <summary>
        /// Исторические суммы записей в кредит по балансовым счетам ИПО.
        /// </summary>
        public void Reserved(Dictionary<System.Guid, decimal> value)
        {
            // Both Process methods replace this with a new dictionary before uploading, so credit
            // totals never carry over from one file to the next.
            this._CreditsSums = value;
        }
        #endregion

        #region События
        /// <summary>
        /// Устанавливает делегат, сообщающий об отчете хода выполнения обработки.
        /// </summary>
        public event EventHandler<System.EventArgs> StatusChanged = delegate { };
        /// <summary>
        /// Устанавливает делегат, отвечающий об ошибке в процессе обработки.
        /// </summary>
        public event EventHandler<System.IO.ErrorEventArgs> ErrorOccurred = delegate { };
        #endregion

        #region Конструктора
        /// <summary>
        /// Инициализация экземпляра класса SettlementProcessor.
        /// </summary>
        /// <param name="dataLayer">Экземпляр слоя доступа к данным.</param>
        /// <param name="packageId">Уникальный идентификатор загрузки.</param>
        /// <param name="packageType">Тип загружаемого пакета данных.</param>
        public SettlementProcessor(PaymentService dataLayer, Guid packageId, IShellWindow packageType)
        {
            // The empty result is installed before Init so that Entries, Reference and
            // BuildSummary work before the first run; Init then queries the data layer, so
            // constructing an instance already reads the database.
            this._DataLayer = dataLayer;
            ItemGroup emptyResult = new ItemGroup();
            emptyResult.Name(string.Empty);
            emptyResult.Items(new System.Collections.Generic.List<Transaction2>());
            this._LoadingPackageResult = emptyResult;
            this._LoadingPackageId = packageId;
            this._LoadingPackage = packageType;
            // Init calls LoadDetails once and then LoadAccount once for each procedure row.
            this.Init();
        }
        #endregion

        #region Методы для загрузки пакетов
        /// <summary>
        /// Выполнить загрузку пакета данных.
        /// </summary>
        /// <param name="fileName">Файл для загрузки.</param>
        /// <param name="ReportProgressDelegate">Ссылка на делегат, принимающий сообщения о ходе выполнения обработки.</param>
        /// <param name="IsCancelledDelegate">Делегат возвращает значение, отменяет ли вызывающий процесс обработку пакетного загрузчика.</param>
        internal void ProcessByReference(string fileName, Action<string> ReportProgressDelegate = null, Func<bool> IsCancelledDelegate = null)
        {
            // Resetting the result first means an unmatched header or a cancelled run leaves no
            // entries from a previous file behind.
            ItemGroup emptyResult = new ItemGroup();
            emptyResult.Name(string.Empty);
            emptyResult.Items(new System.Collections.Generic.List<Transaction2>());
            this._LoadingPackageResult = emptyResult;
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvD());
            ExchangeFileReader reader = new ExchangeFileReader();
            // The header value is the key used to choose a procedure; the match below uses string
            // ==, which is an exact, case-sensitive ordinal comparison against each procedure's
            // Label.
            string reference = reader.ReadHeaderValueFromFile(fileName);
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvd());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvE());
            ReferenceNode referenceProcedure = null;
            // Init always assigns the list, so this check only guards instances whose list was
            // never built; the first procedure with an equal Label wins.
            if (this._UploadingProcedures != null)
                referenceProcedure = this._UploadingProcedures.FirstOrDefault(procedure => procedure.Label() == reference);
            // Without a matching procedure no records are read: the result keeps its empty list
            // but takes the header value as its name, so Reference() still reports which header
            // was unrecognised.
            if (referenceProcedure == null)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.Cve());
                this._LoadingPackageResult.Name(reference);
                return;
            }
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvF());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvf());
            // The header value is handed back to the reader together with the file name to read
            // the payment records.
            List<Transaction2> entries = reader.ReadPaymentsFromFile(fileName, reference);
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvG());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(string.Format(StringTable.Cvg(), entries.Count));
            // Fresh dictionaries are installed and then read back through the getters, so
            // UploadRecords mutates the very objects that Allocated() and Reserved() return after
            // the run.
            this.Reserved(new Dictionary<Guid, decimal>());
            this.Allocated(new Dictionary<Guid, decimal>());
            // The source id is the procedure's ParentId, which Init sets only when
            // ProcedureForGroup found an accounting source for the procedure's group.
            this.UploadRecords(referenceProcedure.ParentId(), entries, this.Allocated(), this.Reserved(), ReportProgressDelegate, IsCancelledDelegate);
            // Cancellation is re-checked after the upload: a cancelled run keeps the empty result
            // even though the records processed so far already carry a State and
            // LoadPersonByRequisites may already have saved new rows.
            if (IsCancelledDelegate == null || !IsCancelledDelegate())
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvH());
                ItemGroup result = new ItemGroup();
                result.Name(reference);
                result.Items(entries);
                this._LoadingPackageResult = result;
            }
        }
        /// <summary>
        /// Follows the same steps as ProcessByReference, except that the header and the records
        /// come from the reader's Text methods, which are given the same fileName argument; changes
        /// to one method usually belong in both.
        /// </summary>
        internal void ProcessByAlternateReference(string fileName, Action<string> ReportProgressDelegate = null, Func<bool> IsCancelledDelegate = null)
        {
            ItemGroup emptyResult = new ItemGroup();
            emptyResult.Name(string.Empty);
            emptyResult.Items(new System.Collections.Generic.List<Transaction2>());
            this._LoadingPackageResult = emptyResult;
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvD());
            ExchangeFileReader reader = new ExchangeFileReader();
            // This header value is compared to procedure Labels exactly as in ProcessByReference.
            string alternateReference = reader.ReadHeaderValueFromText(fileName);
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvd());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvE());
            ReferenceNode alternateProcedure = null;
            if (this._UploadingProcedures != null)
                alternateProcedure = this._UploadingProcedures.FirstOrDefault(procedure => procedure.Label() == alternateReference);
            if (alternateProcedure == null)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.Cve());
                // Same early exit as the file variant: empty entries, but the unmatched header
                // value is kept as the result name.
                this._LoadingPackageResult.Name(alternateReference);
                return;
            }
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvF());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvf());
            // Records are read from the text variant with the matched header value.
            List<Transaction2> entries = reader.ReadPaymentsFromText(fileName, alternateReference);
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvG());
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(string.Format(StringTable.Cvg(), entries.Count));
            // Running totals are reset per run, in the same order and with the same sharing as in
            // ProcessByReference.
            this.Reserved(new Dictionary<Guid, decimal>());
            this.Allocated(new Dictionary<Guid, decimal>());
            this.UploadRecords(alternateProcedure.ParentId(), entries, this.Allocated(), this.Reserved(), ReportProgressDelegate, IsCancelledDelegate);
            // A cancelled run leaves the empty result in place rather than the partially processed
            // entries.
            if (IsCancelledDelegate == null || !IsCancelledDelegate())
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvH());
                ItemGroup result = new ItemGroup();
                result.Name(alternateReference);
                result.Items(entries);
                this._LoadingPackageResult = result;
            }
        }
        /// <summary>
        /// Загрузить записи пакета в БД с указанным источником.
        /// </summary>
        /// <param name="sourceId">Идентификатор типа источника.</param>
        /// <param name="records">Загружаемые записи.</param>
        /// <param name="debitsSumsLocker">Исторические суммы записей в дебет по балансовым счетам ИПО.</param>
        /// <param name="creditsSumsLocker">Исторические суммы записей в кредит по балансовым счетам ИПО.</param>
        /// <param name="ReportProgressDelegate">Ссылка на делегат, принимающий сообщения о ходе выполнения обработки.</param>
        /// <param name="IsCancelledDelegate">Делегат возвращает значение, отменяет ли вызывающий процесс обработку пакетного загрузчика.</param>
        private void UploadRecords(Guid sourceId, List<Transaction2> records, Dictionary<System.Guid, decimal> debitsSumsLocker, Dictionary<System.Guid, decimal> creditsSumsLocker, Action<string> ReportProgressDelegate, Func<bool> IsCancelledDelegate)
        {
            // Starts at 1 so that progress messages number records from one.
            int recordsCount = 1;
            // Messages raised inside UploadRecord get a fixed prefix so they can be told apart
            // from the per-record lines; without a reporter this stays null, and UploadRecord
            // checks for null before every call.
            System.Action<string> ReportRecordProgressMessageDelegate = null;
            if (ReportProgressDelegate != null)
                ReportRecordProgressMessageDelegate = new System.Action<string>(
                    (message) => ReportProgressDelegate(StringTable.rV() + message)
                );
            foreach (Transaction2 record in records)
            {
                // Checked before each record; records after the cancellation point keep whatever
                // State they had.
                if (IsCancelledDelegate != null && IsCancelledDelegate())
                    return;
                // The label depends only on IsPaid and is used in both the start and end messages
                // for the record.
                string recordTypeName = record.IsPaid() ? StringTable.CvI() : StringTable.Cvh();
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(string.Format(StringTable.Cvi(), recordsCount, recordTypeName, record.Payee()));
                // UploadRecord also writes matched identifiers and amounts into the record; its
                // return value becomes the State that BuildSummary later counts.
                record.State(this.UploadRecord(record, sourceId, debitsSumsLocker, creditsSumsLocker, ReportRecordProgressMessageDelegate));
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvJ() + recordTypeName + StringTable.VJ() + record.Payee() + StringTable.Cvj());
                // Incremented after the record so the next message shows the next 1-based
                // position.
                recordsCount++;
            }
        }
        /// <summary>
        /// Загрузить запись.
        /// </summary>
        /// <param name="record">Загружаемая запись.</param>
        /// <param name="sourceId">Идентификатор типа источника.</param>
        /// <param name="debitsSumsLocker">Исторические суммы записей в дебет по балансовым счетам ИПО.</param>
        /// <param name="creditsSumsLocker">Исторические суммы записей в кредит по балансовым счетам ИПО.</param>
        /// <param name="ReportProgressDelegate">Ссылка на делегат, принимающий сообщения о ходе выполнения обработки.</param>
        private StatusCode UploadRecord(Transaction2 record, Guid sourceId, Dictionary<Guid, decimal> debitsSumsLocker, Dictionary<Guid, decimal> creditsSumsLocker, Action<string> ReportProgressDelegate)
        {
            // This flag selects the outcome pair at each exit: unpaid records get Ok or Retry,
            // paid ones get Warning or Skipped, and only unpaid records go on to the obligation
            // and credit searches.
            bool recordIsOperation = !record.IsPaid();
            string recordAccount = record.Subcategory();
            // Payee is what is passed as the currency argument to the lookups below.
            string recordCurrency = record.Payee();
            decimal recordSum = record.Amount();
            System.DateTime recordDate = record.DueDate();
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvK() + recordAccount + StringTable.Chu());
            // When the account lookup already has rows in dataSet.A, the direct number search and
            // person creation are skipped and the method moves straight to FillDocument with the
            // first row.
            p dataSet = this._DataLayer.LoadPaymentSet(recordAccount);
            if (dataSet.A.E > 0)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(string.Format(StringTable.Cvk(), recordAccount, dataSet.A.E));
            }
            else
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvL() + recordAccount + StringTable.Cvl());
                // With a non-empty account the direct search by sum, date, payee, source and
                // account runs first; a hit ends the method here.
                if (!string.IsNullOrEmpty(record.Subcategory()))
                {
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.CvM());
                    P operationsSet = this._DataLayer.FindPaymentByNumber(recordSum, recordDate, recordCurrency, sourceId, record.Subcategory());
                    if (operationsSet.A.l > 0)
                    {
                        if (ReportProgressDelegate != null)
                            ReportProgressDelegate(StringTable.Cvm());
                        // Only the first returned row is used when several match.
                        P.LedgerRow operation = operationsSet.A[0];
                        record.Tag(operation.c);
                        record.Label(operation.D);
                        // The Reference is copied only when operation.ac() returns false;
                        // otherwise the record keeps its current Reference.
                        if (!operation.ac())
                            record.Reference(operation.J);
                        if (ReportProgressDelegate != null)
                            ReportProgressDelegate(StringTable.CvN());
                        return recordIsOperation ? StatusCode.Ok : StatusCode.Warning;
                    }
                    else
                    {
                        if (ReportProgressDelegate != null)
                            ReportProgressDelegate(StringTable.Cvn());
                    }
                }
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvO() + recordAccount + StringTable.Cvo());
                // Otherwise a person row is built from the record's requisites;
                // LoadPersonByRequisites also saves it before returning it.
                p persons = this.LoadPersonByRequisites(record);
                if (persons != null)
                {
                    // Merge with preserveChanges false and MissingSchemaAction.Ignore adds the new
                    // row to dataSet while dropping columns the target schema lacks.
                    dataSet.Merge(persons, false, MissingSchemaAction.Ignore);
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.CvP() + recordAccount + StringTable.Cvp());
                }
                else
                {
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.CvQ() + recordAccount + StringTable.Cvq());
                }
                // For example, a 9-character account that is absent from the database makes
                // LoadPersonByRequisites return null, dataSet stays empty, and the record ends
                // with Retry if unpaid or Skipped if paid.
                if (dataSet.A.E == 0)
                {
                    return recordIsOperation ? StatusCode.Retry : StatusCode.Skipped;
                }
            }
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.CvR());
            // From here on dataSet has rows, either loaded or merged; FillDocument receives the
            // first one.
            this._DataLayer.FillDocument(record, dataSet.A[0]);
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvr());
            // The second search uses the account rows instead of the account number; a hit is
            // treated the same way as the direct search above.
            P operations = this._DataLayer.FindMatchingPaymentByRows(recordSum, recordDate, recordCurrency, sourceId, dataSet);
            if (operations.A.l > 0)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.Cvm());
                P.LedgerRow operation = operations.A[0];
                record.Tag(operation.c);
                record.Label(operation.D);
                if (!operation.ac())
                    record.Reference(operation.J);
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvN());
                return recordIsOperation ? StatusCode.Ok : StatusCode.Warning;
            }
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvn());
            // A paid record with no matching operation is marked South and ends as Cancelled
            // without searching obligations or credits.
            if (!recordIsOperation)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvS());
                record.Kind(Region.South);
                return StatusCode.Cancelled;
            }
            if (ReportProgressDelegate != null)
                ReportProgressDelegate(StringTable.Cvs());
            // Obligation candidates are looked up by the account rows, the record sum and the date
            // part of DueDate only.
            P mortgageObligationsCache = this._DataLayer.FindPaymentByRows(dataSet, recordSum, recordDate.Date, sourceId);
            // The loop runs backwards over the candidates. A candidate already in the running
            // totals is compared with its remainder, C minus the amount allocated so far, and is
            // passed to A.a when the record sum is larger. A candidate seen for the first time is
            // only registered with a zero total and is not compared on this pass.
            for (int i = mortgageObligationsCache.A.l - 1; i >= 0; i--)
            {
                P.LedgerRow mortgageObligation = mortgageObligationsCache.A[i];
                if (debitsSumsLocker.ContainsKey(mortgageObligation.A))
                {
                    // For example, C of 1000 with 700 already allocated leaves 300, so a record of
                    // 400 hits A.a, while one of 250 stays a candidate.
                    decimal obligationsDebitsSum = mortgageObligation.C - debitsSumsLocker[mortgageObligation.A];
                    if (recordSum > obligationsDebitsSum)
                        mortgageObligationsCache.A.a(mortgageObligation);
                }
                else
                {
                    debitsSumsLocker.Add(mortgageObligation.A, decimal.Zero);
                }
            }
            // AcceptChanges commits the row changes made in the loop before A.l is read below.
            mortgageObligationsCache.AcceptChanges();
            // When A.l exceeds 1 the method returns Fatal without writing anything into the record
            // or the totals.
            if (mortgageObligationsCache.A.l > 1)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvT());
                return StatusCode.Fatal;
            }
            else if (mortgageObligationsCache.A.l == 1)
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.Cvt());
                // With exactly one candidate, its identifiers, planned amount and currency are
                // copied into the record, which is marked West.
                P.LedgerRow mortgageObligation = mortgageObligationsCache.A[0];
                record.Tag(mortgageObligation.c);
                record.Label(mortgageObligation.D);
                record.BudgetId(mortgageObligation.A);
                record.PlannedAmount(mortgageObligation.C);
                record.Id(mortgageObligation.j);
                record.Currency(mortgageObligation.d);
                record.Kind(Region.West);
                if (!mortgageObligation.ac())
                    record.Reference(mortgageObligation.J);
                // The amount is added to this obligation's running total so later records in the
                // same run see a smaller remainder; the key exists because the loop above
                // registered every candidate.
                debitsSumsLocker[mortgageObligation.A] += record.Amount();
                return StatusCode.Error;
            }
            else
            {
                if (ReportProgressDelegate != null)
                    ReportProgressDelegate(StringTable.CvU());
                // Credit candidates use PostedDate, whereas the searches above use DueDate.
                IList<LedgerEntry> creditsCache = this._DataLayer.ListPaymentRecords(recordAccount, recordSum, record.PostedDate());
                // Iterating backwards keeps the indices valid while RemoveAt drops entries. For
                // example, Amount 1000 with 800 already reserved leaves 200, so a record of 300 is
                // dropped; an entry seen for the first time is only registered with zero.
                for (int i = creditsCache.Count - 1; i >= 0; i--)
                {
                    LedgerEntry creditRight = creditsCache[i];
                    if (creditsSumsLocker.ContainsKey(creditRight.Id()))
                    {
                        decimal obligationsCreditsSum = creditRight.Amount() - creditsSumsLocker[creditRight.Id()];
                        if (recordSum > obligationsCreditsSum)
                            creditsCache.RemoveAt(i);
                    }
                    else
                    {
                        creditsSumsLocker.Add(creditRight.Id(), decimal.Zero);
                    }
                }
                // More than one remaining credit entry returns Unknown and leaves the record and
                // the totals untouched.
                if (creditsCache.Count > 1)
                {
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.Cvu());
                    return StatusCode.Unknown;
                }
                else if (creditsCache.Count == 1)
                {
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.CvV());
                    // A single remaining entry is copied into the record with an empty BudgetId
                    // and IsCleared false, and the record is marked Central.
                    LedgerEntry creditRight = creditsCache[0];
                    record.Tag(creditRight.Title());
                    record.Label(creditRight.Description());
                    record.BudgetId(Guid.Empty);
                    record.CategoryId(creditRight.Id());
                    record.PlannedAmount(creditRight.Amount());
                    record.IsCleared(false);
                    record.Currency(StringTable.ao());
                    record.Kind(Region.Central);
                    // The running credit total grows by the record amount so that this entry's
                    // remainder shrinks for later records in the same run.
                    creditsSumsLocker[creditRight.Id()] += record.Amount();
                    return StatusCode.Pending;
                }
                else
                {
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.Cvv());
                    // When no credit entry remains, the record is marked South and the method
                    // returns Timeout.
                    record.Kind(Region.South);
                    if (ReportProgressDelegate != null)
                        ReportProgressDelegate(StringTable.CvW());
                    return StatusCode.Timeout;
                }
            }
        }

        #endregion

        #region Основные методы
        /// <summary>
        /// Найти запись "Лица" данных по записи в таблице загрузки.
        /// </summary>
        /// <param name="record">Анализируемая запись.</param>
        private p LoadPersonByRequisites(Transaction2 record)
        {
            // Requisites need a non-empty Subcategory of exactly 10 or 12 characters and a
            // non-empty Category; otherwise null is returned and the caller ends with Retry or
            // Skipped.
            if (string.IsNullOrEmpty(record.Subcategory()))
                return null;
            if (record.Subcategory().Length != 10 && record.Subcategory().Length != 12)
                return null;
            if (string.IsNullOrEmpty(record.Category()))
                return null;
            // The row from dataSet.A.f() gets a new Guid in A and the account value in a.
            var dataSet = new p();
            var person = dataSet.A.f();
            person.A = Guid.NewGuid();
            person.a = record.Subcategory();
            // A 10-character account takes the second source id and copies Category whole into b
            // with d false.
            if (record.Subcategory().Length == 10)
            {
                person.c = this._MortgageObligationSourceId2;
                person.b = record.Category();
                person.d = false;
            }
            else if (record.Subcategory().Length == 12)
            {
                // A 12-character account takes the first source id and has Category split by
                // SplitName into b, B and C.
                person.c = this._MortgageObligationSourceId;
                this.SplitName(record.Category(), person);
                if (!string.IsNullOrEmpty(person.C))
                {
                    // When C is non-empty, d comes from TextUtils.IsNotMatchingPatterns(C);
                    // otherwise d is the isMin flag set by MatchesSecondaryPatterns on b, or false
                    // when b does not match.
                    person.d = TextUtils.IsNotMatchingPatterns(person.C);
                }
                else
                {
                    person.d = false;
                    bool isMin = false;
                    bool isMax = false;
                    if (TextUtils.MatchesSecondaryPatterns(person.b, ref isMin, ref isMax))
                        person.d = isMin;
                }
            }
            // D is set only when Summary is non-empty.
            if (!string.IsNullOrEmpty(record.Summary()))
                person.D = record.Summary();
            dataSet.A.A(person);
            // The row is saved right away, before the caller knows whether any match follows, so
            // it stays stored even when the record later ends without a match or the run is
            // cancelled.
            this._DataLayer.SaveNewRows(dataSet, null);
            return dataSet;
        }
        /// <summary>
        /// Разобрать строку с ФИО на Фамилию Имя Отчетство.
        /// </summary>
        /// <param name="fullName">Полное имя</param>
        /// <param name="person">'Лицо'</param>
        /// <remarks>На входе, может быть, полное или неполное ФИО.</remarks>
        public void SplitName(string fullName, p.LinkedRecordInfo person)
        {
            // Null input throws, while an empty string goes on to the parsing steps and ends in
            // the whitespace split.
            if (fullName == null)
                throw new ArgumentNullException(StringTable.Bet());
            string cleanString = Regex.Replace(fullName.Trim(), StringTable.Bnp(), StringTable.d());
            // string.Replace replaces every occurrence of the prefix, not only the leading one.
            if (cleanString.StartsWith(StringTable.sE()))
                cleanString = cleanString.Replace(StringTable.sE(), StringTable.ao());
            // попытка разобрать на подразделения  и найти среди них Фамилию, Имя и Отчество - предполагается, что в подразделения включено хотя одно из них.
            string subPatern = StringTable.Cvw();
            // The first pattern wins when it matches; its groups 1 to 3 fill b, B and C in that
            // order.
            if (Regex.IsMatch(cleanString, subPatern))
            {
                Match match = Regex.Match(cleanString, subPatern);
                person.b = match.Groups[1].Value;
                person.B = match.Groups[2].Value;
                person.C = match.Groups[3].Value;
                return;
            }
            string patern = StringTable.bDW();
            // The second pattern is tried case-insensitively only when the first one did not
            // match.
            Match trueFIOMatch = Regex.Match(cleanString, patern, RegexOptions.IgnoreCase);
            if (trueFIOMatch.Success)
            {
                person.b = trueFIOMatch.Groups[1].Value; // Фамилия
                person.B = trueFIOMatch.Groups[2].Value; // Имя
                person.C = trueFIOMatch.Groups[3].Value; // Отчество
                return;
            }
            // Fallback: split on single spaces. For "A B C D", b is "A", B is "B" and C is "C"
            // joined to "D" with the separator; Split always returns at least one element, so b is
            // always set.
            string[] names = cleanString.Split(' ');
            person.b = names.Length > 0 ? names[0] : StringTable.ao(); // Фамилия
            person.B = names.Length > 1 ? names[1] : StringTable.ao(); // Имя
            person.C = names.Length > 2 ? string.Join(StringTable.d(), names.Skip(2)) : StringTable.ao(); // Отчество
        }
        public void ResetEntries()
        {
            // Each entry is returned to Kind North and its matched fields are cleared, while State
            // and the result name are kept; BuildSummary's North-plus-State conditions are what
            // count these reset entries.
            foreach (Transaction2 record in this.Entries())
            {
                record.Kind(Region.North);
                record.Tag(string.Empty);
                record.Label(string.Empty);
                record.BudgetId(Guid.Empty);
                record.Id(Guid.Empty);
                record.CategoryId(Guid.Empty);
                record.IsRecurring(false);
                record.Position(0);
                record.IsCleared(false);
                record.Currency(string.Empty);
                record.Owner(string.Empty);
            }
        }
        #endregion

        #region Методы для работы с процедурами

        /// <summary>
        /// Инициализация процедур загрузки.
        /// </summary>
        private void Init()
        {
            // Called once from the constructor; builds one ReferenceNode per row that LoadDetails
            // returns for the package.
            r uploadingProcedures = this._DataLayer.LoadDetails(this._LoadingPackageId);
            List<ReferenceNode> UploadingProcedures = new List<ReferenceNode>();
            foreach (r.CandidateRow uploadingProcedure in uploadingProcedures.A)
            {
                ReferenceNode _uploadingProcedure = new ReferenceNode();
                _uploadingProcedure.Id(uploadingProcedure.A);
                _uploadingProcedure.Label(uploadingProcedure.D);
                _uploadingProcedure.Code(uploadingProcedure.d);
                // The group stays 0 when uploadingProcedure.E() is true.
                int uploadingProcedureGroup = 0;
                if (!uploadingProcedure.E())
                {
                    uploadingProcedureGroup = uploadingProcedure.c;
                }
                // ProcedureForGroup calls LoadAccount on every iteration, so building the list
                // costs one query per procedure row.
                Guid uploadingProcedureForGroup = this.ProcedureForGroup((ItemKind)uploadingProcedureGroup);
                if (uploadingProcedureForGroup != Guid.Empty)
                {
                    // ParentId and Owner are set only when a source was found; otherwise Owner is
                    // Unknown and ParentId is left as it was, which is the source id the Process
                    // methods later pass on.
                    _uploadingProcedure.ParentId(uploadingProcedureForGroup);
                    _uploadingProcedure.Owner((ItemKind)uploadingProcedureGroup);
                }
                else
                    _uploadingProcedure.Owner(ItemKind.Unknown);
                UploadingProcedures.Add(_uploadingProcedure);
            }
            this._UploadingProcedures = UploadingProcedures;
        }
        /// <summary>
        /// Названия принадлежности процедуры загрузки группе.
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        public string GetKindLabel(ItemKind group)
        {
            // Values not listed here throw ArgumentException, whereas GetKindCode returns an empty
            // string for the same input.
            switch (group)
            {
                case ItemKind.Pending:
                    return StringTable.CvX();
                case ItemKind.Active:
                    return StringTable.BBW();
                case ItemKind.Draft:
                    return StringTable.BBV();
                case ItemKind.Unknown:
                    return StringTable.Cvx();
                default:
                    throw new System.ArgumentException(StringTable.CvY());
            }
        }
        /// <summary>
        /// Unknown and every unlisted value give an empty string; Active and Draft return the same
        /// strings as GetKindLabel.
        /// </summary>
        public string GetKindCode(ItemKind group)
        {
            string name = string.Empty;
            switch (group)
            {
                case ItemKind.Pending:
                    name = StringTable.BBw();
                    break;
                case ItemKind.Active:
                    name = StringTable.BBW();
                    break;
                case ItemKind.Draft:
                    name = StringTable.BBV();
                    break;
                default:
                    name = string.Empty;
                    break;
            }
            return name;
        }
        /// <summary>
        /// Обоснование дебиторской задолженности процедуры загрузки Д3.
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        private Guid ProcedureForGroup(ItemKind group)
        {
            // The accounts are loaded again on each call; when sources.A.C is 0 the method stops
            // with Guid.Empty.
            o sources = this._DataLayer.LoadAccount(this._LoadingPackageId);
            if (sources.A.C == 0)
                return Guid.Empty;
            AccountingGroupsEnum accountingGroup = this.GetAccountingGroup(group);
            o.GroupRow source = null;
            // Groups that map to NotDefined skip the search and yield Guid.Empty.
            if (accountingGroup != AccountingGroupsEnum.NotDefined)
                source = this.LoadingSourceByGroup(sources, accountingGroup);
            if (source != null)
                return source.A;
            else
                return Guid.Empty;
        }
        /// <summary>
        /// Returns the first row whose E() is false and whose b equals the group's integer value,
        /// or null when no row qualifies.
        /// </summary>
        private o.GroupRow LoadingSourceByGroup(o sources, AccountingGroupsEnum accountingGroup)
        {
            foreach (o.GroupRow source in sources.A)
            {
                if (source.E())
                    continue;
                if (source.b == (int)accountingGroup)
                    return source;
            }
            return null;
        }
        /// <summary>
        /// Получить соответствующую процедуре группу бух. учета ИПО.
        /// </summary>
        /// <param name="group">Группа для загрузки.</param>
        /// <returns>Устанавливает уникальный идентификатор группы ИПО.</returns>
        private AccountingGroupsEnum GetAccountingGroup(ItemKind group)
        {
            // Pending maps to Makings, Active to Mortgage and Draft to DebtorsFounds; every other
            // value, Unknown included, maps to NotDefined.
            switch (group)
            {
                case ItemKind.Pending:
                    return AccountingGroupsEnum.Makings;
                case ItemKind.Active:
                    return AccountingGroupsEnum.Mortgage;
                case ItemKind.Draft:
                    return AccountingGroupsEnum.DebtorsFounds;
                default:
                    return AccountingGroupsEnum.NotDefined;
            };
        }
        /// <summary>
        /// Получить результирующий шаблон сообщения о результатах работы пакетного загрузчика. Null, если загрузка еще не выполнялась.
        /// </summary>
        public string BuildSummary()
        {
            // Each count re-reads Entries() and filters the same list independently, so one entry
            // can add to several counts.
            int allLoadingResultCount = Entries().Count;
            int operationCount = Entries().Where(packet => packet.Kind() == Region.South).Count();
            // && binds tighter than ||, so this counts West entries plus entries that were reset
            // to North but still carry State Error.
            int wouldBeOperationCount = Entries().Where(packet => packet.Kind() == Region.West || packet.State() == StatusCode.Error && packet.Kind() == Region.North).Count();
            // Counts Central entries plus reset North entries whose State is still Pending.
            int wouldBeOperationNumericCount = Entries().Where(packet => packet.Kind() == Region.Central || packet.State() == StatusCode.Pending && packet.Kind() == Region.North).Count();
            StatusCode[] undefinedOperationTypeArray = new StatusCode[] { StatusCode.Skipped, StatusCode.Fatal, StatusCode.Retry, StatusCode.Unknown };
            StatusCode[] noOperationTypeCodes = new StatusCode[] { StatusCode.Warning, StatusCode.Ok };
            // Counts East entries whose State is neither Warning nor Ok, plus North entries whose
            // State is Skipped, Fatal, Retry or Unknown.
            int operationNotFoundCount = Entries().Where(packet => !noOperationTypeCodes.Contains(packet.State()) && packet.Kind() == Region.East
                || undefinedOperationTypeArray.Contains(packet.State()) && packet.Kind() == Region.North).Count();
            // Counts by State alone, whatever the Kind, so reset entries still count here.
            int occursInAccountNumberCount = Entries().Where(packet => noOperationTypeCodes.Contains(packet.State())).Count();
            // Arguments bind by position: total, South count, West/Error count, Ok/Warning count,
            // not-found count, then Central/Pending count.
            return this.LoadingResultMessage(allLoadingResultCount, operationCount, wouldBeOperationCount, occursInAccountNumberCount, operationNotFoundCount, wouldBeOperationNumericCount);
        }
        private string LoadingResultMessage(int operationsCount, int wouldBeOperationCount, int informationCount, int occursInAccountNumberCount, int wouldBeOperationNumericCount, int wouldBeOperationNonControlledCount)
        {
            System.Text.StringBuilder resultMessage = new System.Text.StringBuilder();
            // The first line is always written; the word forms around the count are chosen by
            // TextUtils.SelectPluralForm, which receives the count and three candidate forms.
            resultMessage.AppendFormat(StringTable.Cvy(), TextUtils.SelectPluralForm(operationsCount, StringTable.LocalText538(), StringTable.bBl(), StringTable.bBl()), operationsCount, TextUtils.SelectPluralForm(operationsCount, StringTable.bBR(), StringTable.CvZ(), StringTable.Cvz()));
            // Each later part is appended only when its count is above zero, so an empty result
            // produces just the first line.
            if (occursInAccountNumberCount > 0)
                resultMessage.AppendFormat(StringTable.CWA(), occursInAccountNumberCount, TextUtils.SelectPluralForm(occursInAccountNumberCount, StringTable.bBR(), StringTable.CvZ(), StringTable.Cvz()));
            if (wouldBeOperationCount > 0)
                resultMessage.AppendFormat(StringTable.CWa(), wouldBeOperationCount);
            if (informationCount > 0)
                resultMessage.AppendFormat(StringTable.CWB(), informationCount);
            // The sixth parameter's part is appended before the fifth's, so this order sets the
            // order of the message.
            if (wouldBeOperationNonControlledCount > 0)
                resultMessage.AppendFormat(StringTable.CWb(), wouldBeOperationNonControlledCount);
            if (wouldBeOperationNumericCount > 0)
                resultMessage.AppendFormat(StringTable.CWC(), wouldBeOperationNumericCount, TextUtils.SelectPluralForm(wouldBeOperationNumericCount, StringTable.bBR(), StringTable.CvZ(), StringTable.Cvz()));
            return resultMessage.ToString();
        }
        #endregion
    }
}
