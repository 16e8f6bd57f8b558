/*
 * For each procedure in a list, finds document records whose claims agree with candidate rows
 * loaded from the database, and writes a status, a closing date and a parent id back onto the
 * matching debtor row. Synchronize opens one connection and hands it to a ProcedureMatcher, whose
 * Run drives every query and update on that connection. Run loads the set of registered procedure
 * ids once, then calls ProcessProcedure for each procedure. ProcessProcedure loads records and
 * candidates, deserializes record XML, matches by queue kind, date and creditor identity, and
 * updates the debtor. Progress and failures go to three optional callbacks.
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
using log4net;

namespace App.CreditorDemands
{
    internal class ProcedureMatcher
    {
        private static ILog Log = log4net.LogManager.GetLogger(typeof(ProcedureMatcher));
        /// <summary>
        /// Passed as an Int32 parameter to the LoadRecords query.
        /// </summary>
        private const short DocumentTypeId = 26;
        private const string CreditorsDemandRegistered = "CreditorsDemandRegistered";
        /// <summary>
        /// These kind numbers are the keys of the two kind maps, which are looked up by a
        /// candidate's Rank.
        /// </summary>
        private const int RealEstateKind = 41;
        private const int CarKind = 42;
        private const int ShipKind = 43;
        private const int OtherAssetsKind = 44;
        private const int LiabilityKind = 10;
        private const int SecurityKind = 3;
        private const int SolidPropertyKind = 50;
        /// <summary>
        /// Both maps are built once in the constructor, and GetKindMap picks one per procedure.
        /// </summary>
        private readonly Dictionary<int, ItemKind> defaultKinds;
        private readonly Dictionary<int, ItemKind> registeredKinds;
        /// <summary>
        /// The one open connection that every query in this class uses. Synchronize owns it and
        /// disposes it after Run returns.
        /// </summary>
        private IDbConnection connection;
        private IEnumerable<DataTransferProcedureInfo> procedures;

        #region Делегаты

        internal Action StepStarted { get; set; }

        internal Action<string> StatusMessage { get; set; }

        internal Action<string> ErrorMessage { get; set; }

        #endregion

        /// <summary>
        /// Entry point: if the connection fails to open, the failure is logged, reported once
        /// through errorMessage (when it is non-null) and no procedure is processed. Otherwise the
        /// matcher runs synchronously, and the connection is disposed when Run finishes.
        /// </summary>
        public static void Synchronize(List<DataTransferProcedureInfo> procedures, Action stepStarted, Action<string> statusMessage, Action<string> errorMessage)
        {
            var connection = DbConnectionUtils.GetConnectionByConfig();
            try
            {
                connection.Open();
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.LocalText653(), ex);
                if (errorMessage != null)
                    errorMessage.Invoke(StringTable.LocalText653());
                return;
            }
            using (connection)
            {
                var matcher = new ProcedureMatcher(connection, procedures, stepStarted, statusMessage, errorMessage);

                matcher.Run();
            }
        }


        /// <summary>
        /// Parsed when the instance is created, so a string-table value that is not a valid Guid
        /// makes construction throw FormatException.
        /// </summary>
        private readonly Guid compositeNameTypeId = new Guid(StringTable.LocalText654());

        /// <summary>
        /// Null callbacks are replaced with no-op delegates, so later code can call Invoke on them
        /// without null checks.
        /// </summary>
        public ProcedureMatcher(IDbConnection connection, IEnumerable<DataTransferProcedureInfo> procedures, Action stepStarted, Action<string> statusMessage, Action<string> errorMessage)
        {
            Action doNothing = () => { };
            Action<string> ignoreMessage = message => { };
            this.connection = connection;
            this.procedures = procedures;
            this.StepStarted = stepStarted ?? doNothing;
            this.StatusMessage = statusMessage ?? ignoreMessage;
            this.ErrorMessage = errorMessage ?? ignoreMessage;
            this.defaultKinds = this.CreateDefaultKindMap();
            this.registeredKinds = this.CreateRegisteredKindMap();
        }

        /// <summary>
        /// Maps a candidate Rank to the queue kind a claim must carry, for procedures not in the
        /// registered set. Ranks missing from the map, such as 0 or LiabilityKind, have no entry
        /// here.
        /// </summary>
        private Dictionary<int, ItemKind> CreateDefaultKindMap()
        {
            return new Dictionary<int, ItemKind>()
            {
                { 1, ItemKind.FirstAlternate },
                { 2, ItemKind.Second },
                { SecurityKind, ItemKind.SecondAlternate },
                { RealEstateKind, ItemKind.ThirdAlternate },
                { CarKind, ItemKind.ThirdAlternate },
                { ShipKind, ItemKind.ThirdAlternate },
                { OtherAssetsKind, ItemKind.ThirdAlternate },
                { SolidPropertyKind, ItemKind.Fourth },
            };
        }

        /// <summary>
        /// Differs from the default map in two keys: LiabilityKind maps to SecondAlternate, and
        /// SecurityKind maps to Third instead of SecondAlternate. For example, a candidate with
        /// Rank 3 needs a Third queue when the procedure is registered and a SecondAlternate queue
        /// when it is not.
        /// </summary>
        private Dictionary<int, ItemKind> CreateRegisteredKindMap()
        {
            return new Dictionary<int, ItemKind>()
            {
                { 1, ItemKind.FirstAlternate },
                { 2, ItemKind.Second },
                { LiabilityKind, ItemKind.SecondAlternate },
                { SecurityKind, ItemKind.Third },
                { RealEstateKind, ItemKind.ThirdAlternate },
                { CarKind, ItemKind.ThirdAlternate },
                { ShipKind, ItemKind.ThirdAlternate },
                { OtherAssetsKind, ItemKind.ThirdAlternate },
                { SolidPropertyKind, ItemKind.Fourth },
            };
        }

        /// <summary>
        /// Returns at once on a null or empty list, and the registered set is not loaded. If
        /// loading that set fails, the whole run stops before any procedure is touched.
        /// </summary>
        private void Run()
        {
            if (this.procedures == null || !this.procedures.Any())
                return;

            HashSet<Guid> registered = null;
            try
            {
                registered = this.LoadRegisteredProcedures();
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.LocalText655(), ex);
                this.ErrorMessage.Invoke(StringTable.LocalText656());
                return;
            }

            var counter = 0;
            // Each procedure gets its own try/catch, so one failing procedure is logged and
            // reported while the loop moves on to the next.
            foreach (var procedure in this.procedures)
            {
                // StepStarted fires before the work of each procedure, even when it later fails,
                // so a caller counting steps sees exactly one per procedure.
                this.StepStarted.Invoke();
                counter += 1;
                try
                {
                    // counter is 1-based, so the first procedure is reported as 1.
                    this.StatusMessage.Invoke(string.Format(StringTable.LocalText657(), counter, procedure.ProcType, procedure.DebtorInfo.ShortName));

                    var isRegistered = registered.Contains(procedure.ManProcID);

                    var updated = this.ProcessProcedure(procedure, isRegistered);

                    // updated counts the debtor rows written, and any value above zero selects the
                    // "updated" message.
                    if (updated > 0)
                    {
                        this.StatusMessage.Invoke(string.Format(StringTable.LocalText658(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                    }
                    else
                    {
                        this.StatusMessage.Invoke(string.Format(StringTable.LocalText659(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                    }

                }
                catch (Exception ex)
                {
                    Log.Error(StringTable.LocalText660(), ex);
                    this.ErrorMessage.Invoke(string.Format(StringTable.LocalText661(), procedure.ProcType, procedure.DebtorInfo.ShortName));
                }
            }
        }

        /// <summary>
        /// Returns the number of debtor rows updated, which is 0 when there are no records or no
        /// candidates. Each group of records that shares one debtor id can produce at most one
        /// update.
        /// </summary>
        private int ProcessProcedure(DataTransferProcedureInfo procedure, bool isRegistered)
        {
            var records = this.LoadRecords(procedure.DebtorInfo.ID, procedure.ManProcID);
            if (records.Count == 0)
                return 0;

            var candidates = this.LoadCandidates(procedure.ManProcID);
            if (candidates.Count == 0)
                return 0;

            var procedureRecords = records.Select(record => record.Procedure);
            // Deserializes the XML of each distinct record before matching. MatchRecords ignores
            // records whose Detail is still null afterwards.
            this.LoadDetails(procedureRecords);

            var updated = 0;
            // Every record in a group shares one cached DebtorRecord instance, because LoadRecords
            // reuses debtor objects by key, so group.First().Debtor stands for the whole group.
            foreach (var group in records.GroupBy(record => record.Debtor.DebtorId, record => record))
            {
                var targetId = group.First().Debtor.ReferenceId;

                // A debtor is paired with the first candidate whose CaseId equals its ReferenceId.
                // Groups with no such candidate are skipped.
                var candidate = candidates.FirstOrDefault(item => item.CaseId == targetId);
                if (candidate == null)
                    continue;

                var matches = this.MatchRecords(candidate, isRegistered, group.Select(record => record.Procedure));

                // Takes the first match, in dictionary enumeration order, whose Note parses as an
                // integer. That integer becomes the debtor status, and the loop breaks after one
                // write.
                foreach (var key in matches.Keys)
                {
                    var match = matches[key];

                    var debtor = group.First().Debtor;

                    int status = 0;
                    // A match whose Note is null or not numeric is skipped, and the next match is
                    // tried.
                    if (!int.TryParse(match.Note, out status))
                        continue;
                    debtor.Status = status;
                    debtor.ParentId = match.Detail.c();
                    debtor.ClosedDate = match.ProcedureDate;
                    // An exception from the update propagates out of ProcessProcedure to Run's
                    // catch, and any remaining groups of this procedure are not processed.
                    this.UpdateDebtorRecord(debtor);
                    updated += 1;
                    break;
                }
            }
            return updated;
        }

        #region Связка заявлений и требований кредиторов

        /// <summary>
        /// Returns the shared dictionary instances themselves, not copies.
        /// </summary>
        private Dictionary<int, ItemKind> GetKindMap(bool isRegistered)
        {
            if (!isRegistered)
            {
                return this.defaultKinds;
            }
            return this.registeredKinds;
        }

        /// <summary>
        /// Reads the first column of each row as a Guid. Duplicates collapse in the HashSet, and
        /// any exception is left to Run, which aborts the run.
        /// </summary>
        private HashSet<Guid> LoadRegisteredProcedures()
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.LocalText662());
            query.AppendLine(StringTable.LocalText663());
            query.AppendLine(StringTable.LocalText664());
            var command = this.connection.CreateCommand();
            command.CommandText = query.ToString();
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText665(), DbType.String, StringTable.LocalText666());
            var result = new HashSet<Guid>();


            using (command)
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    var id = reader.GetGuid(0);
                    result.Add(id);
                }
            }
            // Обработанные процедуры.
            return result;
        }

        /// <summary>
        /// Returns one JoinedRecord per result row. Rows that share a debtor key or a record key
        /// reuse the same DebtorRecord or ProcedureRecord object.
        /// </summary>
        private List<JoinedRecord> LoadRecords(Guid debtorId, Guid procedureId)
        {
            var query = new StringBuilder();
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
            // Adds one provider-specific line for MS Access or for PostgreSQL. Any other provider
            // gets neither line.
            if (DBCommandsHelper.IsMSAccess(this.connection))
            {
                query.AppendLine(StringTable.LocalText677());
            }
            else if (DBCommandsHelper.IsPostgresql(this.connection))
            {
                query.AppendLine(StringTable.LocalText678());
            }
            query.AppendLine(StringTable.LocalText679());
            var command = this.connection.CreateCommand();
            command.CommandText = query.ToString();
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, debtorId); // Идентификатор должника
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, procedureId); // Идентификатор процедуры
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText681(), DbType.Int32, DocumentTypeId);
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText682(), DbType.String, StringTable.LocalText683());
            var result = new List<JoinedRecord>();
            var procedureCache = new Dictionary<int, ProcedureRecord>();
            var debtorCache = new Dictionary<Guid, DebtorRecord>();
            try
            {
                using (command)
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var joined = new JoinedRecord();

                            // Column values are taken only the first time a key is seen. Later
                            // rows with the same key keep the values of that first row.
                            var debtorKey = this.Read<Guid>(reader, StringTable.LocalText626(), Guid.Empty);
                            DebtorRecord debtor = null;
                            if (!debtorCache.ContainsKey(debtorKey))
                            {
                                debtor = new DebtorRecord();
                                debtor.DebtorId = debtorKey;
                                joined.Debtor = debtor;
                                debtorCache.Add(debtorKey, debtor);
                                debtor.ProcedureKey = this.Read<Guid>(reader, StringTable.LocalText627(), Guid.Empty);
                                debtor.ReferenceId = this.Read<Guid>(reader, StringTable.LocalText628(), Guid.Empty);
                                debtor.StartDate = this.Read<DateTime>(reader, StringTable.LocalText630(), DateTime.MinValue);
                                debtor.EndDate = this.Read<DateTime>(reader, StringTable.LocalText631(), DateTime.MinValue);
                            }
                            else
                            {
                                joined.Debtor = debtorCache[debtorKey];
                            }

                            // Records are cached by int id, so a record that appears on several
                            // rows is deserialized once in LoadDetails, and it is matched only
                            // once per call to MatchRecords.
                            var procedureKey = this.Read<int>(reader, StringTable.LocalText684(), 0);
                            ProcedureRecord procedure = null;
                            if (!procedureCache.ContainsKey(procedureKey))
                            {
                                procedure = new ProcedureRecord();
                                procedure.Id = procedureKey;
                                joined.Procedure = procedure;
                                procedureCache.Add(procedureKey, procedure);
                                procedure.Id = this.Read<int>(reader, StringTable.LocalText684(), 0);
                                procedure.Note = this.Read<string>(reader, StringTable.LocalText634(), null);
                                procedure.ProcedureDate = this.Read<DateTime>(reader, StringTable.LocalText635(), DateTime.MinValue);
                                procedure.OwnerId = this.Read<Guid?>(reader, StringTable.LocalText636(), null);
                                procedure.Title = this.Read<string>(reader, StringTable.LocalText685(), null);
                            }
                            else
                            {
                                joined.Procedure = procedureCache[procedureKey];
                            }


                            result.Add(joined);
                        }
                    }
                }


                return result;
            }
            catch (Exception ex)
            {
                // Wraps any failure, including one from the reader, with the procedure id and
                // keeps the original as the inner exception.
                throw new ApplicationException(string.Format(StringTable.LocalText686(), procedureId), ex);
            }
        }

        /// <summary>
        /// Returns one ProcedureCandidate per row for the given procedure id. Read failures are
        /// wrapped the same way as in LoadRecords.
        /// </summary>
        private List<ProcedureCandidate> LoadCandidates(Guid procedureId)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.LocalText687());
            query.AppendLine(StringTable.LocalText688());
            query.AppendLine(StringTable.LocalText689());
            query.AppendLine(StringTable.LocalText690());
            query.AppendLine(StringTable.LocalText691());
            query.AppendLine(StringTable.LocalText692());
            query.AppendLine(StringTable.LocalText693());
            query.AppendLine(StringTable.LocalText694());
            query.AppendLine(StringTable.LocalText695());
            var command = this.connection.CreateCommand();
            command.CommandText = query.ToString();
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, procedureId); // Идентификатор процедуры
            var result = new List<ProcedureCandidate>();
            try
            {
                using (command)
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var candidate = new ProcedureCandidate();

                            var nameType = Guid.Empty;
                            string firstPart = StringTable.ao();
                            string secondPart = StringTable.ao();
                            string thirdPart = StringTable.ao();
                            candidate.CaseId = this.Read<Guid>(reader, StringTable.LocalText696(), Guid.Empty);
                            candidate.DebtorGroupId = this.Read<Guid>(reader, StringTable.LocalText697(), Guid.Empty);
                            candidate.ManProcId = this.Read<Guid>(reader, StringTable.LocalText698(), Guid.Empty);
                            candidate.Amount = this.Read<decimal>(reader, StringTable.LocalText699(), 0M);
                            candidate.DueDate = this.Read<DateTime?>(reader, StringTable.LocalText700(), null);
                            candidate.BirthDate = this.Read<DateTime?>(reader, StringTable.LocalText701(), null);
                            candidate.LastName = this.Read<string>(reader, StringTable.LocalText702(), StringTable.ao());
                            candidate.FirstName = this.Read<string>(reader, StringTable.LocalText703(), StringTable.ao());
                            firstPart = this.Read<string>(reader, StringTable.LocalText704(), StringTable.ao());
                            secondPart = this.Read<string>(reader, StringTable.LocalText705(), StringTable.ao());
                            thirdPart = this.Read<string>(reader, StringTable.LocalText706(), StringTable.ao());
                            nameType = this.Read<Guid>(reader, StringTable.LocalText707(), Guid.Empty);
                            // The Address property holds either the three name parts joined by
                            // FormatFullName, or only the first part when the name type differs
                            // from compositeNameTypeId.
                            candidate.HasCompositeName = nameType == this.compositeNameTypeId;

                            if (candidate.HasCompositeName)
                            {
                                candidate.Address = this.FormatFullName(firstPart, secondPart, thirdPart);
                            }
                            else
                            {
                                candidate.Address = firstPart;
                            }

                            // Rank is set only when the column is not DB null, so a null rank
                            // leaves it at 0. No key 0 exists in either kind map.
                            object rank = reader[StringTable.CachedString708()];
                            if (!DBCommandsHelper.IsDbNull(rank))
                            {
                                candidate.Rank = Convert.ToInt32(rank);
                            }
                            result.Add(candidate);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.CachedString709(), procedureId), ex);
            }
        }


        /// <summary>
        /// IsMatch uses this same method on the participant's name, so both sides of that
        /// comparison are formatted alike. Trim removes any leading and trailing whitespace from
        /// the result.
        /// </summary>
        private string FormatFullName(string first, string second, string third)
        {
            return string.Format(StringTable.CachedString710(), first, second, third).Trim();
        }

        /// <summary>
        /// A failed deserialization is logged and leaves Detail null, and the remaining records are
        /// still processed.
        /// </summary>
        private void LoadDetails(IEnumerable<ProcedureRecord> records)
        {
            foreach (var record in records)
            {
                try
                {
                    // The same cached record object can appear several times in the sequence. This
                    // check stops it from being deserialized again.
                    if (record.Detail != null)
                        continue;
                    record.Detail = XmlDeserializer.DeserializeDocument(record.Title);
                }
                catch (Exception ex)
                {
                    Log.ErrorFormat(StringTable.CachedString711(), record.Id, ex.Message);
                }
            }
        }


        /// <summary>
        /// Returns the records, keyed by Id, that have at least one claim agreeing with the
        /// candidate. Each record is added at most once, however many of its claims match.
        /// </summary>
        private Dictionary<int, ProcedureRecord> MatchRecords(ProcedureCandidate candidate, bool isRegistered, IEnumerable<ProcedureRecord> records)
        {
            var kinds = this.GetKindMap(isRegistered);
            var result = new Dictionary<int, ProcedureRecord>();
            foreach (var record in records)
            {
                if (record.Detail == null || result.ContainsKey(record.Id))
                    continue;
                foreach (Claim2 claim in record.Detail.MessageInfo.A().A)
                {
                    ItemKind kind = ItemKind.First;
                    // TryGetValue sets kind to the enum's default value when Rank has no entry in
                    // the map, which replaces the initial ItemKind.First.
                    kinds.TryGetValue(candidate.Rank, out kind);
                    if (claim.Queue == null || kind != claim.Queue.A)
                        continue;
                    if (!candidate.DueDate.HasValue)
                        continue;
                    if (!claim.DateRegistered.HasValue)
                        continue;
                    // Only the date part of the claim's registration is used, while DueDate is
                    // compared with its time included. A claim registered at 10:30 on a day
                    // matches a DueDate at midnight of that day, but not a DueDate whose time is
                    // 09:00.
                    if (claim.DateRegistered.Value.Date != candidate.DueDate.Value)
                        continue;
                    var creditor = claim.Creditor;
                    if (this.IsMatch(creditor, candidate) && !result.ContainsKey(record.Id))
                    {
                        result.Add(record.Id, record);
                    }
                }
            }
            return result;
        }


        /// <summary>
        /// Checks the fields in order and returns true on the first equality. Comparisons use
        /// string ==, which is ordinal and case-sensitive. Empty or null participant fields are
        /// skipped, so two empty values never count as a match.
        /// </summary>
        private bool IsMatch(Participant participant, ProcedureCandidate candidate)
        {
            if (!string.IsNullOrEmpty(participant.Phone) && participant.Phone == candidate.LastName)
            {
                return true;
            }
            if (!string.IsNullOrEmpty(participant.Address) && participant.Address == candidate.FirstName)
            {
                return true;
            }
            if (!string.IsNullOrEmpty(participant.Email) && participant.Email == candidate.FirstName)
            {
                return true;
            }
            // The name is compared only for candidates with a composite name. The participant's
            // parts are passed as first, middle and last name to build the same format.
            if (participant.Name != null && candidate.HasCompositeName)
            {
                var name = participant.Name;
                if (this.FormatFullName(name.FirstName, name.MiddleName, name.LastName) == candidate.Address)
                {
                    return true;
                }
            }
            return false;
        }


        /// <summary>
        /// Writes Status, ClosedDate, ParentId and the debtor id as four parameters. The nullable
        /// values go through DbValue before binding.
        /// </summary>
        private void UpdateDebtorRecord(DebtorRecord debtor)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.CachedString712());
            query.AppendLine(StringTable.CachedString713());
            query.AppendLine(StringTable.CachedString714());
            var command = this.connection.CreateCommand();
            command.CommandText = query.ToString();
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText641(), DbType.Int32, debtor.Status);
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText642(), DbType.DateTime, DBCommandsHelper.DbValue(debtor.ClosedDate));
            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText643(), DbType.Guid, DBCommandsHelper.DbValue(debtor.ParentId));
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
                // Logs the attempted values at Debug level and then rethrows, wrapped with the
                // debtor id, so the caller's per-procedure catch reports the failure.
                Log.DebugFormat(StringTable.CachedString715(), debtor.DebtorId, debtor.Status, debtor.ClosedDate, debtor.ParentId, ex.Message);
                throw new ApplicationException(string.Format(StringTable.CachedString716(), debtor.DebtorId), ex);
            }
        }

        /// <summary>
        /// A thin wrapper so that each column read in this class passes its fallback value to
        /// ReadOrDefault.
        /// </summary>
        private T Read<T>(IDataReader reader, string column, T defaultValue = default(T))
        {
            return DBCommandsHelper.ReadOrDefault<T>(reader, column, defaultValue);
        }

        #endregion

        #region Элементы

        /// <summary>
        /// Pairs the debtor and the record from one result row. Both objects may be shared with
        /// other rows through the LoadRecords caches.
        /// </summary>
        private class JoinedRecord
        {
            public ProcedureRecord Procedure { get; set; }

            public DebtorRecord Debtor { get; set; }
        }

        /// <summary>
        /// Title holds the XML text that LoadDetails deserializes into Detail. Note is parsed as
        /// the status that ProcessProcedure writes.
        /// </summary>
        private class ProcedureRecord
        {
            public int Id { get; set; }

            public DateTime ProcedureDate { get; set; }

            public string Title { get; set; }

            public string Note { get; set; }

            public Guid? OwnerId { get; set; }

            public DecreeDocument Detail { get; set; }
        }

        /// <summary>
        /// ReferenceId is matched against a candidate's CaseId. Status, ClosedDate and ParentId are
        /// the fields UpdateDebtorRecord writes back.
        /// </summary>
        private class DebtorRecord
        {
            public Guid DebtorId { get; set; }

            public Guid ReferenceId { get; set; }

            public Guid? ParentId { get; set; }

            public DateTime? StartDate { get; set; }

            public DateTime? EndDate { get; set; }

            public int Status { get; set; }

            public DateTime? ClosedDate { get; set; }

            public Guid ProcedureKey { get; set; }
        }

        /// <summary>
        /// One candidate row. Rank selects the expected queue kind, DueDate must equal a claim's
        /// registration date, and the name and address fields are what IsMatch compares.
        /// </summary>
        private class ProcedureCandidate
        {
            public Guid CaseId { get; set; }

            public Guid DebtorGroupId { get; set; }

            public Guid ManProcId { get; set; }

            public decimal Amount { get; set; }

            public DateTime? DueDate { get; set; }

            public string LastName { get; set; }

            public string FirstName { get; set; }

            public string Address { get; set; }

            public bool HasCompositeName { get; set; }

            public DateTime? BirthDate { get; set; }

            public int Rank { get; set; }
        }
        #endregion
    }
}
