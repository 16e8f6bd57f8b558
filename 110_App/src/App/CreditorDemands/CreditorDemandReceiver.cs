/*
 * Reads debtor procedure steps and the documents stored with them from the database, matches each
 * document's receipts against locally kept claimant records, and writes a status code, a GUID and
 * a date back onto the matched debtor row. Run opens a connection from configuration and hands it,
 * with the caller's callbacks, to a new receiver, whose _Execute walks the procedures one at a
 * time. For each procedure, ProcessProcedure loads the step/debtor links and the claimant records,
 * then deserializes step documents and searches them for a matching receipt. A match then updates
 * the debtor record. The ProcedureLink, StepInfo, DebtorRecord and ManualProcedure types are
 * private row holders shared between these steps. A failure inside one procedure is logged and
 * reported through the error callback, and the loop then moves on to the next procedure.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using App.Browsing;
using App.DocumentScanning;
using App.Resources;
using Efrsb.Messages;
using OBVEVO.DataExchange;
using ILog = log4net.ILog;
using LogManager = log4net.LogManager;

namespace App.CreditorDemands
{
    class CreditorDemandReceiver
    {
        /// <summary>
        /// Parsed once per receiver from the string table, so an unparseable value makes the
        /// constructor throw; LoadManualProcedures compares each row's person id with it to set
        /// IsManual.
        /// </summary>
        readonly Guid manualPersonId = new Guid(StringTable.LocalText654());

        /// <summary>
        /// Null callbacks are replaced with no-op delegates before being stored, so every later
        /// Invoke runs without a null check.
        /// </summary>
        public CreditorDemandReceiver(IDbConnection connection, IEnumerable<DataTransferProcedureInfo> procedures, Action progress, Action<string> info, Action<string> error)
        {
            this.connection = connection;
            this.procedures = procedures;
            progress = progress ?? (() => {});
            info = info ?? (message => {});
            error = error ?? (message => {});
            this.ProgressCallback = progress;
            this.InfoCallback = info;
            this.ErrorCallback = error;
        }

        /// <summary>
        /// Returns at once for a null or empty list; otherwise the progress callback fires before
        /// each procedure, whether or not that procedure later fails.
        /// </summary>
        private void _Execute()
        {
            if (this.procedures == null || !this.procedures.Any())
            {
                return;
            }

            int index = 0;
            foreach (DataTransferProcedureInfo procedure in this.procedures)
            {
                this.ProgressCallback.Invoke();

                // Incremented before the try block, so the counter shown in messages is 1-based
                // and still advances past procedures that throw.
                index++;
                try
                {
                    this.InfoCallback.Invoke(
                        string.Format(StringTable.CachedString718(), index, procedure.ProcType, procedure.DebtorInfo.ShortName));

                    // The returned count is the number of debtor groups that were updated, and it
                    // only selects which of the two info messages is sent.
                    int updated = this.ProcessProcedure(procedure);
                    if (updated > 0)
                    {
                        this.InfoCallback.Invoke(
                            string.Format(StringTable.CachedString719(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                    }
                    else
                    {
                        this.InfoCallback.Invoke(
                            string.Format(StringTable.LocalText659(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                    }
                }
                catch (Exception ex)
                {
                    // The full exception goes to the log, while the error callback only receives a
                    // formatted message naming the procedure type and debtor.
                    log.Error(StringTable.CachedString720(), ex);
                    this.ErrorCallback.Invoke(
                        string.Format(StringTable.CachedString721(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                }
            }
        }

        /// <summary>
        /// Returns 0 without touching the database when there are no links or no claimant records.
        /// LoadDocuments has to run before FindMatchingSteps, because steps whose StepType is still
        /// null are skipped during matching.
        /// </summary>
        private int ProcessProcedure(DataTransferProcedureInfo procedure)
        {
            List<ProcedureLink> links = this.LoadProcedureLinks(procedure.DebtorInfo.ID, procedure.ManProcID);
            if (links.Count == 0)
            {
                return 0;
            }
            List<ManualProcedure> manualProcedures = this.LoadManualProcedures(procedure.ManProcID);
            List<ManualProcedure> temporaryClaimants = this.LoadTemporaryClaimants(procedure.ManProcID);
            // Temporary claimants are appended after the manual procedures, so the FirstOrDefault
            // lookup below picks a manual procedure row before a temporary claimant that has the
            // same ManProcId.
            manualProcedures.AddRange(temporaryClaimants);
            if (manualProcedures.Count == 0)
            {
                return 0;
            }

            // The same StepInfo instance can appear here several times, because LoadProcedureLinks
            // shares one instance per step id; LoadDocuments deserializes only while StepType is
            // null.
            var steps = links.Select(link => link.Step);
            this.LoadDocuments(steps);

            int updated = 0;
            
            
            // Links are grouped by debtor id, and LoadProcedureLinks keeps one DebtorRecord per
            // id, so group.First().Debtor is the same object as the debtor of every other link in
            // the group.
            foreach (var group in links.GroupBy(link => link.Debtor.DebtorId, link => link))
            {
                Guid procId = group.First().Debtor.ProcId;
                ManualProcedure manualProcedure = manualProcedures.FirstOrDefault(item => item.ManProcId == procId);
                if (null != manualProcedure)
                {
                    // Only steps whose receipts match this claimant by date and participant come
                    // back, keyed by step id.
                    Dictionary<int, StepInfo> matches = this.FindMatchingSteps(manualProcedure, group.Select(link => link.Step));

                    foreach (int stepId in matches.Keys)
                    {
                        StepInfo step = matches[stepId];
                        //вообще может быть нужны все, но может быть достаточно одного (чтобы нельзя было "сэкономить" дату возражениями на повестке)
                        DebtorRecord debtor = group.First().Debtor;
                        int statusCode = 0;
                        // A step is applied only if its name parses as an integer. For example, a
                        // name of "3" sets StatusCode to 3, while a non-numeric name passes on to
                        // the next matched step.
                        if (int.TryParse(step.StepName, out statusCode))
                        {
                            
                            debtor.StatusCode = statusCode;
                            debtor.DebtorGuid = step.StepType.c();
                            debtor.LastUpdate = step.StepDate;

                            this.UpdateProcedure(debtor);

                            updated++;
                            // The break limits each debtor group to one update, so updated can
                            // grow by at most one per group.
                            break;
                        }
                        
                    }
                }
            }
            return updated;
        }

        /// <summary>
        /// Builds the query from string-table lines, with one extra line chosen for MS Access or
        /// PostgreSQL and none for other providers, and binds four parameters. Each row becomes a
        /// ProcedureLink, and debtor and step objects are de-duplicated by key, so their columns
        /// are read only from the first row that has that key.
        /// </summary>
        private List<ProcedureLink> LoadProcedureLinks(Guid debtorId, Guid manProcId)
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.LocalText667());
            query.AppendLine(StringTable.LocalText668());
            query.AppendLine(StringTable.LocalText669());
            query.AppendLine(StringTable.LocalText670());
            query.AppendLine(StringTable.LocalText671());
            query.AppendLine(StringTable.LocalText672());
            query.AppendLine(StringTable.LocalText673());
            query.AppendLine(StringTable.LocalText674());
            query.AppendLine(StringTable.LocalText675());
            query.AppendLine(StringTable.LocalText676());
            if (DBCommandsHelper.IsMSAccess(connection))
            {
                query.AppendLine(StringTable.LocalText677());
            }
            else if (DBCommandsHelper.IsPostgresql(connection))
            {
                query.AppendLine(StringTable.LocalText678());
            }
            query.AppendLine(StringTable.LocalText679());
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = query.ToString();

            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorId);
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);
            // The Int16 constant is bound with DbType.Int32.
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText681(), DbType.Int32, ManProcWayValue);
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText682(), DbType.String, StringTable.CachedString722());

            List<ProcedureLink> links = new List<ProcedureLink>();

            Dictionary<int, StepInfo> steps = new Dictionary<int, StepInfo>();
            Dictionary<Guid, DebtorRecord> debtors = new Dictionary<Guid, DebtorRecord>();

            // Any failure while executing or reading is rethrown as an ApplicationException
            // carrying manProcId. That exception propagates out of ProcessProcedure and is
            // reported by _Execute.
            try
            {
                // The using block disposes the command even when ExecuteReader throws, because the
                // command was created before the try.
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ProcedureLink link = new ProcedureLink();

                            // A missing value yields Guid.Empty, so every such row shares a single
                            // DebtorRecord under that key.
                            Guid debtorKey = this.Read<Guid>(reader, StringTable.LocalText626(), default(Guid));
                            DebtorRecord debtor;
                            if (!debtors.ContainsKey(debtorKey))
                            {
                                debtor = new DebtorRecord();
                                debtor.DebtorId = debtorKey;
                                link.Debtor = debtor;
                                debtors.Add(debtorKey, debtor);
                                // These columns are read only when the debtor key is first seen;
                                // later rows with the same key reuse the stored record unchanged.
                                debtor.ProcGuid = this.Read<Guid>(reader, StringTable.LocalText627(), default(Guid));
                                debtor.ProcId = this.Read<Guid>(reader, StringTable.LocalText628(), default(Guid));
                                debtor.StartDate = this.Read<DateTime>(reader, StringTable.LocalText630(), default(DateTime));
                                debtor.EndDate = this.Read<DateTime>(reader, StringTable.LocalText631(), default(DateTime));
                            }
                            else
                            {
                                link.Debtor = debtors[debtorKey];
                            }

                            // Defaults to 0, so rows without a step id are all folded into one
                            // StepInfo with id 0.
                            int stepId = this.Read<int>(reader, StringTable.LocalText684(), 0);
                            if (!steps.ContainsKey(stepId))
                            {
                                StepInfo step = new StepInfo();
                                step.StepId = stepId;
                                link.Step = step;
                                steps.Add(stepId, step);
                                step.StepId = this.Read<int>(reader, StringTable.LocalText684(), 0);
                                step.StepName = this.Read<string>(reader, StringTable.LocalText634(), null);
                                step.StepDate = this.Read<DateTime>(reader, StringTable.LocalText635(), default(DateTime));
                                step.StepGuid = this.Read<Guid?>(reader, StringTable.LocalText636(), default(Guid?));
                                step.StepCode = this.Read<string>(reader, StringTable.LocalText685(), null);
                            }
                            else
                            {
                                link.Step = steps[stepId];
                            }
                            links.Add(link);
                        }
                    }
                }
                return links;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    string.Format(StringTable.CachedString723(), manProcId), ex);
            }
        }


        /// <summary>
        /// Loads the claimant rows for the procedure. IsManual is true when the row's person id
        /// equals manualPersonId, and it decides whether DebtorCode becomes a formatted name or the
        /// plain short name.
        /// </summary>
        private List<ManualProcedure> LoadManualProcedures(Guid manProcId)
        {
            StringBuilder query = new StringBuilder();
            
            query.AppendLine(StringTable.LocalText687());
            query.AppendLine(StringTable.LocalText688());
            query.AppendLine(StringTable.CachedString724());
            query.AppendLine(StringTable.LocalText690());
            query.AppendLine(StringTable.LocalText691());
            query.AppendLine(StringTable.LocalText692());
            query.AppendLine(StringTable.LocalText693());
            query.AppendLine(StringTable.CachedString725());

            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = query.ToString();

            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);

            List<ManualProcedure> result = new List<ManualProcedure>();

            try
            {
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ManualProcedure item = new ManualProcedure();
                            item.ManProcId = this.Read<Guid>(reader, StringTable.LocalText696(), default(Guid));
                            item.TemplateId = this.Read<Guid>(reader, StringTable.LocalText697(), default(Guid));
                            item.DebtorId = this.Read<Guid>(reader, StringTable.LocalText698(), default(Guid));
                            item.Amount = this.Read<decimal>(reader, StringTable.LocalText699(), 0m);
                            item.DueDate = this.Read<DateTime?>(reader, StringTable.LocalText700(), default(DateTime?));
                            item.ExpiryDate = this.Read<DateTime?>(reader, StringTable.LocalText701(), default(DateTime?));
                            item.ProcType = this.Read<string>(reader, StringTable.LocalText702(), StringTable.ao());
                            item.DebtorName = this.Read<string>(reader, StringTable.LocalText703(), StringTable.ao());

                            string shortName = this.Read<string>(reader, StringTable.LocalText704(), StringTable.ao());
                            string lastName = this.Read<string>(reader, StringTable.LocalText705(), StringTable.ao());
                            string firstName = this.Read<string>(reader, StringTable.LocalText706(), StringTable.ao());

                            Guid personID = this.Read<Guid>(reader, StringTable.LocalText707(), default(Guid));

                            // The DebtorCode built here is the value that IsSameParticipant later
                            // compares with a name formatted from the document's participant.
                            item.IsManual = personID == this.manualPersonId;
                            if (item.IsManual)
                            {
                                item.DebtorCode = FormatPersonName(shortName, lastName, firstName);
                            }
                            else
                            {
                                item.DebtorCode = shortName;
                            }
                            result.Add(item);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    string.Format(StringTable.CachedString709(), manProcId), ex);
            }
        }
        /// <summary>
        /// Uses a single query string and fills fewer fields than LoadManualProcedures: TemplateId,
        /// DebtorId and DueDate stay at their defaults, and IsManual is read directly from a column
        /// instead of being derived from a person id.
        /// </summary>
        private List<ManualProcedure> LoadTemporaryClaimants(Guid manProcId)
        {
            string query = StringTable.CachedString726();

            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = query;

            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);

            List<ManualProcedure> result = new List<ManualProcedure>();

            try
            {
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ManualProcedure item = new ManualProcedure();
                            item.ManProcId = this.Read<Guid>(reader, StringTable.CachedString727(), default(Guid));
                            item.Amount = this.Read<decimal>(reader, StringTable.LocalText699(), 0m);
                            item.ExpiryDate = this.Read<DateTime?>(reader, StringTable.LocalText701(), default(DateTime?));
                            item.ProcType = this.Read<string>(reader, StringTable.CachedString728(), StringTable.ao());
                            item.DebtorName = this.Read<string>(reader, StringTable.CachedString729(), StringTable.ao());
                            // DebtorCode is taken as stored, with no call to FormatPersonName.
                            item.DebtorCode = this.Read<string>(reader, StringTable.CachedString730(), StringTable.ao());

                            item.IsManual = this.Read<bool>(reader,
                                StringTable.CachedString731(),
                                false);
                            result.Add(item);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    string.Format(StringTable.CachedString732(), manProcId), ex);
            }
        }

        /// <summary>
        /// Both the stored DebtorCode in LoadManualProcedures and the comparison value in
        /// IsSameParticipant go through this same format and Trim, so the two sides are built the
        /// same way.
        /// </summary>
        private string FormatPersonName(string shortName, string lastName, string firstName)
        {
            return string.Format(StringTable.CachedString710(), shortName, lastName, firstName).Trim();
        }

        /// <summary>
        /// A step whose document fails to deserialize is logged and keeps a null StepType. The loop
        /// continues, and FindMatchingSteps then ignores that step.
        /// </summary>
        private void LoadDocuments(IEnumerable<StepInfo> steps)
        {
            foreach (StepInfo step in steps)
            {
                try
                {
                    // The null check stops a shared StepInfo that is listed several times from
                    // being deserialized again once it has succeeded.
                    if (step.StepType == null)
                    {
                        step.StepType = XmlDeserializer.DeserializeNode(step.StepCode);
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat(StringTable.CachedString711(), step.StepId, ex.Message);
                }
            }
        }

        /// <summary>
        /// A step matches when any of its receipts was received on the same calendar day as the
        /// claimant's ExpiryDate (times are ignored by .Date) and its creditor passes
        /// IsSameParticipant. Claimants without an ExpiryDate, and receipts without a received
        /// date, never match. Each step id is added at most once.
        /// </summary>
        private Dictionary<int, StepInfo> FindMatchingSteps(ManualProcedure manualProcedure, IEnumerable<StepInfo> steps)
        {
            Dictionary<int, StepInfo> result = new Dictionary<int, StepInfo>();
            foreach (StepInfo step in steps)
            {
                //В методе LoadDocuments могут возникнуть исключительные ситуации (ex), мы их проигнорируем и возьмем следующий документ
                if (step.StepType != null && !result.ContainsKey(step.StepId))
                {
                    foreach (Receipt receipt in step.StepType.MessageInfo.A().A)
                    {
                        if (manualProcedure.ExpiryDate.HasValue)
                        {
                            if (receipt.DateReceived.HasValue)
                            {
                                // For example, a receipt received late in the afternoon matches an
                                // ExpiryDate stored at midnight of that same day.
                                if (receipt.DateReceived.Value.Date == manualProcedure.ExpiryDate.Value.Date)
                                {
                                    Participant creditor = receipt.Creditor;

                                    // The ContainsKey check keeps the first matching receipt and
                                    // ignores later receipts of the same step.
                                    if (!result.ContainsKey(step.StepId) && this.IsSameParticipant(creditor, manualProcedure))
                                    {
                                        result.Add(step.StepId, step);
                                    }
                                }
                            }
                           
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Первичное формирование выполняется по номеру личности (персоны) или по номеру организации. Если это не удается, то по совпадению наименований или ФИО.
        /// </summary>
        private bool IsSameParticipant(Participant participant, ManualProcedure manualProcedure)
        {
            // The checks run in order and the first success returns true: Phone against ProcType,
            // then Address and Email against DebtorName, each skipped when the participant field
            // is null or empty.
            if (!string.IsNullOrEmpty(participant.Phone) && participant.Phone == manualProcedure.ProcType)
            {
                return true;
            }
            if (!string.IsNullOrEmpty(participant.Address) && participant.Address == manualProcedure.DebtorName)
            {
                return true;
            }
            if (!string.IsNullOrEmpty(participant.Email) && participant.Email == manualProcedure.DebtorName)
            {
                return true;
            }
            // The name comparison applies only to claimants flagged IsManual; for other claimants
            // a match has to come from one of the checks above.
            if (participant.Name != null && manualProcedure.IsManual)
            {
                PersonName name = participant.Name;
                // The participant's name parts are passed in FirstName, MiddleName, LastName
                // order, and the result must equal DebtorCode exactly, including case.
                if (this.FormatPersonName(name.FirstName, name.MiddleName, name.LastName) == manualProcedure.DebtorCode)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Writes StatusCode, LastUpdate and DebtorGuid for the debtor id, with null nullable
        /// values converted by DbValue. No transaction is opened here, so updates already made for
        /// earlier groups or procedures stay in place if a later one fails.
        /// </summary>
        private void UpdateProcedure(DebtorRecord debtor)
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.CachedString712());
            query.AppendLine(StringTable.CachedString713());
            query.AppendLine(StringTable.CachedString714());
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = query.ToString();

            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText641(), DbType.Int32, debtor.StatusCode);
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText642(), DbType.DateTime, DBCommandsHelper.DbValue(debtor.LastUpdate));
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText643(), DbType.Guid, DBCommandsHelper.DbValue(debtor.DebtorGuid));
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText644(), DbType.Guid, debtor.DebtorId);

            try
            {
                using (command)
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // The failing values are logged at debug level before the exception is wrapped and
                // rethrown, and _Execute then reports the whole procedure as failed.
                log.DebugFormat(StringTable.CachedString715(),
                    debtor.DebtorId,
                    debtor.StatusCode,
                    debtor.LastUpdate,
                    debtor.DebtorGuid,
                    ex.Message);
                throw new ApplicationException(
                    string.Format(StringTable.CachedString716(), debtor.DebtorId), ex);
            }
        }

        /// <summary>
        /// All column reads in this class go through this helper to DBCommandsHelper.ReadOrDefault,
        /// passing the supplied default.
        /// </summary>
        private T Read<T>(IDataReader reader, string column, T defaultValue = default(T))
        {
            return DBCommandsHelper.ReadOrDefault<T>(reader, column, defaultValue);
        }

        private readonly IDbConnection connection;
        private readonly IEnumerable<DataTransferProcedureInfo> procedures;

        private static ILog log = LogManager.GetLogger(typeof (CreditorDemandReceiver));

        /// <summary>
        /// The error callback is null-checked here because the constructor, which installs the
        /// no-op replacements, has not run yet. The using block disposes the connection once
        /// _Execute returns.
        /// </summary>
        public static void Run(List<DataTransferProcedureInfo> procedures, Action progress, Action<string> info, Action<string> error)
        {
            IDbConnection connection = DbConnectionUtils.GetConnectionByConfig();
            try
            {
                connection.Open();
            }
            catch (Exception ex)
            {
                log.Error(StringTable.CachedString717(), ex);
                if (error!=null)
                    error(StringTable.CachedString717());
                // Returning here means no procedure is processed and neither the progress nor the
                // info callback fires.
                return;
            }

            using (connection)
            {
                CreditorDemandReceiver receiver = new CreditorDemandReceiver(connection, procedures, progress, info, error);
                receiver._Execute();
            }
            
        }

        /// <summary>
        /// These callbacks are set to non-null delegates by the constructor and invoked by
        /// _Execute.
        /// </summary>
        internal Action ProgressCallback { get; set; }

        internal Action<string> InfoCallback { get; set; }

        internal Action<string> ErrorCallback { get; set; }

        /// <summary>
        /// Bound as a query parameter in LoadProcedureLinks.
        /// </summary>
        const Int16 ManProcWayValue = 25;


        const string ReceivingCreditorDemandKey = "ReceivingCreditorDemand2";

        /// <summary>
        /// Pairs one query row's step with its debtor. The same StepInfo and DebtorRecord instances
        /// are shared across links, so a change to one is seen through every link that holds it.
        /// </summary>
        private class ProcedureLink
        {
            public StepInfo Step { get; set; }

            public DebtorRecord Debtor { get; set; }
        }

        /// <summary>
        /// StepCode holds the text that LoadDocuments deserializes into StepType, and StepName must
        /// parse as an integer for the step to set a status code.
        /// </summary>
        private class StepInfo
        {
            public int StepId { get; set; }

            public DateTime StepDate { get; set; }

            public string StepCode { get; set; }

            public string StepName { get; set; }

            public Guid? StepGuid { get; set; }

            public DemandMessage StepType { get; set; }
        }

        /// <summary>
        /// DebtorId, ProcId, ProcGuid and the two dates come from LoadProcedureLinks. StatusCode,
        /// DebtorGuid and LastUpdate are set by ProcessProcedure and written out by
        /// UpdateProcedure.
        /// </summary>
        private class DebtorRecord
        {
            public Guid DebtorId { get; set; }

            public Guid ProcId { get; set; }

            public Guid? DebtorGuid { get; set; }

            public DateTime? StartDate { get; set; }

            public DateTime? EndDate { get; set; }

            public int StatusCode { get; set; }

            public DateTime? LastUpdate { get; set; }

            public Guid ProcGuid { get; set; }
        }

        /// <summary>
        /// Filled by both LoadManualProcedures and LoadTemporaryClaimants. ManProcId links the
        /// record to a debtor's ProcId, and ExpiryDate, ProcType, DebtorName, DebtorCode and
        /// IsManual drive the matching.
        /// </summary>
        private class ManualProcedure
        {
            public Guid ManProcId { get; set; }

            public Guid TemplateId { get; set; }

            public Guid DebtorId { get; set; }

            public decimal Amount { get; set; }

            public DateTime? DueDate { get; set; }

            public string ProcType { get; set; }

            public string DebtorName { get; set; }

            public string DebtorCode { get; set; }

            public bool IsManual { get; set; }

            public DateTime? ExpiryDate { get; set; }
        }
    }
}
