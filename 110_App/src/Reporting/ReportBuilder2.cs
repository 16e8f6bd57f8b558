namespace Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Runtime.InteropServices;
    using AmaCore;
    using App.Reporting;
    using App.Resources;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    [ComVisible(true)]
    public class ReportBuilder2
    {
        private LogFileWriter writer;
        private Guid procedureId;
        private bool hasDefaultDebtor;
        private CreditorRegistryDataSet dataSet;
        private ArrayList messages;
        private IEnumerable<string> lines;
        private IEnumerable<RecordRow> records;
        private List<CreditorRegistryDataSet.CreditorRegistryRow> registryRows;
        private List<CreditorRegistryDataSet.CreditorRow> creditorRows;
        private List<CreditorRegistryDataSet.CreditorRow2> secondaryRows;
        private List<CreditorRegistryDataSet.CreditorAccountRow> accountRows;
        private List<Label2> labels;
        private string valueText;
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ReportBuilder2));
        private bool hasErrors;

        /// <summary>
        /// LoadData replaces the writer, so the path is the one for the last Run only when read
        /// after Run.
        /// </summary>
        public string GetLogFilePath() => this.writer.GetLogFilePath();
        
        public ReportBuilder2(Guid procedureId)
        {
            this.writer = new LogFileWriter();
            this.procedureId = Guid.Empty;
            this.hasDefaultDebtor = false;
            this.messages = new ArrayList();
            this.registryRows = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
            this.creditorRows = new List<CreditorRegistryDataSet.CreditorRow>();
            this.secondaryRows = new List<CreditorRegistryDataSet.CreditorRow2>();
            this.accountRows = new List<CreditorRegistryDataSet.CreditorAccountRow>();
            this.labels = new List<Label2>();
            
            this.procedureId = procedureId;
            // Kinds 10 and 44 are added to the labels, and checked at all, only when the procedure
            // has a default debtor.
            this.hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(ProcedureService.LoadByIdentifier(procedureId).A[0].B, null);
        }
        
        /// <summary>
        /// Order matters: LoadData fills the row lists and the labels that every check iterates.
        /// Each check writes its own header and resets hasErrors.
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
        /// The loaders all fill the one data set. The tables are copied into lists only after every
        /// loader has run.
        /// </summary>
        private void LoadData()
        {
            this.writer = new LogFileWriter();
            this.dataSet = new CreditorRegistryDataSet();
            
            DataSetLoader2.A(this.procedureId, this.dataSet, 0, 0, false, ExportFormat.Csv, null, false, null, true);
            AmountQueries.LoadWithDeclension(this.procedureId, this.dataSet, 0, 0, false, false, true, null);
            LedgerRepository.FillInTransaction(this.procedureId, this.dataSet, null);
            DataGateway.FillByGuidKey(this.procedureId, this.dataSet);
            
            using (var enumerator = this.dataSet.A.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.creditorRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.a.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.registryRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.B.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.secondaryRows.Add(current);
                }
            }
            
            using (var enumerator = this.dataSet.b.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.accountRows.Add(current);
                }
            }
            
            // Labels pair a kind with a level and carry its declined display name. Every per-label
            // check loops over this list, so its order is the order of report lines.
            this.labels.Add(new Label2(1, 1, TextUtils.DeclineCompoundNumber(1, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(2, 1, TextUtils.DeclineCompoundNumber(2, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            if (this.hasDefaultDebtor)
            {
                // Kind 10 is declined with the default-debtor flag, which is known true inside
                // this block.
                this.labels.Add(new Label2(10, 1, TextUtils.DeclineCompoundNumber(10, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 2, TextUtils.DeclineCompoundNumber(10, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 3, TextUtils.DeclineCompoundNumber(10, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(10, 4, TextUtils.DeclineCompoundNumber(10, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            }
            this.labels.Add(new Label2(3, 1, TextUtils.DeclineCompoundNumber(3, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 2, TextUtils.DeclineCompoundNumber(3, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 3, TextUtils.DeclineCompoundNumber(3, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(3, 4, TextUtils.DeclineCompoundNumber(3, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(41, 1, TextUtils.DeclineCompoundNumber(41, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(42, 1, TextUtils.DeclineCompoundNumber(42, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 1, TextUtils.DeclineCompoundNumber(43, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 2, TextUtils.DeclineCompoundNumber(43, 2, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 3, TextUtils.DeclineCompoundNumber(43, 3, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(43, 4, TextUtils.DeclineCompoundNumber(43, 4, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            if (this.hasDefaultDebtor)
            {
                this.labels.Add(new Label2(44, 1, TextUtils.DeclineCompoundNumber(44, 1, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 2, TextUtils.DeclineCompoundNumber(44, 2, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 3, TextUtils.DeclineCompoundNumber(44, 3, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
                this.labels.Add(new Label2(44, 4, TextUtils.DeclineCompoundNumber(44, 4, false, OBVEVO.Domain.Declension.Padezh.Nominative)));
            }
            // Kind 50 gets levels 1 to 4 like kind 3, with the same default-debtor declension.
            byte kind = 50;
            this.labels.Add(new Label2(kind, 1, TextUtils.DeclineCompoundNumber(kind, 1, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 2, TextUtils.DeclineCompoundNumber(kind, 2, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 3, TextUtils.DeclineCompoundNumber(kind, 3, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
            this.labels.Add(new Label2(kind, 4, TextUtils.DeclineCompoundNumber(kind, 4, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative)));
        }
        
        /// <summary>
        /// Checks creditor rows. Each finding group is a section. If none were written, the final
        /// message says so.
        /// </summary>
        private void CheckCreditorRows()
        {
            this.hasErrors = false;
            // Lazy projection. It is re-run by each helper that enumerates records.
            this.records = from row in this.creditorRows
                           select new RecordRow((DataRow)row);
            
            this.writer.AppendLine(StringTable.azr());
            this.messages.Clear();
            
            // Head rows (SessionId equals A) lacking Value4 are reported only while some active
            // registry row still points at them.
            using (var enumerator = (
                from row in this.creditorRows
                where row.SessionId == row.A && row.IsValue4Null()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.IsActive && r.CreditorId == current.A).Count() > 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.IsValue5Null())
                            this.valueText = current.c.ToShortDateString();
                        this.messages.Add(
                            string.Format(
                                StringTable.azS(),
                                current.Description,
                                current.Gateway,
                                this.valueText
                            )
                        );
                    }
                }
            }
            
            this.WriteSection(StringTable.azs(), this.messages);
            this.CheckNumberConsistency(this.creditorRows);
            this.CheckDuplicateNumbers(this.creditorRows);
            
            this.messages.Clear();
            // Gaps are searched over the creditor numbers of all kinds together, not per kind.
            var numbers = this.creditorRows.Where(row => !row.IsValue3Null())
                .OrderBy(row => row.b)
                .Select(row => row.b);
            var gaps = this.FindGaps(numbers);
            if (gaps.Count > 0)
            {
                var array = (string[])gaps.ToArray(typeof(string));
                var joined = array.Aggregate((x, y) => x + StringTable.LocalText487() + y);
                this.WriteMessage(string.Format(StringTable.azT(), joined));
            }
            
            // Self-join: each row carrying Value17 is compared with its session's head row, and
            // each differing number is a line. A session with several such rows yields several
            // lines.
            this.lines = from first in this.creditorRows
                         from second in this.creditorRows
                         where first.SessionId == second.SessionId &&
                             !first.IsValue17Null() &&
                             second.SessionId == second.A &&
                             !second.IsValue3Null() &&
                             !first.IsValue3Null() &&
                             first.b != second.b
                         select string.Format(StringTable.dEv(), first.Description, first.Gateway, first.b, second.b);
            this.WriteSection(StringTable.azt(), this.lines.ToList());
            
            // Returned lists replace "messages". The Clear calls below empty whichever list is
            // current.
            this.messages = this.FindDuplicatePositions(this.records, StringTable.ao());
            this.WriteSection(StringTable.azU(), this.messages);
            this.messages = this.FindEarlierLinkedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azu(), this.messages);
            this.lines = this.FindDateOrderViolations(this.records);
            this.WriteSection(StringTable.azV(), this.lines.ToList());
            // false: special kind and level pairs are not gap-checked for creditor rows.
            this.messages = this.FindPositionGaps(this.records, false);
            this.WriteSection(StringTable.azv(), this.messages);
            this.lines = this.FindOrderConflicts(this.records, StringTable.ao());
            this.WriteSection(StringTable.azW(), this.lines.ToList());
            this.lines = this.FindReferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azw(), this.lines.ToList());
            this.lines = this.FindUnreferencedRecords(this.records, StringTable.ao());
            this.WriteSection(StringTable.azX(), this.lines.ToList());
            this.messages.Clear();
            
            // Dated rows lacking Value16 are flagged when their session has active registry rows
            // but none starting on exactly that date.
            using (var enumerator = (
                from row in this.creditorRows
                where !row.IsValue5Null() && row.IsValue16Null()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Any(r => r.CreditorId == current.SessionId && r.IsActive) &&
                        !this.registryRows.Any(r => r.IsActive &&
                            !r.IsTitleNull() &&
                            r.CreditorId == current.SessionId &&
                            DateTime.Compare(r.StartDate2, current.c) == 0))
                        this.messages.Add(string.Format(StringTable.azx(), current.Description, current.Gateway));
                }
            }
            this.WriteSection(StringTable.azY(), this.messages);
            
            // Any written section ends the block with a blank separator instead of the "no
            // problems" message.
            if (this.hasErrors)
            {
                this.writer.AppendLine(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Kinds 1, 2, 3, 10, then 41 to 44, then 50 form separate numbering groups. A number may
        /// repeat across groups but not within one.
        /// </summary>
        private void CheckDuplicateNumbers(IList<CreditorRegistryDataSet.CreditorRow> rows)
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
            // Distinct drops identical lines from the groups, comparing the formatted strings.
            this.WriteSection(StringTable.azZ(), list.ToArray().Distinct().ToList());
        }
        
        private ArrayList FindDuplicateNumbers(IList<CreditorRegistryDataSet.CreditorRow> rows, IEnumerable<int> kinds)
        {
            var arrayList = new ArrayList();
            var list = (
                from row in rows
                where kinds.Contains((int)row.D)
                select row).ToList();
                
            using (var enumerator = (
                from row in list
                where row.SessionId == row.A && !row.IsValue3Null()
                select row).OrderBy(row => row.b).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    // A duplicate is the same number on a row of another "a" group. Rows sharing
                    // "a" may repeat a number.
                    if (list.Any(row => !row.IsValue3Null() && row.b == current.b && row.a != current.a))
                        arrayList.Add(string.Format(StringTable.azz(), current.Description, current.Gateway, current.b));
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Uses the same three kind groups as CheckDuplicateNumbers.
        /// </summary>
        private void CheckNumberConsistency(IList<CreditorRegistryDataSet.CreditorRow> rows)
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
        /// Reports each "a" group whose numbered rows carry more than one distinct number. The
        /// group is named after its lowest-numbered row.
        /// </summary>
        private ArrayList FindInconsistentNumbers(IList<CreditorRegistryDataSet.CreditorRow> rows, IEnumerable<int> kinds)
        {
            var arrayList = new ArrayList();
            var enumerable = 
                from row in rows
                where kinds.Contains((int)row.D)
                select row;
            
            using (var enumerator = enumerable.Select(row => row.a)
                .Distinct()
                .GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var ordered = (
                        from row in enumerable
                        where row.a == current && !row.IsValue3Null()
                        select row).OrderBy(row => row.b);
                                        
                    // Numbers are compared as strings after ordering. Distinct keeps the first
                    // occurrence, so the joined list stays ascending.
                    var source = ordered.Select(row => row.b.ToString()).Distinct();
                    if (source.Count() > 1)
                    {
                        var str = source.Aggregate((x, y) => x + StringTable.LocalText487() + y);
                        arrayList.Add(string.Format(StringTable.BAa(), 
                            ordered.ElementAtOrDefault(0).Description, 
                            ordered.ElementAtOrDefault(0).Gateway, 
                            str));
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Checks registry rows in the same sectioned form as the creditor check.
        /// </summary>
        private void CheckRegistryRows()
        {
            this.hasErrors = false;
            this.records = from row in this.registryRows
                           select new RecordRow((DataRow)row);
            
            this.writer.AppendLine(StringTable.BAB());
            this.lines = from row in this.registryRows
                         where row.IsActive && row.IsOwnerNull()
                         select string.Format(StringTable.dEW(), row.StatusText, row.CreditorCode);
                        
            this.WriteSection(StringTable.BAb(), this.lines.ToList());
            this.messages.Clear();
            
            // Duplicates are searched per label kind, across levels, among unverified head rows
            // that have a category.
            using (var enumerator = this.labels.Select(label => label.Kind()).Distinct().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var source = from row in this.registryRows
                                 where !row.IsCategoryNull() && row.ProfileId == row.Identifier && row.StatusCode == current && !row.IsVerified
                                 select row;
                                    
                    var sameKind = source.Select(row => row).ToList();
                    // Pairs match on status, amount and rank. They also need Column45 null on both
                    // sides, or set on both with different suppliers. Distinct removes the mirror
                    // pair's identical line.
                    this.lines = from first in sameKind
                                 from second in sameKind
                                 where first.Identifier != second.Identifier &&
                                     first.StatusCode == second.StatusCode &&
                                     first.Amount == second.Amount &&
                                     first.Rank == second.Rank &&
                                     (first.IsColumn45Null() && second.IsColumn45Null() ||
                                     !first.IsColumn45Null() && !second.IsColumn45Null() && first.SupplierId != second.SupplierId)
                                 orderby first.Amount
                                 select string.Format(StringTable.dEw(), first.StatusText, first.CreditorCode, first.Amount);
                                
                    this.messages.AddRange(this.lines.Distinct().ToList());
                }
            }
            
            this.WriteSection(StringTable.BAC(), this.messages);
            // Non-head rows with Column38 whose amount differs from their profile's head row.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.ProfileId == second.ProfileId &&
                             !first.IsColumn38Null() &&
                             second.ProfileId == second.Identifier &&
                             !first.IsCategoryNull() &&
                             !second.IsCategoryNull() &&
                             first.Amount != second.Amount
                         select string.Format(StringTable.dEv(), first.StatusText, first.CreditorCode, first.Amount, second.Amount);
                        
            this.WriteSection(StringTable.azt(), this.lines.ToList());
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
            
            // Rows that are not their profile's head yet carry an ordinal.
            using (var enumerator = (
                from row in this.registryRows
                where row.ProfileId != row.Identifier && !row.IsOrdinalNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    this.valueText = StringTable.CW();
                    if (!current.IsOwnerNull())
                        this.valueText = current.Count.ToString();
                    this.messages.Add(string.Format(StringTable.BAd(), current.StatusText, current.CreditorCode, this.valueText));
                }
            }
            this.WriteSection(StringTable.BAE(), this.messages);
            // Same pairing as above, comparing the active flag instead of the amount.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.ProfileId == second.ProfileId &&
                             !first.IsColumn38Null() &&
                             second.ProfileId == second.Identifier &&
                             first.IsActive != second.IsActive
                         select string.Format(StringTable.dEX(),
                             first.StatusText,
                             first.CreditorCode,
                             Conversions.ToString(Interaction.IIf(first.IsActive, StringTable.ao(), StringTable.dEx())),
                             Conversions.ToString(Interaction.IIf(second.IsActive, StringTable.ao(), StringTable.dEx())));
                        
            this.WriteSection(StringTable.BAe(), this.lines.ToList());
            // Rows starting after their head row's creation date. The printed value falls back to
            // the blank text when the column is DBNull.
            this.lines = from first in this.registryRows
                         from second in this.registryRows
                         where first.ProfileId == second.ProfileId &&
                             second.ProfileId == second.Identifier &&
                             first.IsColumn37Null() &&
                             !first.IsTitleNull() &&
                             !second.IsOrdinalNull() &&
                             DateTime.Compare(first.StartDate2, second.Created) > 0
                         select string.Format(StringTable.BAd(),
                             first.StatusText,
                             first.CreditorCode,
                             Conversions.ToString(Interaction.IIf(
                                 Information.IsDBNull(first[StringTable.azP()]),
                                 StringTable.CW(),
                                 first[StringTable.azP()])));
                        
            this.WriteSection(StringTable.BAF(), this.lines.ToList());
            // Kind 10 is checked before kind 3, and only with a default debtor, matching the
            // labels.
            if (this.hasDefaultDebtor)
                this.CheckPredecessors(10);
            this.CheckPredecessors(3);
            if (this.hasDefaultDebtor)
                this.CheckInactiveReferences(10);
            this.CheckInactiveReferences(3);
            if (this.hasErrors)
            {
                this.writer.AppendLine(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Reports special-pair rows of this kind whose ReferenceId3 profile has no titled row
        /// starting on or before theirs.
        /// </summary>
        private void CheckPredecessors(int kind)
        {
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.registryRows
                where !row.IsGroupNull() && !row.IsTitleNull() && row.StatusCode == kind && AmountQueries.IsSpecialPair(row.StatusCode, row.Priority)
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.ProfileId == current.ReferenceId3 &&
                        !r.IsTitleNull() &&
                        !(DateTime.Compare(r.StartDate2, current.StartDate2) > 0)).Count() == 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.IsOwnerNull())
                            this.valueText = current.Count.ToString();
                        this.messages.Add(string.Format(StringTable.BAf(), current.CreditorCode, this.valueText));
                    }
                }
            }
            
            // Kind 10 (or 43) always gets the ra wording. Otherwise any default debtor, or kind
            // 44, selects rA.
            var kindText = Conversions.ToString(Interaction.IIf(
                kind == 10 || kind == 43, StringTable.ra(),
                Interaction.IIf(
                    this.hasDefaultDebtor || kind == 44, StringTable.rA(), StringTable.ra())));
                    
            // Kind 50 has its own fixed section title without the kind wording.
            if (kind == 50)
            {
                this.WriteSection(StringTable.BAG(), this.messages);
                return;
            }
            this.WriteSection(string.Format(StringTable.BAg(), kindText), this.messages);
        }
        
        /// <summary>
        /// Reports an active special-pair head row of this kind whose referenced row is inactive.
        /// Both rows are printed, the referenced one first.
        /// </summary>
        private void CheckInactiveReferences(int kind)
        {
            this.messages.Clear();
            
            using (var enumerator = (
                from row in this.registryRows
                where !row.IsGroupNull() && row.Identifier == row.ProfileId && row.IsActive && row.StatusCode == kind && AmountQueries.IsSpecialPair(row.StatusCode, row.Priority)
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var referenced = this.registryRows.FirstOrDefault(r => r.Identifier == current.ReferenceId3);
                    if (referenced != null && !referenced.IsActive)
                    {
                        this.valueText = StringTable.CW();
                        if (!referenced.IsCategoryNull())
                            this.valueText = referenced.Amount.ToString();
                        this.messages.Add(string.Format(StringTable.BAH(), referenced.StatusText, referenced.CreditorCode, this.valueText));
                        this.valueText = StringTable.CW();
                        if (!current.IsCategoryNull())
                            this.valueText = current.Amount.ToString();
                        this.messages.Add(string.Format(StringTable.BAH(), current.StatusText, current.CreditorCode, this.valueText));
                    }
                }
            }
            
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
        /// Checks secondary rows. Duplicate and gap checks use "lots" loaded per label rather than
        /// the raw rows.
        /// </summary>
        private void CheckSecondaryRows()
        {
            this.hasErrors = false;
            this.records = from row in this.secondaryRows
                           select new RecordRow((DataRow)row, this.FindRegistryRow(row.AltId));
            
            var assignment = new Assignment(this.procedureId, null);
            var list = new List<CreditorRegistryDataSet.CreditorRow2>();
            // One load per label, with the status code mapped from its kind and level. Loads are
            // cut off at DateTime.MaxValue, so no date limit applies.
            foreach (var current in this.labels)
                list.AddRange(ReportBuilder.LoadLots(assignment, current.Kind(), AmountQueries.MapStatusToCode((long)current.Kind(), (long)current.Level()), false, DateTime.MaxValue, false, null));
                
            var lots = list.Select(row => new RecordRow((DataRow)row, this.FindRegistryRow(row.AltId)));
            
            this.writer.AppendLine(StringTable.BAi());
            this.messages.Clear();
            
            // Head rows lacking ColB are reported only while an active registry row of their
            // profile exists.
            using (var enumerator = (
                from row in this.secondaryRows
                where row.ParentId == row.RegistryId && row.IsColBNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.IsActive && r.ProfileId == current.AltId).Count() > 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.IsColCNull())
                            this.valueText = current.CreatedDate.ToShortDateString();
                        var registryRow = this.FindRegistryRow(current.AltId);
                        var text = registryRow.CreditorCode;
                        if (!registryRow.IsOwnerNull())
                            text = string.Format(StringTable.BAJ(), registryRow.Count, text);
                        this.messages.Add(string.Format(StringTable.BAj(), registryRow.StatusText, text, this.valueText));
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
            
            // Dated rows of an active entry where no registry row of the profile starts on or
            // before that date.
            using (var enumerator = (
                from row in this.secondaryRows
                where !row.IsColCNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.AltId);
                    if (registryRow.IsActive && 
                        this.registryRows.Where(r => r.ProfileId == current.AltId &&
                            !(DateTime.Compare(r.StartDate2, current.CreatedDate) > 0)).Count() == 0)
                    {
                        this.messages.Add(this.DescribeSecondaryRow(current, registryRow));
                    }
                }
            }
            this.WriteSection(StringTable.BAl(), this.messages);
            this.messages = this.CheckTotals(new SalesReport(assignment));
            this.WriteSection(StringTable.BAM(), this.messages);
            this.messages.Clear();
            
            // Rows modified after creation whose profile still has an active registry row.
            using (var enumerator = (
                from row in this.secondaryRows
                where DateTime.Compare(row.CreatedDate, row.ModifiedDate) < 0
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.AltId);
                    if (this.registryRows.Where(r => r.IsActive && r.ProfileId == current.AltId).Count() > 0)
                        this.messages.Add(this.DescribeSecondaryRow(current, registryRow));
                }
            }
            this.WriteSection(StringTable.BAm(), this.messages);
            
            if (this.hasErrors)
            {
                this.writer.AppendLine(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Number is shown only when ColB is set. The amount prefixes the code only when the
        /// category is set.
        /// </summary>
        private string DescribeSecondaryRow(CreditorRegistryDataSet.CreditorRow2 row, CreditorRegistryDataSet.CreditorRegistryRow registryRow)
        {
            this.valueText = StringTable.CW();
            
            if (!row.IsColBNull())
                this.valueText = row.Number.ToString();
                
            var text = registryRow.CreditorCode;
            if (!registryRow.IsCategoryNull())
                text = string.Format(StringTable.BAJ(), registryRow.Amount, text);
                
            return string.Format(StringTable.BAN(), registryRow.StatusText, text, this.valueText);
        }
        
        /// <summary>
        /// Checks account rows with the same steps as the secondary check, without the totals.
        /// </summary>
        private void CheckAccountRows()
        {
            this.hasErrors = false;
            this.records = from row in this.accountRows
                           select new RecordRow((DataRow)row, this.FindRegistryRow(row.RefKey));
            
            this.writer.AppendLine(StringTable.BAn());
            this.messages.Clear();
            
            // Head rows lacking a number are reported only while an active registry row of their
            // profile exists.
            using (var enumerator = (
                from row in this.accountRows
                where row.OwnerId == row.Key && row.IsNumberNull()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    if (this.registryRows.Where(r => r.IsActive && r.ProfileId == current.RefKey).Count() > 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.IsColumn2Null())
                            this.valueText = current.Date.ToShortDateString();
                        var registryRow = this.FindRegistryRow(current.RefKey);
                        var text = registryRow.CreditorCode;
                        if (!registryRow.IsOwnerNull())
                            text = string.Format(StringTable.BAJ(), registryRow.Count, text);
                        this.messages.Add(string.Format(StringTable.BAO(), registryRow.StatusText, text, this.valueText));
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
            
            // Dated account rows of an active entry with no registry row starting on or before
            // that date.
            using (var enumerator = (
                from row in this.accountRows
                where !row.IsColumn2Null()
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.RefKey);
                    if (registryRow.IsActive && 
                        this.registryRows.Where(r => r.ProfileId == current.RefKey &&
                            !(DateTime.Compare(r.StartDate2, current.Date) > 0)).Count() == 0)
                    {
                        this.valueText = StringTable.CW();
                        if (!current.IsNumberNull())
                            this.valueText = current.Number.ToString();
                        var text = registryRow.CreditorCode;
                        if (!registryRow.IsOwnerNull())
                            text = string.Format(StringTable.BAJ(), registryRow.Count, text);
                        this.messages.Add(string.Format(StringTable.BAQ(), registryRow.StatusText, text, this.valueText));
                    }
                }
            }
            this.WriteSection(StringTable.BAq(), this.messages);
            
            if (this.hasErrors)
            {
                this.writer.AppendLine(StringTable.ao());
                return;
            }
            this.WriteMessage(StringTable.azy());
        }
        
        /// <summary>
        /// Recalculates total and balance for each non-head secondary row and compares them with
        /// the stored values. The comparison is between strings formatted with the same format
        /// strings, so differences hidden by that formatting are not reported.
        /// </summary>
        private ArrayList CheckTotals(SalesReport report)
        {
            var arrayList = new ArrayList();
            using (var enumerator = (
                from row in this.secondaryRows
                where row.ParentId != row.RegistryId
                select row).GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var current = enumerator.Current;
                    var registryRow = this.FindRegistryRow(current.AltId);
                    var related = (from row in this.registryRows
                                   where row.ProfileId == current.AltId
                                   select row).ToList();
                                
                    // -1 means the row is unnumbered. The number clause below then cannot match,
                    // and only the date clause selects earlier rows.
                    var limitNumber = -1L;
                    var limitDate = current.ModifiedDate;
                    if (!current.IsColBNull())
                        limitNumber = current.Number;
                        
                    // Earlier rows for the same registry entry: those modified at or before this
                    // row, or numbered below it. The current row qualifies through its own
                    // ModifiedDate.
                    var previous = (from row in this.secondaryRows
                                    where row.AltId == current.AltId && 
                                        (DateTime.Compare(row.ModifiedDate, limitDate) <= 0 || 
                                        !row.IsColBNull() && row.Number < limitNumber)
                                    select row).ToList();
                                        
                    // Expected total is this row's allocation share for its registry entry's
                    // status code and priority.
                    decimal amount = report.GetAllocationShare(current, registryRow.StatusCode, registryRow.Priority);
                    var expectedTotal = amount.ToString(StringTable.uE());
                    // Expected balance is computed from the earlier rows and all registry rows of
                    // the same profile, between this row's created and modified dates.
                    amount = SalesReport.CalculateRemainingAmount(previous, related, current.CreatedDate, current.ModifiedDate);
                    var expectedBalance = amount.ToString(StringTable.ss());
                    
                    this.valueText = StringTable.CW();
                    if (!current.IsColBNull())
                        this.valueText = current.Number.ToString();
                        
                    var text = registryRow.CreditorCode;
                    if (!registryRow.IsOwnerNull())
                        text = string.Format(StringTable.BAJ(), registryRow.Count, text);
                        
                    if (string.CompareOrdinal(current.Total.ToString(StringTable.uE()), expectedTotal) != 0)
                        arrayList.Add(string.Format(StringTable.BAR(), registryRow.StatusText, text, this.valueText, 
                            current.Total.ToString(StringTable.uE()), expectedTotal));
                            
                    if (string.CompareOrdinal(current.Balance.ToString(StringTable.ss()), expectedBalance) != 0)
                        arrayList.Add(string.Format(StringTable.BAr(), registryRow.StatusText, text, this.valueText, 
                            current.Balance.ToString(StringTable.ss()), expectedBalance));
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Reports, for each kind and level label, every record whose Position is shared with
        /// another record. Every record of a clashing group gets its own line. Position -1 means
        /// "no position" and is never compared.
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
                            
                            // When the record has a target, rows with the same target but a
                            // different object are not treated as clashes. Only rows with other
                            // targets, or the same object, count.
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
                            
                            // The record itself is always in "duplicates", so more than one match
                            // means a real clash.
                            if (duplicates.Count() > 1)
                            {
                                // Records without an object id use the message format that has no
                                // caption.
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
        /// Reports records with a linked item (ItemId) where some row whose ObjectId is that item
        /// is dated earlier than the record itself. A record is listed once however many such rows
        /// exist.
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
        /// AmountQueries.IsSpecialPair marks as special, which is how the creditor check excludes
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
                    
                    if (includeSpecial || !AmountQueries.IsSpecialPair(kind, level))
                    {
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
        /// Like FindPositionGaps, but numbers by Sequence per kind only, ignoring level. The label
        /// is declined with level 0. Sequence 0 or less counts as unset.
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
                            TextUtils.DeclineCompoundNumber(current, 0, this.hasDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative), 
                            array.Aggregate((x, y) => x + StringTable.LocalText487() + y)
                        ));
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Lists the missing numbers in an ascending run, starting from 1. Each single missing
        /// number is one string, and each missing run of two or more is one range string. Example:
        /// 1, 2, 5, 7 gives a range for 3 to 4 and the single number 6. A run starting at 3 reports
        /// 1 to 2. An empty input gives an empty list.
        /// </summary>
        private ArrayList FindGaps(IEnumerable<long> numbers)
        {
            // Works on a sorted copy, so callers' ordering is not relied on, and the source
            // sequence is left untouched.
            var list = numbers.ToList();
            list.Sort();
            var arrayList = new ArrayList();
            
            // The source is enumerated again here. Lazy LINQ callers therefore run their query
            // twice.
            if (numbers.Count() > 0)
            {
                // "expected" always holds the number that should come next. Repeated numbers leave
                // it unchanged, because then expected + 1 is greater than current.
                long expected = 1L;
                using (var enumerator = list.GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        var current = enumerator.Current;
                        // Exactly one number was skipped, so it is reported alone rather than as a
                        // one-element range.
                        if (checked(expected + 1L) == current)
                            arrayList.Add(expected.ToString());
                        else if (checked(expected + 1L) < current)
                            arrayList.Add(string.Format(StringTable.BAU(), expected, current - 1L));
                        // Checked arithmetic throws on long overflow instead of wrapping to a
                        // negative expected value.
                        expected = checked(current + 1L);
                    }
                }
            }
            return arrayList;
        }
        
        /// <summary>
        /// Reports a child whose Position is lower than its parent's, matched by ParentId to the
        /// parent's ObjectId. Both positions must be set (not -1).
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
        /// Head rows (GroupId equals ObjectId) that are visible, have priority 0 and still carry
        /// non-blank reference text.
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
        /// The reverse case: non-head rows whose reference text is null or blank.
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
        /// A negative position is printed as the shared blank text instead of a number.
        /// </summary>
        private string FormatPosition(long position) => Conversions.ToString(Interaction.IIf(position < 0L, StringTable.ao(), (object)position.ToString()));
        
        /// <summary>
        /// For each label, walks records in position order and reports any record dated later than
        /// the next one. Rows with no position (0 or less) or a MinValue date are left out, so they
        /// never break the chain.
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
                                    
                    // IndexOf finds each row's successor in the ordered list. The last row has
                    // none and is skipped by the bound check.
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
        /// Returns the first registry row with this Identifier, or null when there is none.
        /// </summary>
        private CreditorRegistryDataSet.CreditorRegistryRow FindRegistryRow(Guid id)
        {
            return
                (
                from row in this.registryRows
                where row.Identifier == id
                select row).ElementAtOrDefault(0);
        }
        
        /// <summary>
        /// Returns the first secondary row whose RegistryId matches, or null.
        /// </summary>
        private CreditorRegistryDataSet.CreditorRow2 FindSecondaryRow(Guid id)
        {
            return
                (
                from row in this.secondaryRows
                where row.RegistryId == id
                select row).ElementAtOrDefault(0);
        }
        
        /// <summary>
        /// Empty lists write nothing and leave hasErrors alone, so a check with no findings adds no
        /// section.
        /// </summary>
        private void WriteSection(string title, IList items)
        {
            if (items.Count > 0)
            {
                this.writer.AppendLine(title);
                this.writer.AppendLines(items);
                this.writer.AppendLine(StringTable.ao());
                this.hasErrors = true;
            }
        }
        
        /// <summary>
        /// Unlike WriteSection, this always marks hasErrors. That includes the closing "no
        /// problems" message. Each Check method resets the flag at its start.
        /// </summary>
        private void WriteMessage(string message)
        {
            this.writer.AppendLine(message);
            this.writer.AppendLine(StringTable.ao());
            this.hasErrors = true;
        }
    }
}
