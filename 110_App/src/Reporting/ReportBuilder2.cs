/*
 * Checks one procedure's creditor registry data for problems with numbering, ordering, dating and
 * totals, and writes each finding to a WriteLog log. LoadData reads four row sets and a list of
 * kind and level labels. Run then calls four checks in a fixed order: creditor rows, registry
 * claim rows, claim history rows and pawn rows. Each check wraps its rows in RecordRow objects so
 * that the shared Find helpers apply the same position, gap, date and reference rules to every
 * set. Each check passes the helpers' result lists to WriteSection. The fields hasErrors,
 * messages, lines, records and valueText are scratch state that every check resets and reuses.
 */
namespace Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Runtime.InteropServices;
    using App.Resources;
    using OBVEVO.Common;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// An instance is meant for a single Run. LoadData appends to the row lists and the label list
    /// without clearing them, so a second Run would see every row and label twice.
    /// </summary>
    [ComVisible(true)]
    public class ReportBuilder2
    {
        /// <summary>
        /// Receives every log line. LoadData replaces the instance made in the constructor, and
        /// GetLogFilePath reads the LogFileName of whichever instance is current at the time of the
        /// call.
        /// </summary>
        private WriteLog writer;
        private Guid procedureId;
        /// <summary>
        /// Set once from DeptorBO.IsBuilder for the procedure's debtor. It adds the kind 10 and 44
        /// labels and turns on the kind 10 predecessor and reference checks. It is also passed to
        /// StringUtils.CreditorQueueName2 when kinds 3, 10 and 50 are named.
        /// </summary>
        private bool hasDefaultDebtor;
        private CreditorRegistryDS dataSet;
        /// <summary>
        /// Scratch list shared by the checks. Some steps Clear and refill it, and others replace it
        /// with a Find helper's result, so its contents matter only until the next WriteSection
        /// call.
        /// </summary>
        private ArrayList messages;
        /// <summary>
        /// Holds deferred LINQ queries. Each query runs only when ToList is called at the
        /// WriteSection call that follows it.
        /// </summary>
        private IEnumerable<string> lines;
        /// <summary>
        /// Deferred query over the current check's rows. Every enumeration builds new RecordRow
        /// objects, so the helpers match rows by field values such as ObjectId and Position.
        /// </summary>
        private IEnumerable<RecordRow> records;
        /// <summary>
        /// Snapshot of the CreditorClaim table. The other checks use it to find a history or pawn
        /// row's claim through claim_id, and a profile's rows through root_id.
        /// </summary>
        private List<CreditorRegistryDS.CreditorClaimRow> registryRows;
        /// <summary>
        /// Snapshot of the CreditorRegistry table, read by CheckCreditorRows.
        /// </summary>
        private List<CreditorRegistryDS.CreditorRegistryRow> creditorRows;
        /// <summary>
        /// Snapshot of the CreditorClaimHistory table, read by CheckSecondaryRows and CheckTotals.
        /// </summary>
        private List<CreditorRegistryDS.CreditorClaimHistoryRow> secondaryRows;
        /// <summary>
        /// Snapshot of the CreditorClaimPawn table, read by CheckAccountRows.
        /// </summary>
        private List<CreditorRegistryDS.CreditorClaimPawnRow> accountRows;
        /// <summary>
        /// Kind and level pairs built by LoadData, in the order the output follows. Only the pairs
        /// listed here are examined by the duplicate-position, position-gap and date-order helpers.
        /// A row whose kind and level are not listed is never checked by them.
        /// </summary>
        private List<Label2> labels;
        /// <summary>
        /// Scratch text for the optional value in a message. It is reset to the StringTable.CW()
        /// text before each use and stays that way when the value is null.
        /// </summary>
        private string valueText;
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ReportBuilder2));
        /// <summary>
        /// Set by WriteSection and WriteMessage. Each check clears it at its start and reads it at
        /// its end to choose between the closing ao line and the azy message.
        /// </summary>
        private bool hasErrors;

        public string GetLogFilePath() => this.writer.LogFileName;
        
        /// <summary>
        /// Expects the procedure lookup to return at least one ManagerProcedure row, because row 0
        /// is read to get the debtor. No registry data is loaded until Run.
        /// </summary>
        public ReportBuilder2(Guid procedureId)
        {
            // The lists start empty and are filled only by LoadData.
            this.writer = new WriteLog();
            this.procedureId = Guid.Empty;
            this.hasDefaultDebtor = false;
            this.messages = new ArrayList();
            this.registryRows = new List<CreditorRegistryDS.CreditorClaimRow>();
            this.creditorRows = new List<CreditorRegistryDS.CreditorRegistryRow>();
            this.secondaryRows = new List<CreditorRegistryDS.CreditorClaimHistoryRow>();
            this.accountRows = new List<CreditorRegistryDS.CreditorClaimPawnRow>();
            this.labels = new List<Label2>();
            
            // procedureId is set before the debtor lookup, and every data call in LoadData and
            // CheckSecondaryRows uses it.
            this.procedureId = procedureId;
            this.hasDefaultDebtor = DeptorBO.IsBuilder(ManagerProcedureBO.GetByManProcId(procedureId).ManagerProcedure[0].deptor_id, null);
        }
        
        /// <summary>
        /// LoadData must run first because every check reads the lists and labels it fills. Each
        /// check writes its own header line. It ends with the ao line when something was reported,
        /// or with the azy message when nothing was.
        /// </summary>
        public void Run()
        {
            this.LoadData();
            this.CheckCreditorRows();
            this.CheckRegistryRows();
            this.CheckSecondaryRows();
            this.CheckAccountRows();
        }
        
        /// <summary>
        /// Fills dataSet through the business-object calls, then copies each table into its list in
        /// table order, then builds the labels.
        /// </summary>
        private void LoadData()
        {
            this.writer = new WriteLog();
            this.dataSet = new CreditorRegistryDS();
            
            CreditorRegistryBO.GetList2(this.procedureId, this.dataSet, 0, 0, false, RegistryFilter.All, null, false, null, true);
            CreditorClaimBO.GetAllRegistryClaims(this.procedureId, this.dataSet);
            // Claim rows get their display queue name here, in the nominative case, from their own
            // _queue and _part and the debtor flag.
            foreach (var claim in this.dataSet.CreditorClaim)
                claim._queueString = StringUtils.CreditorQueueName2(claim._queue, claim._part, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative);
            CreditorClaimHistoryBO.GetList(this.procedureId, this.dataSet, null);
            CreditorClaimPawnBO.GetList(this.procedureId, this.dataSet);
            
            // The four loops append rows to the lists. After this call each list holds every row
            // of its table in addition to anything it already held.
            using (var enumerator = this.dataSet.CreditorRegistry.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.creditorRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.CreditorClaim.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.registryRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.CreditorClaimHistory.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.secondaryRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.CreditorClaimPawn.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.accountRows.Add(current);
                }
            }
            
            // Kinds 1, 2 and 41 to 44 are named with the flag set to false, while kinds 3, 10 and
            // 50 are named with hasDefaultDebtor. The same level can therefore be named
            // differently from one kind to another.
            this.labels.Add(new Label2(1, 1, StringUtils.CreditorQueueName2(1, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(2, 1, StringUtils.CreditorQueueName2(2, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            // Kind 10 and kind 44 labels exist only when the debtor flag is set. Without the flag,
            // rows of those kinds are left out of every per-label check and every per-kind scan.
            if (this.hasDefaultDebtor)
            {
                this.labels.Add(new Label2(10, 1, StringUtils.CreditorQueueName2(10, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 2, StringUtils.CreditorQueueName2(10, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 3, StringUtils.CreditorQueueName2(10, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 4, StringUtils.CreditorQueueName2(10, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            }
            this.labels.Add(new Label2(3, 1, StringUtils.CreditorQueueName2(3, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 2, StringUtils.CreditorQueueName2(3, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 3, StringUtils.CreditorQueueName2(3, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 4, StringUtils.CreditorQueueName2(3, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(41, 1, StringUtils.CreditorQueueName2(41, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(42, 1, StringUtils.CreditorQueueName2(42, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 1, StringUtils.CreditorQueueName2(43, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 2, StringUtils.CreditorQueueName2(43, 2, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 3, StringUtils.CreditorQueueName2(43, 3, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 4, StringUtils.CreditorQueueName2(43, 4, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            if (this.hasDefaultDebtor)
            {
                this.labels.Add(new Label2(44, 1, StringUtils.CreditorQueueName2(44, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 2, StringUtils.CreditorQueueName2(44, 2, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 3, StringUtils.CreditorQueueName2(44, 3, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 4, StringUtils.CreditorQueueName2(44, 4, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            }
            // kind is a byte holding 50. It is passed to Label2 and to CreditorQueueName2 the same
            // way as the literal kinds above.
            byte kind = 50;
            this.labels.Add(new Label2(kind, 1, StringUtils.CreditorQueueName2(kind, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 2, StringUtils.CreditorQueueName2(kind, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 3, StringUtils.CreditorQueueName2(kind, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 4, StringUtils.CreditorQueueName2(kind, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
        }
        
        /// <summary>
        /// Runs the checks on CreditorRegistry rows, where a head row is one whose root_id equals
        /// registry_id. Findings are written under the azr header, one section per type of finding.
        /// </summary>
        private void CheckCreditorRows()
        {
            this.hasErrors = false;
            // Deferred, so each helper below re-reads creditorRows through this query.
            this.records = from row in this.creditorRows
                           select new RecordRow((DataRow)row);
            
            this.writer.WriteLogText(StringTable.azr());
            this.messages.Clear();
            
            // Head rows (root_id equals registry_id) lacking number_line are reported only while some active
            // registry row still points at them.
            using (var enumerator = (
                from row in this.creditorRows
                where row.root_id == row.registry_id && row.Isnumber_lineNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.include && r.registry_id == current.registry_id).Count() > 0)
                    {
                        // The date shown is date_in when it is set, otherwise the CW text.
                        this.valueText = StringTable.CW();
                        if (!current.Isdate_inNull())
                            this.valueText = current.date_in.ToShortDateString();
                        this.messages.Add(
                            string.Format(
                                StringTable.azS(),
                                current._queueString,
                                current._name,
                                this.valueText
                            )
                        );
                    }
                }
            }
            
            this.WriteSection(StringTable.azs(), this.messages);
            // Both checks split the rows into the same three kind groups: 1, 2, 3 and 10; 41 to
            // 44; and 50. Numbers are compared only within a group.
            this.CheckNumberConsistency(this.creditorRows);
            this.CheckDuplicateNumbers(this.creditorRows);
            
            this.messages.Clear();
            // Gap check over every numbered creditor row, heads and non-heads alike, across all
            // kinds. A number repeated by rows of one session does not create a gap. Example:
            // numbers 1, 2 and 5 give one BAU range for 3 to 4, written as one message that also
            // sets hasErrors.
            var numbers = this.creditorRows.Where(row => !row.Iscreditor_noNull())
                .OrderBy(row => row.creditor_no)
                .Select(row => row.creditor_no);
            var gaps = this.FindGaps(numbers);
            if (gaps.Count > 0)
            {
                // The cast to string[] works because FindGaps adds only strings. Aggregate needs
                // at least one element, which the Count test guarantees.
                var array = (string[])gaps.ToArray(typeof(string));
                var joined = array.Aggregate((x, y) => x + StringTable.LocalText487() + y);
                this.WriteMessage(string.Format(StringTable.azT(), joined));
            }
            
            // Self-join: each row carrying save_changed_date is compared with its session's head row, and
            // each differing number is a line. A session with several such rows yields several
            // lines.
            this.lines = from first in this.creditorRows
                         from second in this.creditorRows
                         where first.root_id == second.root_id &&
                             !first.Issave_changed_dateNull() &&
                             second.root_id == second.registry_id &&
                             !second.Iscreditor_noNull() &&
                             !first.Iscreditor_noNull() &&
                             first.creditor_no != second.creditor_no
                         select string.Format(StringTable.dEv(), first._queueString, first._name, first.creditor_no, second.creditor_no);
            this.WriteSection(StringTable.azt(), this.lines.ToList());
            
            // The positional checks below all use this.records with the ao caption.
            this.messages = this.FindDuplicatePositions(this.records, StringTable.ao());
            this.WriteSection(StringTable.azU(), this.messages);
            this.messages = this.FindEarlierLinkedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azu(), this.messages);
            this.lines = this.FindDateOrderViolations(this.records);
            this.WriteSection(StringTable.azV(), this.lines.ToList());
            // Passing false keeps special pairs out of the creditor gap check; the other three row
            // sets pass true.
            this.messages = this.FindPositionGaps(this.records, false);
            this.WriteSection(StringTable.azv(), this.messages);
            this.lines = this.FindOrderConflicts(this.records, StringTable.ao());
            this.WriteSection(StringTable.azW(), this.lines.ToList());
            this.lines = this.FindReferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azw(), this.lines.ToList());
            this.lines = this.FindUnreferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azX(), this.lines.ToList());
            this.messages.Clear();
            
            // Dated rows lacking is_moved are flagged when their session has active registry rows
            // but none starting on exactly that date.
            using (var enumerator = (
                from row in this.creditorRows
                where !row.Isdate_inNull() && row.Isis_movedNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // The date match in the second Any is exact to the tick. A registry row whose
                    // date_in carries a time of day does not match a creditor date with no time
                    // part, and the creditor row is reported.
                    if (this.registryRows.Any(r => r.registry_id == current.root_id && r.include) &&
                        !this.registryRows.Any(r => r.include &&
                            !r.Isdate_inNull() &&
                            r.registry_id == current.root_id &&
                            DateTime.Compare(r.date_in, current.date_in) == 0))
                        this.messages.Add(string.Format(StringTable.azx(), current._queueString, current._name));
                }
            }
            this.WriteSection(StringTable.azY(), this.messages);
            
            // WriteMessage also sets hasErrors. The azy line is written only when no section above
            // reported anything.
            if (this.hasErrors)
            {
                this.writer.WriteLogText(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Merges the findings of the three groups. Distinct on the boxed strings drops identical
        /// lines, such as two heads of one contact that share a name and a number.
        /// </summary>
        private void CheckDuplicateNumbers(IList<CreditorRegistryDS.CreditorRegistryRow> rows)
        {
            var list = new ArrayList();
            var collection = new ArrayList();
            int[] array = { 1, 2, 3, 10 };
            int[] array2 = { 41, 42, 43, 44 };
            int[] array3 = { 50 };
            
            collection = this.FindDuplicateNumbers(rows, array);
            list.AddRange(collection);
            collection = this.FindDuplicateNumbers(rows, array2);
            list.AddRange(collection);
            collection = this.FindDuplicateNumbers(rows, array3);
            list.AddRange(collection);
            this.WriteSection(StringTable.azZ(), list.ToArray().Distinct().ToList());
        }
        
        /// <summary>
        /// Only head rows are reported, but any row of the group, head or not, can supply the
        /// clash. Example: head A of contact X and a row of contact Y are both numbered 5, so A is
        /// reported. If the number-5 row belonged to contact X instead, nothing is reported. Lines
        /// follow ascending number.
        /// </summary>
        private ArrayList FindDuplicateNumbers(IList<CreditorRegistryDS.CreditorRegistryRow> rows, IEnumerable<int> kinds)
        {
            var arrayList = new ArrayList();
            // ToList fixes the filtered group, so the Any scan inside the loop does not run the
            // kind filter again for each head.
            var list = (
                from row in rows
                where kinds.Contains((int)row.queue)
                select row).ToList();
                
            using (var enumerator = (
                from row in list
                where row.root_id == row.registry_id && !row.Iscreditor_noNull()
                select row).OrderBy(row => row.creditor_no).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // A duplicate is the same number on a row of another contact_id group. Rows sharing
                    // contact_id may repeat a number.
                    if (list.Any(row => !row.Iscreditor_noNull() && row.creditor_no == current.creditor_no && row.contact_id != current.contact_id))
                        arrayList.Add(string.Format(StringTable.azz(), current._queueString, current._name, current.creditor_no));
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Uses the same three groups as CheckDuplicateNumbers. Within a group, a contact's rows of
        /// different kinds must all carry one number.
        /// </summary>
        private void CheckNumberConsistency(IList<CreditorRegistryDS.CreditorRegistryRow> rows)
        {
            var list = new ArrayList();
            var collection = new ArrayList();
            int[] array = { 1, 2, 3, 10 };
            int[] array2 = { 41, 42, 43, 44 };
            int[] array3 = { 50 };
            
            collection = this.FindInconsistentNumbers(rows, array);
            list.AddRange(collection);
            collection = this.FindInconsistentNumbers(rows, array2);
            list.AddRange(collection);
            collection = this.FindInconsistentNumbers(rows, array3);
            list.AddRange(collection);
            this.WriteSection(StringTable.BAA(), list.ToArray().Distinct().ToList());
        }
        
        /// <summary>
        /// Reports each contact_id group whose numbered rows carry more than one distinct number. The
        /// group is named after its lowest-numbered row.
        /// </summary>
        private ArrayList FindInconsistentNumbers(IList<CreditorRegistryDS.CreditorRegistryRow> rows, IEnumerable<int> kinds)
        {
            var arrayList = new ArrayList();
            var enumerable = 
                from row in rows
                where kinds.Contains((int)row.queue)
                select row;
            
            // Each distinct contact_id is handled once. A contact with no numbered rows gives an
            // empty set and no line.
            using (var enumerator = enumerable.Select(row => row.contact_id)
                .Distinct()
                .GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var ordered = (
                        from row in enumerable
                        where row.contact_id == current && !row.Iscreditor_noNull()
                        select row).OrderBy(row => row.creditor_no);
                                        
                    // Numbers are ordered numerically and then compared as text. Example: rows
                    // numbered 7, 12 and 7 give the distinct list 7, 12, which produces one line
                    // joining the two values with the LocalText487 text.
                    var source = ordered.Select(row => row.creditor_no.ToString()).Distinct();
                    if (source.Count() > 1)
                    {
                        var str = source.Aggregate((x, y) => x + StringTable.LocalText487() + y);
                        // ElementAtOrDefault(0) is the lowest-numbered row. It exists because the
                        // count is above one.
                        arrayList.Add(string.Format(StringTable.BAa(), 
                            ordered.ElementAtOrDefault(0)._queueString, 
                            ordered.ElementAtOrDefault(0)._name, 
                            str));
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Runs the checks on CreditorClaim rows, whose head rows have root_id equal to claim_id,
        /// under the BAB header. Besides the shared positional checks, it checks amounts,
        /// exclusions and include flags. It ends with the per-kind predecessor and
        /// inactive-reference checks.
        /// </summary>
        private void CheckRegistryRows()
        {
            this.hasErrors = false;
            this.records = from row in this.registryRows
                           select new RecordRow((DataRow)row);
            
            this.writer.WriteLogText(StringTable.BAB());
            // Lists each active row that has no claim_no, one line per row.
            this.lines = from row in this.registryRows
                         where row.include && row.Isclaim_noNull()
                         select string.Format(StringTable.dEW(), row._queueString, row._name);
                        
            this.WriteSection(StringTable.BAb(), this.lines.ToList());
            this.messages.Clear();
            
            // Makes one pass for each distinct label kind, so a kind with several level labels is
            // scanned only once.
            using (var enumerator = this.labels.Select(label => label.Kind()).Distinct().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // Only head rows that are not archived and have an amount take part.
                    var source = from row in this.registryRows
                                 where !row.Isclaim_sumNull() && row.root_id == row.claim_id && row._queue == current && !row.is_archive
                                 select row;
                                    
                    var sameKind = source.Select(row => row).ToList();
                    // Pairs match on status, amount and rank. They also need claim_group_id null on both
                    // sides, or set on both with different suppliers. Distinct removes the mirror
                    // pair's identical line.
                    this.lines = from first in sameKind
                                 from second in sameKind
                                 where first.claim_id != second.claim_id &&
                                     first._queue == second._queue &&
                                     first.claim_sum == second.claim_sum &&
                                     first.status == second.status &&
                                     (first.Isclaim_group_idNull() && second.Isclaim_group_idNull() ||
                                     !first.Isclaim_group_idNull() && !second.Isclaim_group_idNull() && first.claim_group_id != second.claim_group_id)
                                 orderby first.claim_sum
                                 select string.Format(StringTable.dEw(), first._queueString, first._name, first.claim_sum);
                                
                    // Lines from all kinds gather in messages, which is cleared just above the
                    // loop, and are written as one section.
                    this.messages.AddRange(this.lines.Distinct().ToList());
                }
            }
            
            this.WriteSection(StringTable.BAC(), this.messages);
            // Non-head rows with prev_group_id whose amount differs from their profile's head row.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.root_id == second.root_id &&
                             !first.Isprev_group_idNull() &&
                             second.root_id == second.claim_id &&
                             !first.Isclaim_sumNull() &&
                             !second.Isclaim_sumNull() &&
                             first.claim_sum != second.claim_sum
                         select string.Format(StringTable.dEv(), first._queueString, first._name, first.claim_sum, second.claim_sum);
                        
            this.WriteSection(StringTable.azt(), this.lines.ToList());
            // Registry rows are the only set checked for Sequence gaps. The check runs per kind,
            // across all levels, and names the kind at level 0.
            this.messages = this.FindSequenceGaps(this.records, true);
            this.WriteSection(StringTable.BAc(), this.messages);
            this.messages = this.FindDuplicatePositions(this.records, StringTable.ao());
            this.WriteSection(StringTable.BAD(), this.messages);
            this.messages = this.FindEarlierLinkedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azu(), this.messages);
            this.lines = this.FindDateOrderViolations(this.records);
            this.WriteSection(StringTable.azV(), this.lines.ToList());
            this.messages = this.FindPositionGaps(this.records, true);
            this.WriteSection(StringTable.azv(), this.messages);
            this.lines = this.FindOrderConflicts(this.records, StringTable.ao());
            this.WriteSection(StringTable.azW(), this.lines.ToList());
            this.lines = this.FindReferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azw(), this.lines.ToList());
            this.lines = this.FindUnreferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azX(), this.lines.ToList());
            this.messages.Clear();
            
            // Each non-head row with exclude_date set is listed, showing its claim_no or the CW
            // text.
            using (var enumerator = (
                from row in this.registryRows
                where row.root_id != row.claim_id && !row.Isexclude_dateNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.valueText = StringTable.CW();
                    if (!current.Isclaim_noNull())
                        this.valueText = current.claim_no.ToString();
                    this.messages.Add(string.Format(StringTable.BAd(), current._queueString, current._name, this.valueText));
                }
            }
            this.WriteSection(StringTable.BAE(), this.messages);
            // Lists a non-head row with prev_group_id whose include flag differs from its head's.
            // Each flag is shown as the ao text when it is true and the dEx text when it is false.
            // IIf evaluates both StringTable calls every time.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.root_id == second.root_id &&
                             !first.Isprev_group_idNull() &&
                             second.root_id == second.claim_id &&
                             first.include != second.include
                         select string.Format(StringTable.dEX(),
                             first._queueString,
                             first._name,
                             Conversions.ToString(Interaction.IIf(first.include, StringTable.ao(), StringTable.dEx())),
                             Conversions.ToString(Interaction.IIf(second.include, StringTable.ao(), StringTable.dEx())));
                        
            this.WriteSection(StringTable.BAe(), this.lines.ToList());
            // Finds rows with no next_id whose date_in is later than their head's exclude_date.
            // Nothing excludes the head from pairing with itself, so a head with no next_id can
            // match both sides. The value shown is the column named by StringTable.azP(), or CW
            // when that column is DBNull.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.root_id == second.root_id &&
                             second.root_id == second.claim_id &&
                             first.Isnext_idNull() &&
                             !first.Isdate_inNull() &&
                             !second.Isexclude_dateNull() &&
                             DateTime.Compare(first.date_in, second.exclude_date) > 0
                         select string.Format(StringTable.BAd(),
                             first._queueString,
                             first._name,
                             Conversions.ToString(Interaction.IIf(
                                 Information.IsDBNull(first[StringTable.azP()]),
                                 StringTable.CW(),
                                 first[StringTable.azP()])));
                        
            this.WriteSection(StringTable.BAF(), this.lines.ToList());
            // The kind 10 checks depend on the flag, in line with the kind 10 labels, and kind 3
            // is always checked. Each call clears messages and writes its own section.
            if (this.hasDefaultDebtor)
                this.CheckPredecessors(10);
            this.CheckPredecessors(3);
            if (this.hasDefaultDebtor)
                this.CheckInactiveReferences(10);
            this.CheckInactiveReferences(3);
            if (this.hasErrors)
            {
                this.writer.WriteLogText(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Reports special-pair rows of this kind whose claim_ref_id profile has no dated row
        /// starting on or before theirs.
        /// </summary>
        private void CheckPredecessors(int kind)
        {
            // Clearing is possible here because the previous step's lines are already written.
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.registryRows
                where !row.Isclaim_ref_idNull() && !row.Isdate_inNull() && row._queue == kind && CreditorClaimBO.IsPercentPart(row._queue, row._part)
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // The profile is every registry row whose root_id is the referenced claim, and
                    // a row dated the same day counts as a predecessor. A row is reported only
                    // when every dated row of that profile starts later, or when none of them is
                    // dated.
                    if (this.registryRows.Where(r => r.root_id == current.claim_ref_id &&
                        !r.Isdate_inNull() &&
                        !(DateTime.Compare(r.date_in, current.date_in) > 0)).Count() == 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.Isclaim_noNull())
                            this.valueText = current.claim_no.ToString();
                        this.messages.Add(string.Format(StringTable.BAf(), current._name, this.valueText));
                    }
                }
            }
            
            // kindText is ra for kind 10 or 43. Otherwise it is rA when the debtor flag is set or
            // the kind is 44, and ra in all other cases. From CheckRegistryRows, kind 10 gives ra,
            // and kind 3 gives rA with the flag set and ra without it.
            var kindText = Conversions.ToString(Interaction.IIf(
                kind == 10 || kind == 43, StringTable.ra(),
                Interaction.IIf(
                    this.hasDefaultDebtor || kind == 44, StringTable.rA(), StringTable.ra())));
                    
            // Kind 50 uses the fixed BAG title, without kindText.
            if (kind == 50)
            {
                this.WriteSection(StringTable.BAG(), this.messages);
                return;
            }
            this.WriteSection(string.Format(StringTable.BAg(), kindText), this.messages);
        }
        
        /// <summary>
        /// Reports active head special-pair rows of this kind whose claim_ref_id names an inactive
        /// claim row. Each finding writes two lines: the referenced row, then the referring row,
        /// each with its claim_sum or the CW text. A claim_ref_id that matches no row is skipped.
        /// </summary>
        private void CheckInactiveReferences(int kind)
        {
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.registryRows
                where !row.Isclaim_ref_idNull() && row.claim_id == row.root_id && row.include && row._queue == kind && CreditorClaimBO.IsPercentPart(row._queue, row._part)
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // FirstOrDefault takes the first row in table order that has that claim_id.
                    var referenced = this.registryRows.FirstOrDefault(r => r.claim_id == current.claim_ref_id);
                    if (referenced != null && !referenced.include)
                    {
                        this.valueText = StringTable.CW();
                        if (!referenced.Isclaim_sumNull())
                            this.valueText = referenced.claim_sum.ToString();
                        this.messages.Add(string.Format(StringTable.BAH(), referenced._queueString, referenced._name, this.valueText));
                        this.valueText = StringTable.CW();
                        if (!current.Isclaim_sumNull())
                            this.valueText = current.claim_sum.ToString();
                        this.messages.Add(string.Format(StringTable.BAH(), current._queueString, current._name, this.valueText));
                    }
                }
            }
            
            // Chooses the title the same way as CheckPredecessors.
            var kindText = Conversions.ToString(Interaction.IIf(
                kind == 10 || kind == 43, StringTable.ra(),
                Interaction.IIf(
                    this.hasDefaultDebtor || kind == 44, StringTable.rA(), StringTable.ra())));
                    
            if (kind == 50)
            {
                this.WriteSection(StringTable.BAh(), this.messages);
                return;
            }
            this.WriteSection(string.Format(StringTable.BAI(), kindText), this.messages);
        }

        /// <summary>
        /// Checks CreditorClaimHistory rows under the BAi header. Each RecordRow is built with the
        /// claim row found by claim_id, or with null when no claim row matches.
        /// </summary>
        private void CheckSecondaryRows()
        {
            this.hasErrors = false;
            this.records = from row in this.secondaryRows
                           select new RecordRow((DataRow)row, this.FindRegistryRow(row.claim_id));
            
            // assignment is used both by the per-label history fetch and by the
            // RegistryTotalsCalculator that CheckTotals works with.
            var assignment = new RegistryTotalsArgs(this.procedureId, null);
            var list = new List<CreditorRegistryDS.CreditorClaimHistoryRow>();
            // Fetches history rows again for each label through RegistryFacade, converting the
            // label's level with ConvertClaimPart. Only the duplicate-position and position-gap
            // checks use these rows (lots); the other checks use this.records built from the
            // loaded table.
            foreach (var current in this.labels)
                list.AddRange(RegistryFacade.GetCreditorClaimHistoryListByQueue(assignment, current.Kind(), CreditorClaimBO.ConvertClaimPart(current.Kind(), current.Level()), false, DateTime.MaxValue, false, null));
                
            var lots = list.Select(row => new RecordRow((DataRow)row, this.FindRegistryRow(row.claim_id)));
            
            this.writer.WriteLogText(StringTable.BAi());
            this.messages.Clear();
            
            // Head rows lacking number_line are reported only while an active registry row of their
            // profile exists.
            using (var enumerator = (
                from row in this.secondaryRows
                where row.root_id == row.hist_id && row.Isnumber_lineNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.include && r.root_id == current.claim_id).Count() > 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.Isdate_inNull())
                            this.valueText = current.date_in.ToShortDateString();
                        // The claim row is looked up by claim_id. When its claim_no is set, the
                        // BAJ format puts it in front of the name.
                        var registryRow = this.FindRegistryRow(current.claim_id);
                        var text = registryRow._name;
                        if (!registryRow.Isclaim_noNull())
                            text = string.Format(StringTable.BAJ(), registryRow.claim_no, text);
                        this.messages.Add(string.Format(StringTable.BAj(), registryRow._queueString, text, this.valueText));
                    }
                }
            }
            this.WriteSection(StringTable.BAK(), this.messages);
            this.messages = this.FindDuplicatePositions(lots, StringTable.BAk());
            this.WriteSection(StringTable.BAL(), this.messages);
            this.messages = this.FindEarlierLinkedRecords(this.records, StringTable.BAk());
            this.WriteSection(StringTable.azu(), this.messages);
            this.lines = this.FindDateOrderViolations(this.records);
            this.WriteSection(StringTable.azV(), this.lines.ToList());
            this.messages = this.FindPositionGaps(lots, true);
            this.WriteSection(StringTable.azv(), this.messages);
            this.lines = this.FindOrderConflicts(this.records, StringTable.BAk());
            this.WriteSection(StringTable.azW(), this.lines.ToList());
            this.lines = this.FindReferencedRecords(this.records, StringTable.BAk());
            this.WriteSection(StringTable.azw(), this.lines.ToList());
            this.lines = this.FindUnreferencedRecords(this.records, StringTable.BAk());
            this.WriteSection(StringTable.azX(), this.lines.ToList());
            this.messages.Clear();
            
            // A dated history row of an active claim is reported when no registry row of the
            // claim's profile is dated on or before it. A history row dated the same day as the
            // profile's earliest row passes.
            using (var enumerator = (
                from row in this.secondaryRows
                where !row.Isdate_inNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.claim_id);
                    if (registryRow.include && 
                        this.registryRows.Where(r => r.root_id == current.claim_id &&
                            !(DateTime.Compare(r.date_in, current.date_in) > 0)).Count() == 0)
                    {
                        this.messages.Add(this.DescribeSecondaryRow(current, registryRow));
                    }
                }
            }
            this.WriteSection(StringTable.BAl(), this.messages);
            // CheckTotals returns a new list, which replaces messages.
            this.messages = this.CheckTotals(new RegistryTotalsCalculator(assignment));
            this.WriteSection(StringTable.BAM(), this.messages);
            this.messages.Clear();
            
            // Lists rows whose date_in is earlier than date_paid, but only for claims whose
            // profile still has an active registry row.
            using (var enumerator = (
                from row in this.secondaryRows
                where DateTime.Compare(row.date_in, row.date_paid) < 0
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.claim_id);
                    if (this.registryRows.Where(r => r.include && r.root_id == current.claim_id).Count() > 0)
                        this.messages.Add(this.DescribeSecondaryRow(current, registryRow));
                }
            }
            this.WriteSection(StringTable.BAm(), this.messages);
            
            if (this.hasErrors)
            {
                this.writer.WriteLogText(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Number is shown only when number_line is set. The amount prefixes the code only when the
        /// category is set.
        /// </summary>
        private string DescribeSecondaryRow(CreditorRegistryDS.CreditorClaimHistoryRow row, CreditorRegistryDS.CreditorClaimRow registryRow)
        {
            // Writes into the shared valueText field, overwriting any value an enclosing loop left
            // there.
            this.valueText = StringTable.CW();
            
            if (!row.Isnumber_lineNull())
                this.valueText = row.number_line.ToString();
                
            var text = registryRow._name;
            if (!registryRow.Isclaim_sumNull())
                text = string.Format(StringTable.BAJ(), registryRow.claim_sum, text);
                
            return string.Format(StringTable.BAN(), registryRow._queueString, text, this.valueText);
        }
        
        /// <summary>
        /// Checks CreditorClaimPawn rows the same way as history rows, with pawn_id marking head
        /// rows and BAP as the caption. Unlike CheckSecondaryRows, it runs every positional check
        /// on this.records and has no totals step.
        /// </summary>
        private void CheckAccountRows()
        {
            this.hasErrors = false;
            this.records = from row in this.accountRows
                           select new RecordRow((DataRow)row, this.FindRegistryRow(row.claim_id));
            
            this.writer.WriteLogText(StringTable.BAn());
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.accountRows
                where row.root_id == row.pawn_id && row.Isnumber_lineNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.include && r.root_id == current.claim_id).Count() > 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.Isdate_inNull())
                            this.valueText = current.date_in.ToShortDateString();
                        var registryRow = this.FindRegistryRow(current.claim_id);
                        var text = registryRow._name;
                        if (!registryRow.Isclaim_noNull())
                            text = string.Format(StringTable.BAJ(), registryRow.claim_no, text);
                        this.messages.Add(string.Format(StringTable.BAO(), registryRow._queueString, text, this.valueText));
                    }
                }
            }
            this.WriteSection(StringTable.BAo(), this.messages);
            this.messages = this.FindDuplicatePositions(this.records, StringTable.BAP());
            this.WriteSection(StringTable.BAp(), this.messages);
            this.messages = this.FindEarlierLinkedRecords(this.records, StringTable.BAP());
            this.WriteSection(StringTable.azu(), this.messages);
            this.lines = this.FindDateOrderViolations(this.records);
            this.WriteSection(StringTable.azV(), this.lines.ToList());
            this.messages = this.FindPositionGaps(this.records, true);
            this.WriteSection(StringTable.azv(), this.messages);
            this.lines = this.FindOrderConflicts(this.records, StringTable.BAP());
            this.WriteSection(StringTable.azW(), this.lines.ToList());
            this.lines = this.FindReferencedRecords(this.records, StringTable.BAP());
            this.WriteSection(StringTable.azw(), this.lines.ToList());
            this.lines = this.FindUnreferencedRecords(this.records, StringTable.BAP());
            this.WriteSection(StringTable.azX(), this.lines.ToList());
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.accountRows
                where !row.Isdate_inNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.claim_id);
                    // Applies the same predecessor rule as for history rows. The line shows the
                    // pawn's number_line or the CW text.
                    if (registryRow.include && 
                        this.registryRows.Where(r => r.root_id == current.claim_id &&
                            !(DateTime.Compare(r.date_in, current.date_in) > 0)).Count() == 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.Isnumber_lineNull())
                            this.valueText = current.number_line.ToString();
                        var text = registryRow._name;
                        if (!registryRow.Isclaim_noNull())
                            text = string.Format(StringTable.BAJ(), registryRow.claim_no, text);
                        this.messages.Add(string.Format(StringTable.BAQ(), registryRow._queueString, text, this.valueText));
                    }
                }
            }
            this.WriteSection(StringTable.BAq(), this.messages);
            
            if (this.hasErrors)
            {
                this.writer.WriteLogText(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// For each non-head history row, recomputes its percent through the calculator and its
        /// remaining sum through GetRestSumByHistoryId, and reports each stored value that differs.
        /// Values are compared as text formatted with uE for the percent and ss for the remainder.
        /// A difference the format does not show is not reported.
        /// </summary>
        private ArrayList CheckTotals(RegistryTotalsCalculator report)
        {
            var arrayList = new ArrayList();
            using (var enumerator = (
                from row in this.secondaryRows
                where row.root_id != row.hist_id
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.claim_id);
                    var related = (from row in this.registryRows
                                   where row.root_id == current.claim_id
                                   select row).ToList();
                                
                    // The row's own number and paid date bound the earlier rows. When number_line
                    // is null, limitNumber stays -1, which leaves only the date test.
                    var limitNumber = -1L;
                    var limitDate = current.date_paid;
                    if (!current.Isnumber_lineNull())
                        limitNumber = current.number_line;
                        
                    // previous holds the history rows of the same claim that were paid on or
                    // before this row's date_paid, or that are numbered below it, and the date
                    // test includes this row itself. Example: for a row numbered 3 and paid on day
                    // 10, a row numbered 2 paid on day 12 is included by number, and a row
                    // numbered 5 paid on day 1 is included by date.
                    var previous = (from row in this.secondaryRows
                                    where row.claim_id == current.claim_id && 
                                        (DateTime.Compare(row.date_paid, limitDate) <= 0 || 
                                        !row.Isnumber_lineNull() && row.number_line < limitNumber)
                                    select row).ToList();
                                        
                    // The expected percent uses the claim row's queue and part. The expected
                    // remainder uses previous, the profile's registry rows, this row's date_in and
                    // date_paid, and Guid.Empty as the last argument.
                    decimal amount = report.CalcHistoryPercent(current, registryRow._queue, registryRow._part);
                    var expectedTotal = amount.ToString(StringTable.uE());
                    amount = RegistryTotalsCalculator.GetRestSumByHistoryId(previous, related, current.date_in, current.date_paid, Guid.Empty);
                    var expectedBalance = amount.ToString(StringTable.ss());
                    
                    this.valueText = StringTable.CW();
                    if (!current.Isnumber_lineNull())
                        this.valueText = current.number_line.ToString();
                        
                    var text = registryRow._name;
                    if (!registryRow.Isclaim_noNull())
                        text = string.Format(StringTable.BAJ(), registryRow.claim_no, text);
                        
                    if (string.CompareOrdinal(current.percent.ToString(StringTable.uE()), expectedTotal) != 0)
                        arrayList.Add(string.Format(StringTable.BAR(), registryRow._queueString, text, this.valueText, 
                            current.percent.ToString(StringTable.uE()), expectedTotal));
                            
                    if (string.CompareOrdinal(current.sum_rest.ToString(StringTable.ss()), expectedBalance) != 0)
                        arrayList.Add(string.Format(StringTable.BAr(), registryRow._queueString, text, this.valueText, 
                            current.sum_rest.ToString(StringTable.ss()), expectedBalance));
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// For each label, rows with a position are ordered, and each row is tested against all
        /// rows that share its position. Every row in a clash reports itself, so two rows at
        /// position 4 give two lines.
        /// </summary>
        private ArrayList FindDuplicatePositions(IEnumerable<RecordRow> rows, string caption = "")
        {
            var arrayList = new ArrayList();
            using (var enumerator = this.labels.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    long kind = current.Kind();
                    long level = current.Level();
                    
                    var ordered = (from row in rows
                                   where row.Position != -1L && 
                                       row.StartValue == kind && 
                                       row.EndValue == level
                                   select row).OrderBy(row => row.Position);
                    using (var enumerator2 = ordered.GetEnumerator())
                    {
                        while (enumerator2.MoveNext())
                        {
                            var record = enumerator2.Current;
                            IEnumerable<RecordRow> duplicates;
                            
                            // When TargetId is set, rows with the same TargetId but a different
                            // ObjectId are not counted, so several rows of one target may share a
                            // position. The row itself always counts through its ObjectId.
                            if (record.TargetId != Guid.Empty)
                            {
                                duplicates = ordered
                                    .Where(row => row.TargetId != record.TargetId || row.ObjectId == record.ObjectId)
                                    .Where(row => row.Position == record.Position);
                            }
                            else
                            {
                                duplicates = ordered.Where(row => row.Position == record.Position);
                            }
                            
                            if (duplicates.Count() > 1)
                            {
                                // A row with an ObjectId gets the caption in its line. Other rows
                                // use the BAs format, which has no caption.
                                if (record.ObjectId != default(Guid) && record.ObjectId != Guid.Empty)
                                    arrayList.Add(string.Format(StringTable.BAS(), 
                                        record.StartText, record.EndText, caption, record.Position));
                                else
                                    arrayList.Add(string.Format(StringTable.BAs(), 
                                        record.StartText, record.EndText, record.Position));
                            }
                        }
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Reports each row whose ItemId names another row, by ObjectId, that is dated earlier than
        /// itself; one earlier match is enough. rows is enumerated again for every row, which
        /// rebuilds the RecordRow objects when rows is a deferred query.
        /// </summary>
        private ArrayList FindEarlierLinkedRecords(IEnumerable<RecordRow> rows, string caption = "")
        {
            var arrayList = new ArrayList();
            using (var enumerator = rows.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (current.ItemId != default(Guid))
                    {
                        if (rows.Where(row => row.ObjectId == current.ItemId && DateTime.Compare(current.Date, row.Date) > 0).Count() > 0)
                        {
                            arrayList.Add(current);
                        }
                    }
                }
            }
            
            // A second pass formats the lines with the caption, the position and the row's short
            // date.
            var arrayList2 = new ArrayList();
            foreach (RecordRow record in arrayList)
            {
                arrayList2.Add(string.Format(StringTable.BAT(), 
                    record.StartText, record.EndText, caption, record.Position, record.Date.ToShortDateString()));
            }
            return arrayList2;
        }
        
        /// <summary>
        /// Gaps in Position per kind and level label. Passing false skips pairs
        /// CreditorClaimBO.IsPercentPart marks as special, which is how the creditor check excludes
        /// them.
        /// </summary>
        private ArrayList FindPositionGaps(IEnumerable<RecordRow> rows, bool includeSpecial = true)
        {
            var arrayList = new ArrayList();
            using (var enumerator = this.labels.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    long kind = current.Kind();
                    long level = current.Level();
                    
                    if (includeSpecial || !CreditorClaimBO.IsPercentPart(kind, level))
                    {
                        // Rows at position -1 are left out. FindGaps counts from 1, so a label
                        // whose only position is 3 reports the range 1 to 2.
                        var gaps = this.FindGaps(from row in rows
                                    where row.Position != -1L && row.StartValue == kind && row.EndValue == level
                                    orderby row.Position
                                    select row.Position);
                                    
                        if (gaps.Count > 0)
                        {
                            var array = (string[])gaps.ToArray(typeof(string));
                            arrayList.Add(string.Format(StringTable.BAt(), 
                                current.Text(), 
                                array.Aggregate((x, y) => x + StringTable.LocalText487() + y)
                            ));
                        }
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// For each distinct label kind, rows with a positive Sequence are checked for gaps
        /// whatever their level. Each message names the kind at level 0.
        /// </summary>
        private ArrayList FindSequenceGaps(IEnumerable<RecordRow> rows, bool includeSpecial = true)
        {
            var arrayList = new ArrayList();
            using (var enumerator = this.labels.Select(label => label.Kind()).Distinct().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    
                    var gaps = this.FindGaps(from row in rows
                                where row.Sequence > 0L && 
                                    row.StartValue == (long)current
                                orderby row.Sequence
                                select row.Sequence);
                                
                    if (gaps.Count > 0)
                    {
                        var array = (string[])gaps.ToArray(typeof(string));
                        arrayList.Add(string.Format(StringTable.BAt(), 
                            StringUtils.CreditorQueueName2(current, 0, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative), 
                            array.Aggregate((x, y) => x + StringTable.LocalText487() + y)
                        ));
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Sorts a copy of the numbers and walks it, with expected as the next number due, starting
        /// at 1. A single missing number is added as plain text; a longer run is added as a BAU
        /// range of its first and last missing values. Example: 1, 2, 4, 7 gives "3" and then the
        /// range 5 to 6. Repeats and numbers below expected add nothing.
        /// </summary>
        private ArrayList FindGaps(IEnumerable<long> numbers)
        {
            var list = numbers.ToList();
            list.Sort();
            var arrayList = new ArrayList();
            
            // numbers is enumerated a second time here, so a deferred query runs twice.
            if (numbers.Count() > 0)
            {
                long expected = 1L;
                using (var enumerator = list.GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        var current = enumerator.Current;
                        // The checked additions throw OverflowException when a number reaches
                        // long.MaxValue.
                        if (checked(expected + 1L) == current)
                            arrayList.Add(expected.ToString());
                        else if (checked(expected + 1L) < current)
                            arrayList.Add(string.Format(StringTable.BAU(), expected, current - 1L));
                        expected = checked(current + 1L);
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Self-join: a row whose ParentId names another row by ObjectId is reported when its own
        /// position is lower than the parent's. Rows at -1 are skipped. The line shows the parent's
        /// position first, then the child's, both through FormatPosition.
        /// </summary>
        private IEnumerable<string> FindOrderConflicts(IEnumerable<RecordRow> rows, string caption = "")
        {
            return from first in rows
                   from second in rows
                   where first.ParentId != Guid.Empty && 
                       first.Position != -1L && 
                       second.Position != -1L && 
                       first.ParentId == second.ObjectId && 
                       first.Position < second.Position
                   select string.Format(StringTable.dEY(), 
                       first.StartText, first.EndText, caption, 
                       this.FormatPosition(second.Position), this.FormatPosition(first.Position));
        }
        
        /// <summary>
        /// Selects head rows, where GroupId equals ObjectId, that are not hidden, have Priority 0
        /// and carry a non-blank Reference.
        /// </summary>
        private IEnumerable<string> FindReferencedRecords(IEnumerable<RecordRow> rows, string caption = "")
        {
            return rows.Where(row => row.GroupId == row.ObjectId && 
                !row.IsHidden && 
                row.Priority == 0 && 
                row.Reference != null && 
                row.Reference.Trim().Length > 0).
                Select(row => string.Format(StringTable.dEy(), 
                    row.StartText, row.EndText, caption, this.FormatPosition(row.Position)));
        }
        
        /// <summary>
        /// Selects non-head rows whose Reference is null, empty or only white space. This method
        /// and FindReferencedRecords share the dEy format.
        /// </summary>
        private IEnumerable<string> FindUnreferencedRecords(IEnumerable<RecordRow> rows, string caption = "")
        {
            return rows.Where(row => row.GroupId != row.ObjectId && 
                (row.Reference == null || 
                row.Reference.Trim().Length == 0)).
                Select(row => string.Format(StringTable.dEy(), 
                    row.StartText, row.EndText, caption, this.FormatPosition(row.Position)));
        }
        
        /// <summary>
        /// Negative positions, such as the -1 that the other checks skip, are shown as the ao text.
        /// </summary>
        private string FormatPosition(long position) => Conversions.ToString(Interaction.IIf(position < 0L, StringTable.ao(), (object)position.ToString()));
        
        /// <summary>
        /// For each label, rows with a positive position and a date later than DateTime.MinValue
        /// are ordered by position, and each row is compared with the next one. Only neighbours are
        /// compared. Example: positions 1, 2 and 3 dated day 5, day 3 and day 4 report position 1
        /// alone.
        /// </summary>
        private IEnumerable<string> FindDateOrderViolations(IEnumerable<RecordRow> rows)
        {
            var list = new List<string>();
            using (var enumerator = this.labels.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    long kind = current.Kind();
                    long level = current.Level();
                    
                    var ordered = (from row in rows
                                   where row.StartValue == kind && 
                                       row.EndValue == level && 
                                       row.Position > 0L && 
                                       DateTime.Compare(row.Date, DateTime.MinValue) > 0
                                   orderby row.Position
                                   select row).ToList();
                                    
                    list.AddRange(
                        from row in ordered
                        where ordered.IndexOf(row) + 1 < ordered.Count && 
                            DateTime.Compare(row.Date, ordered[ordered.IndexOf(row) + 1].Date) > 0
                        select string.Format(StringTable.dEZ(), row.StartText, row.EndText, row.Position, 
                                ordered[ordered.IndexOf(row) + 1].EndText, ordered[ordered.IndexOf(row) + 1].Position));
                }
            }
            return list;
        }
        
        /// <summary>
        /// Returns the first registry row with this claim_id, or null when there is none.
        /// </summary>
        private CreditorRegistryDS.CreditorClaimRow FindRegistryRow(Guid id)
        {
            return
                (
                from row in this.registryRows
                where row.claim_id == id
                select row).ElementAtOrDefault(0);
        }
        
        /// <summary>
        /// Returns the first secondary row whose hist_id matches, or null.
        /// </summary>
        private CreditorRegistryDS.CreditorClaimHistoryRow FindSecondaryRow(Guid id)
        {
            return
                (
                from row in this.secondaryRows
                where row.hist_id == id
                select row).ElementAtOrDefault(0);
        }
        
        /// <summary>
        /// Writes nothing for an empty list, so a check with no findings leaves no section title in
        /// the log. Otherwise it writes the title, one line per item through Conversions.ToString
        /// and the ao line, then sets hasErrors.
        /// </summary>
        private void WriteSection(string title, IList items)
        {
            if (items.Count > 0)
            {
                this.writer.WriteLogText(title);
                foreach (var item in items)
                    this.writer.WriteLogText(Conversions.ToString(item));
                this.writer.WriteLogText(StringTable.ao());
                this.hasErrors = true;
            }
        }
        
        /// <summary>
        /// Unlike WriteSection, it always writes and always sets hasErrors, including for the azy
        /// closing message.
        /// </summary>
        private void WriteMessage(string message)
        {
            this.writer.WriteLogText(message);
            this.writer.WriteLogText(StringTable.ao());
            this.hasErrors = true;
        }
    }
}
