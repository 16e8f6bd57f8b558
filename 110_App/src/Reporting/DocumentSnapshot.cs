/*
 * Loads registry rows for one document header as of a given date into a CreditorRegistryDataSet,
 * then turns them into postings, line summaries, item summaries and totals. The constructor calls
 * Load at once. Load fills data and then gathers externalEntries, which are rows referenced from
 * data.a but absent from it, and every Build method reads both. Root entries, open entries and
 * linked lines are built on first use and cached in fields, so later calls reuse that first
 * result. Rows whose Column45 is null are handled one by one, while rows with it set are grouped
 * by SupplierId. When filterId is not empty, IsVisible decides per row whether it passes the
 * filter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.SqlClient;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace Reporting
{
    /// <summary>
    /// Each instance is tied to one header and date. BuildPostings writes Name2, Rank and Sequence
    /// onto data.B records, and BuildItemSummaries writes Title onto data.a rows, so these methods
    /// change the loaded rows as well as reading them.
    /// </summary>
    [ComVisible(true)]
    public class DocumentSnapshot
    {
        private Guid procedureId;
        private CreditorRegistryDataSet data;
        private DateTime asOfDate;
        /// <summary>
        /// Filled only by LoadExternalEntries; each row comes from its own separate fill rather
        /// than from data.
        /// </summary>
        private List<CreditorRegistryDataSet.CreditorRegistryRow> externalEntries;
        /// <summary>
        /// Guid.Empty turns filtering off, and IsVisible then returns true for every row.
        /// </summary>
        private Guid filterId;
        private RecordTable.DocumentHeader header;
        /// <summary>
        /// The three cache fields stay null until their accessor first runs; after that they are
        /// never rebuilt.
        /// </summary>
        private List<CreditorRegistryDataSet.CreditorRegistryRow> rootEntries;
        private List<CreditorRegistryDataSet.CreditorRegistryRow> openEntries;
        private List<CreditorRegistryDataSet.CreditorRow> linkedLines;

        public CreditorRegistryDataSet Data()
        {
            return data;
        }

        public DateTime AsOfDate()
        {
            return asOfDate;
        }

        public RecordTable.DocumentHeader Header()
        {
            return header;
        }

        public Guid HeaderId()
        {
            return Header().A;
        }

        /// <summary>
        /// Not cached: CountRootLines rescans the linked lines on every call.
        /// </summary>
        private int RootLineCount()
        {
            return CountRootLines();
        }

        private int RootEntryCount()
        {
            return RootEntries().Count();
        }

        private List<CreditorRegistryDataSet.CreditorRegistryRow> RootEntries()
        {
            if (rootEntries == null)
            {
                rootEntries = CollectRootEntries();
            }
            return rootEntries;
        }

        private List<CreditorRegistryDataSet.CreditorRegistryRow> OpenEntries()
        {
            if (openEntries == null)
            {
                // An entry is open when it has no Ordinal or was created after asOfDate. This is
                // the exact complement of the posted test in AddEntry and CountPostedEntries. For
                // example, with asOfDate 31 Dec, an entry created on 5 Jan is open, and one with
                // Ordinal set and created on 31 Dec is posted.
                openEntries = RootEntries().Where(entry => entry.IsOrdinalNull() || DateTime.Compare(entry.Created, asOfDate) > 0).ToList();
            }
            return openEntries;
        }

        private List<CreditorRegistryDataSet.CreditorRow> LinkedLines()
        {
            if (linkedLines == null)
            {
                linkedLines = CollectLinkedLines();
            }
            return linkedLines;
        }

        private bool HasFilter()
        {
            return filterId != System.Guid.Empty;
        }

        /// <summary>
        /// Construction queries the database through Load, optionally inside the given transaction,
        /// so the object is usable as soon as the constructor returns.
        /// </summary>
        public DocumentSnapshot(RecordTable.DocumentHeader header, DateTime asOfDate, Guid filterId, Guid procedureId, IDbTransaction transaction = null)
        {
            externalEntries = null;
            rootEntries = null;
            openEntries = null;
            this.header = header;
            data = new CreditorRegistryDataSet();
            this.asOfDate = asOfDate;
            this.filterId = filterId;
            this.procedureId = procedureId;
            Load(transaction);
        }

        private void Load(IDbTransaction transaction = null)
        {
            // Order matters: the date-based load and the amount load fill data.a before the loop
            // reads it, and LoadExternalEntries runs last because it tests candidates against the
            // rows already in data.a.
            DataSetLoader2.LoadAtDate(HeaderId(), asOfDate, data, transaction);
            AmountQueries.A(HeaderId(), asOfDate, data, transaction);
            foreach (var entry in data.a)
            {
                // Rows with Column45 null are filled by ProfileId, all others by SupplierId.
                if (entry.IsColumn45Null())
                {
                    LedgerRepository.FillByGuidAndDateSecondary(entry.ProfileId, asOfDate, data, transaction);
                }
                else
                {
                    LedgerRepository.FillByGuidAndDateAlt(entry.SupplierId, asOfDate, data, transaction);
                }
            }
            LoadExternalEntries(transaction);
        }

        /// <summary>
        /// Keeps each row of data.A whose A equals the CreditorId of at least one data.a row. Every
        /// line rescans all of data.a.
        /// </summary>
        private List<CreditorRegistryDataSet.CreditorRow> CollectLinkedLines()
        {
            var lines = new List<CreditorRegistryDataSet.CreditorRow>();
            foreach (var line in data.A)
            {
                if (data.a.Where(entry => entry.CreditorId == line.A).Count() > 0)
                {
                    lines.Add(line);
                }
            }
            return lines.ToList();
        }

        private int CountRootLines()
        {
            int count = 0;
            foreach (var line in LinkedLines())
            {
                // A line counts as a root when its SessionId equals its own A, or when no other
                // linked line has an A equal to its ParentId. A line whose parent lies outside the
                // linked set therefore counts.
                if (line.SessionId == line.A || LinkedLines().Where(other => other.A == line.ParentId).Count() == 0)
                {
                    count++;
                }
            }
            return count;
        }
        /// <summary>
        /// For Column45-null rows, an entry is a root when ProfileId equals its own Identifier, or
        /// when no data.a row has the AgentId as Identifier. With Column38 null, agentId stays
        /// Guid.Empty, so such a row is a root unless some row's Identifier is empty. For the other
        /// rows, only the first unverified row per SupplierId is kept, and verified rows never
        /// become roots.
        /// </summary>
        private List<CreditorRegistryDataSet.CreditorRegistryRow> CollectRootEntries()
        {
            var entries = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            var suppliers = new List<Guid>();
            foreach (var entry in data.a)
            {
                if (entry.IsColumn45Null())
                {
                    var agentId = Guid.Empty;
                    if (!entry.IsColumn38Null())
                    {
                        agentId = entry.AgentId;
                    }
                    if (entry.ProfileId == entry.Identifier || data.a.Where(other => other.Identifier == agentId).Count() == 0)
                    {
                        entries.Add(entry);
                    }
                }
                else if (!suppliers.Contains(entry.SupplierId) && !entry.IsVerified)
                {
                    entries.Add(entry);
                    suppliers.Add(entry.SupplierId);
                }
            }
            return entries;
        }

        /// <summary>
        /// Collects rows that data.a points at but does not contain. For Column45-null rows, the
        /// target is the ProfileId when it differs from the row's own Identifier. For verified
        /// supplier rows, the target is the row itself, taken once per SupplierId and only when no
        /// other Column45-set row in data.a shares that SupplierId. The FirstOrDefault checks stop
        /// the same ProfileId from being loaded twice.
        /// </summary>
        private void LoadExternalEntries(IDbTransaction transaction = null)
        {
            externalEntries = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            var suppliers = new List<Guid>();
            foreach (var entry in data.a)
            {
                if (entry.IsColumn45Null())
                {
                    if (entry.ProfileId != entry.Identifier && externalEntries.FirstOrDefault(other => other.Identifier == entry.ProfileId) == null && data.a.Where(other => other.Identifier == entry.ProfileId).Count() == 0)
                    {
                        var loaded = new CreditorRegistryDataSet();
                        AmountQueries.FillLogged(entry.ProfileId, loaded, transaction, null);
                        // Only the first row of each separate fill is kept.
                        externalEntries.Add(loaded.a[0]);
                    }
                }
                else if (entry.IsVerified && !suppliers.Contains(entry.SupplierId) && externalEntries.FirstOrDefault(other => other.Identifier == entry.ProfileId) == null && data.a.Where(other => other.Identifier != entry.Identifier && !other.IsColumn45Null() && other.SupplierId == entry.SupplierId).Count() == 0)
                {
                    var loadedItem = new CreditorRegistryDataSet();
                    AmountQueries.FillLogged(entry.Identifier, loadedItem, transaction, null);
                    externalEntries.Add(loadedItem.a[0]);
                    suppliers.Add(entry.SupplierId);
                }
            }
        }

        /// <summary>
        /// Builds one posting per data.B record, or per RegistryId for records with Id set. It then
        /// adds postings for posted entries in data.a and externalEntries, fills in missing owner
        /// numbers, and sorts the result. The second LedgerEntry argument is true when
        /// FindLatestRecord returns a different record for the same AltId, meaning the record is
        /// not the latest one.
        /// </summary>
        public List<LedgerEntry> BuildPostings()
        {
            var postings = new List<LedgerEntry>();
            var handled = new List<System.Guid>();
            foreach (var record in data.B)
            {
                bool hasId = !record.IsIdNull();
                var altId = record.AltId;
                var entry = data.a.FirstOrDefault(row => row.Identifier == altId);
                if (entry == null)
                {
                    // Falls back to externalEntries, where a record with Id set also matches a
                    // supplier row whose SupplierId equals that Id.
                    entry = externalEntries.FirstOrDefault(row => row.Identifier == altId || (hasId && !row.IsColumn45Null() && row.SupplierId == record.Id));
                }
                if (hasId)
                {
                    // Only the first record seen for each RegistryId produces a posting; later
                    // records with the same RegistryId are skipped.
                    if (!handled.Contains(record.RegistryId))
                    {
                        var items = data.a.Where(row => !row.IsColumn45Null() && row.SupplierId == record.Id).OrderBy(row => row.SupplierId).ThenBy(row => row.Sequence).ToList();
                        string text = String.Empty;
                        foreach (var item in items)
                        {
                            // The separator goes only between labels: one item gives one label,
                            // and three items give label, separator, label, separator, label, in
                            // Sequence order.
                            if (!String.IsNullOrEmpty(text))
                            {
                                text += StringTable.aaT();
                            }
                            text += string.Format(StringTable.aVJ(), header.B, item.Sequence);
                        }
                        record.Name2 = text;
                        if (entry == null)
                        {
                            // Used only when neither data.a nor externalEntries held the row.
                            entry = AmountQueries.LoadFirst(record.AltId, null);
                        }
                        record.Rank = entry.Amount;
                        var latest = FindLatestRecord(record.AltId);
                        postings.Add(new LedgerEntry(record, latest != null && latest.RegistryId != record.RegistryId, IsVisible(entry)));
                        handled.Add(record.RegistryId);
                    }
                }
                else
                {
                    record.Sequence = entry.Sequence;
                    record.Rank = entry.Amount;
                    var latest = FindLatestRecord(record.AltId);
                    postings.Add(new LedgerEntry(record, latest != null && latest.RegistryId != record.RegistryId, IsVisible(entry)));
                }
            }
            foreach (var entry in data.a)
            {
                AddEntry(entry, postings);
            }
            foreach (var entry in externalEntries)
            {
                AddEntry(entry, postings);
            }
            AssignMissingNumbers(postings);
            // Sorted by OwnerId, then effective date, then UsesAltDate, with false before true.
            return postings.OrderBy(posting => posting.OwnerId).ThenBy(posting => posting.EffectiveDate()).ThenBy(posting => posting.UsesAltDate).ToList();
        }

        /// <summary>
        /// Only posted entries are added: Ordinal set and Created on or before asOfDate. Among
        /// those, only Column45-null rows or rows with Column50 set are added. If data.B holds a
        /// numbered record for the entry, that record's posting takes the entry's schedule instead
        /// of a new posting being added.
        /// </summary>
        private void AddEntry(CreditorRegistryDataSet.CreditorRegistryRow entry, List<LedgerEntry> postings)
        {
            if (!entry.IsOrdinalNull() && DateTime.Compare(entry.Created, asOfDate) <= 0)
            {
                var identifier = entry.Identifier;
                var record = FindLatestRecord(identifier);
                if (entry.IsColumn45Null() || !entry.IsColumn50Null())
                {
                    if (record != null)
                    {
                        postings.First(posting => posting.ExternalId == record.RegistryId).ApplyScheduleFrom(entry);
                    }
                    else
                    {
                        postings.Add(new LedgerEntry(entry, IsVisible(entry)));
                    }
                }
            }
        }

        /// <summary>
        /// Looks only at records with ColB set, ordered by Number descending and then CreatedDate
        /// descending. The first match is therefore the highest-numbered, newest record for that
        /// AltId, and the result is null when none matches.
        /// </summary>
        private CreditorRegistryDataSet.CreditorRow2 FindLatestRecord(Guid altId)
        {
            return data.B.Where(record => !record.IsColBNull()).OrderByDescending(record => record.Number).ThenByDescending(record => record.CreatedDate).FirstOrDefault(record => record.AltId == altId);
        }

        /// <summary>
        /// An OwnerId of -1 marks an unnumbered posting. Unnumbered postings are handled in date
        /// order, and the numbered list is rebuilt each time, so a posting numbered earlier in this
        /// loop can serve as a neighbour for the next one.
        /// </summary>
        private void AssignMissingNumbers(List<LedgerEntry> postings)
        {
            var unnumbered = postings.Where(other => other.OwnerId == -1).OrderBy(other => other.EffectiveDate()).ToList();
            foreach (var posting in unnumbered)
            {
                var cutoff = posting.EffectiveDate();
                var numbered = postings.Where(other => other.OwnerId != -1).OrderBy(other => other.OwnerId).ToList();
                // The previous neighbour is the highest-OwnerId posting dated at or before the
                // cutoff; the next neighbour is the lowest-OwnerId posting dated after it.
                // Example: numbered postings 3 on 1 Mar and 4 on 1 May. An unnumbered posting
                // dated 1 Apr gets previous 3 and next 4, and since 3 < 4 it takes 4. With nothing
                // earlier it would get 1, and with nothing later it would get 4.
                var neighbour = numbered.LastOrDefault(other => other.EffectiveDate() <= cutoff);
                if (neighbour == null)
                {
                    posting.OwnerId = 1;
                }
                else
                {
                    long previous = neighbour.OwnerId;
                    neighbour = numbered.FirstOrDefault(other => other.EffectiveDate() > cutoff);
                    if (neighbour == null)
                    {
                        posting.OwnerId = previous + 1;
                    }
                    else
                    {
                        long next = neighbour.OwnerId;
                        // Dates and numbers can disagree, for example previous 5 and next 4. The
                        // posting then reuses 5 rather than going past it.
                        if (previous >= next)
                        {
                            posting.OwnerId = previous;
                        }
                        else
                        {
                            posting.OwnerId = previous + 1;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads the procedure row, the registry and the debtor text once, then labels each linked
        /// line. A line is marked when it is its own session root, when its parent is among the
        /// linked lines, or when its label is non-empty.
        /// </summary>
        public List<FilteredRecord> BuildLineSummaries()
        {
            var summaries = new List<FilteredRecord>();
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
            var registry = AmountQueries.LoadByIdFiltered(procedureId, false, null);
            var debtorText = DebtorRepository2.A(procedure.A, true, null, false, null);
            foreach (var line in LinkedLines())
            {
                var label = DataSetLoader2.BuildLabel(line, registry, procedure.f, debtorText, line.D, line.d);
                var isMarked = line.SessionId == line.A || LinkedLines().Where(other => other.A == line.ParentId).Count() != 0 || !string.IsNullOrEmpty(label);

                summaries.Add(new FilteredRecord(line, header, isMarked, filterId, label));
            }
            return summaries.OrderBy(summary => summary.NumericId).ToList();
        }

        private DataRow[] SelectSortedEntries()
        {
            // Filter and sort expressions both come from StringTable; the returned rows are cast
            // back to registry rows by the callers.
            return data.a.Select(StringTable.ao(), StringTable.aZX());
        }

        /// <summary>
        /// Two passes feed one list. The first adds one row per Column45-null entry. The second
        /// groups Column45-set entries by SupplierId and emits one row per group.
        /// </summary>
        public List<ReportRow> BuildItemSummaries()
        {
            var rows = new List<ReportRow>();
            var sortedRows = SelectSortedEntries().Cast<CreditorRegistryDataSet.CreditorRegistryRow>();

            var groupEntries = sortedRows.Where(row => row.IsColumn45Null()).ToList();
            foreach (var entry in groupEntries)
            {
                var agentId = Guid.Empty;
                if (!entry.IsColumn38Null())
                {
                    agentId = entry.AgentId;
                }
                // Marked when ProfileId equals the entry's own Identifier, or when AgentId names a
                // row present in data.a.
                var isMarked = entry.ProfileId == entry.Identifier || data.a.Where(other => other.Identifier == agentId).Count() != 0;
                rows.Add(new ReportRow(entry, header, isMarked, IsVisible(entry)));
            }

            var sortedRowsAgain = SelectSortedEntries().Cast<CreditorRegistryDataSet.CreditorRegistryRow>();
            var itemEntries = sortedRowsAgain.Where(row => !row.IsColumn45Null());
            // Example: supplier S with items of Sequence 2 and 1 is ordered 1, 2. The emitted row
            // is the Sequence 1 item, and its Title holds label(1), separator, label(2).
            var orderedItems = itemEntries.OrderBy(row => row.SupplierId).ThenBy(row => row.Sequence).ToList();
            if (orderedItems.Count > 0)
            {
                var supplierId = orderedItems[0].SupplierId;
                var current = orderedItems[0];
                var text = string.Empty;
                foreach (var item in orderedItems)
                {
                    // A change of SupplierId closes the previous group. The group's first item
                    // carries the joined Title, and its IsVerified sets the marked flag.
                    if (item.SupplierId != supplierId)
                    {
                        current.Title = text;
                        rows.Add(new ReportRow(current, header, current.IsVerified, IsVisible(current)));
                        supplierId = item.SupplierId;
                        current = item;
                        text = string.Empty;
                    }
                    if (!string.IsNullOrEmpty(text))
                    {
                        text += StringTable.aaT();
                    }
                    text += string.Format(StringTable.aVJ(), header.B, item.Sequence);
                }
                // Emits the final group, which the loop never closes by itself.
                current.Title = text;
                rows.Add(new ReportRow(current, header, current.IsVerified, IsVisible(current)));
            }
            // The final sort by Key interleaves the two passes.
            return rows.OrderBy(row => row.Key).ToList();
        }

        /// <summary>
        /// Looks up the matching data.A line by CreditorId and loads it separately when absent.
        /// Column45-null entries pass only when line.a equals filterId. Supplier entries also pass
        /// when any row loaded by LoadRecord for their SupplierId has a ContactId equal to
        /// filterId. Each call may query the database.
        /// </summary>
        private bool IsVisible(CreditorRegistryDataSet.CreditorRegistryRow entry)
        {
            bool visible = true;
            if (HasFilter())
            {
                var line = data.A.FirstOrDefault(row => row.A == entry.CreditorId);
                if (line == null)
                {
                    CreditorRegistryDataSet loaded = new CreditorRegistryDataSet();
                    DataSetLoader2.LoadDataSetInTransaction(entry.CreditorId, loaded, null);
                    line = loaded.A[0];
                }
                if (entry.IsColumn45Null())
                {
                    visible = line.a == filterId;
                }
                else
                {
                    if (line.a == filterId)
                    {
                        visible = true;
                    }
                    else
                    {
                        visible = AmountQueries.LoadRecord(entry.SupplierId, null).a.FirstOrDefault(other => other.ContactId == filterId) != null;
                    }
                }
            }
            return visible;
        }

        private decimal SumOpenBalance()
        {
            // Both sums return 0 when there are no open entries.
            return OpenEntries().Sum(entry => entry.Balance2);
        }
        private decimal SumOpenTotal()
        {
            return OpenEntries().Sum(entry => entry.Total);
        }
        /// <summary>
        /// Counts posted rows: each Column45-null row once, and each SupplierId once. The suppliers
        /// list is shared by both loops, so a supplier already counted from data.a is not counted
        /// again from externalEntries. Example: two posted rows of supplier S and one Column45-null
        /// row in data.a, plus one S row in externalEntries, give 2.
        /// </summary>
        private int CountPostedEntries()
        {
            int count = 0;
            var suppliers = new List<Guid>();
            foreach (var entry in data.a)
            {
                if (!entry.IsOrdinalNull() && DateTime.Compare(entry.Created, AsOfDate()) <= 0)
                {
                    if (entry.IsColumn45Null())
                    {
                        count++;
                    }
                    else if (!suppliers.Contains(entry.SupplierId))
                    {
                        suppliers.Add(entry.SupplierId);
                        count++;
                    }
                }
            }
            foreach (var entry in externalEntries)
            {
                if (!entry.IsOrdinalNull() && DateTime.Compare(entry.Created, AsOfDate()) <= 0)
                {
                    if (entry.IsColumn45Null())
                    {
                        count++;
                    }
                    else if (!suppliers.Contains(entry.SupplierId))
                    {
                        suppliers.Add(entry.SupplierId);
                        count++;
                    }
                }
            }
            return count;
        }
        private int CountLinkedRecords()
        {
            var records = ReportBuilder.ExcludeLinks(data.B);
            var profileIds = ReportBuilder.ExcludeLinks(data.a).Select(entry => entry.ProfileId).Distinct();
            // Counts data.B records, after ExcludeLinks, whose AltId matches the ProfileId of some
            // data.a row that also remains after ExcludeLinks.
            return records.Where(record => profileIds.Contains(record.AltId)).Count();
        }
        public TotalsSummary BuildTotals()
        {
            // The first call builds and caches the root entries and open entries, unless earlier
            // calls already did. The line count, posted count and linked count are computed afresh
            // each time.
            var totals = new TotalsSummary();

            totals.StartYear = RootLineCount();
            totals.EndYear = RootEntryCount();
            totals.Total = SumOpenBalance();
            totals.Average = SumOpenTotal();
            totals.PageNumber = CountPostedEntries();
            totals.PageSize = CountLinkedRecords();
            return totals;
        }
    }
}
