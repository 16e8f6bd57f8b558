/*
 * Reads and writes rows of the G dataset through a BudgetAdapter built on the shared
 * DbConnectionManager.Connection, and turns database failures into DataAccessException.
 * SaveAddedRows, SaveModifiedRows and DeleteRecord each open their own ReadCommitted transaction
 * and commit or roll back, while InsertRecord runs its command without one. SyncDocument drives
 * reconciliation: AddMissingEntries and CreateEntry add ItemDataSet entries and matching records
 * for one ownership type, the records are reloaded, and LinkExpectedEntries then ties entries to
 * groups through LinkStore. LoadSynced can append three computed rows via RecalculateRows,
 * ComputeTotals and AddSummaryRows, and ToXmlNode renders a single row as XML.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using AmaCore;
using App.Core2;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess
{
    /// <summary>
    /// COM visibility lets COM clients create this public class through its parameterless
    /// constructor.
    /// </summary>
    [ComVisible(true)]
    public class LedgerService
    {
        /// <summary>
        /// AddMissingEntries and GetRowsForKind cast each element of these arrays to
        /// RecordHelper.j, and GetRowsForKind adds its rows in array order. GroupFiveKinds equals
        /// GroupOneKinds with 4 replaced by 42 in the same slot, and GroupTwo, GroupFour and
        /// GroupThree differ only in their second element (8, 42, 28). The arrays are public and
        /// writable, so changing an element changes what both methods create.
        /// </summary>
        public static int[] GroupOneKinds = new int[] { 1, 2, 3, 4, 5, 6, 7, 29, 30, 31, 32 };

        public static int[] GroupFiveKinds = new int[] { 1, 42, 2, 3, 5, 6, 7, 29, 30, 31, 32 };

        public static int[] GroupTwoKinds = new int[] { 1, 8, 5, 2, 3, 9, 10, 11, 12, 14, 15, 16, 17, 18, 7, 6, 19, 21, 22, 23, 24, 25, 26, 27, 29, 30 };

        public static int[] GroupFourKinds = new int[] { 1, 42, 5, 2, 3, 9, 10, 11, 12, 14, 15, 16, 17, 18, 7, 6, 19, 21, 22, 23, 24, 25, 26, 27, 29, 30 };

        public static int[] GroupThreeKinds = new int[] { 1, 28, 5, 2, 3, 9, 10, 11, 12, 14, 15, 16, 17, 18, 7, 6, 19, 21, 22, 23, 24, 25, 26, 27, 29, 30 };

        /// <summary>
        /// Shared static logger; LoadRecords writes a warning through it on every call.
        /// </summary>
        private static ILog Log = LogFactory.A();

        public LedgerService()
        {
        }

        /// <summary>
        /// Static, so one value is shared by every caller in the process; RecalculateRows sets it
        /// to true.
        /// </summary>
        public static bool SuppressRebuild { get; set; }

        public static bool SuppressSync { get; set; }

        /// <summary>
        /// Adds one record with a freshly generated id, so repeating a call with the same
        /// contractId and positionId creates a second record rather than updating the first. The
        /// parameter named abY() is also the filter LoadSynced uses, which is how the signatureId
        /// passed by CreateEntry makes new records visible to SyncDocument's reload.
        /// </summary>
        public static void InsertRecord(Guid contractId, Guid positionId, string comment = "")
        {
            try
            {
                BudgetAdapter contractCommentTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                // The parameters below are attached to the DataAdapter's InsertCommand, so it is
                // first pointed at the adapter's own insert command, which is the command executed
                // below.
                contractCommentTableAdapter.DataAdapter.InsertCommand = contractCommentTableAdapter.InsertCommand;
                DbAdapterHelper.AddValueParameter(contractCommentTableAdapter.DataAdapter.InsertCommand, StringTable.abZ(), RecordHelper.ToDbValue(Guid.NewGuid()));
                DbAdapterHelper.AddValueParameter(contractCommentTableAdapter.DataAdapter.InsertCommand, StringTable.abY(), RecordHelper.ToDbValue(contractId));
                DbAdapterHelper.AddValueParameter(contractCommentTableAdapter.DataAdapter.InsertCommand, StringTable.abz(), RecordHelper.ToDbValue(positionId));
                DbAdapterHelper.AddValueParameter(contractCommentTableAdapter.DataAdapter.InsertCommand, StringTable.aCA(), RecordHelper.ToDbValue(comment));
                contractCommentTableAdapter.DataAdapter.InsertCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // No transaction was opened, so nothing is rolled back; any error reaches the
                // caller wrapped in DataAccessException.
                throw new DataAccessException(StringTable.aCa(), ex);
            }
        }

        /// <summary>
        /// Only A, a new Guid, is set here; callers fill the other fields and then add the row with
        /// A.A(row), as AddSummaryRows and GetRowsForKind do.
        /// </summary>
        public static G.ValueRecord AddEntryRow(G users)
        {
            G.ValueRecord row = users.A.h();
            row.A = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Writes every row of r.A in the Added state in one transaction and returns the A value of
        /// the first Added row in table order, which for rows from AddEntryRow is the Guid it
        /// generated. If r.A has no Added rows, GetChanges returns null, the call ends in the
        /// catch, and the caller gets a DataAccessException after the rollback.
        /// </summary>
        public static Guid SaveAddedRows(G r)
        {
            BudgetAdapter contractTableAdapter = null;
            try
            {
                contractTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                contractTableAdapter.Transaction = contractTableAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // ADO.NET commands do not join a connection's transaction on their own, so the
                // transaction is assigned to InsertCommand before the update runs.
                contractTableAdapter.DataAdapter.InsertCommand.Transaction = contractTableAdapter.Transaction;
                DbAdapterHelper.UpdateTable(contractTableAdapter.DataAdapter, r.A.GetChanges(DataRowState.Added));
                G.ValueRecord data = (G.ValueRecord)r.A.GetChanges(DataRowState.Added).Rows[0];
                contractTableAdapter.Transaction.Commit();
                return data.A;
            }
            catch (Exception ex)
            {
                contractTableAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aCa(), ex);
            }
        }

        /// <summary>
        /// Sends every Modified row in the whole dataset through the adapter's UpdateCommand within
        /// one ReadCommitted transaction. Rows loaded from the database and then changed by
        /// RecalculateRows, such as amounts set to zero or a new E, are Modified and are written by
        /// this call.
        /// </summary>
        public static void SaveModifiedRows(G r)
        {
            BudgetAdapter contractTableAdapter = null;
            try
            {
                contractTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                contractTableAdapter.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)contractTableAdapter).UpdateCommand.Transaction = contractTableAdapter.Transaction;
                // The UpdateCommand gets the transaction before it is handed to the DataAdapter,
                // so the update runs inside it.
                contractTableAdapter.DataAdapter.UpdateCommand = ((AdapterBase)contractTableAdapter).UpdateCommand;
                contractTableAdapter.DataAdapter.Update(r.GetChanges(DataRowState.Modified));
                contractTableAdapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                contractTableAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aCB(), ex);
            }
        }

        /// <summary>
        /// Deletes through the adapter's DeleteCommand and commits its own transaction;
        /// RecalculateRows passes a row's A value here.
        /// </summary>
        public static void DeleteRecord(Guid positionId)
        {
            BudgetAdapter positionCommentTableAdapter = null;
            try
            {
                positionCommentTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                positionCommentTableAdapter.Transaction = positionCommentTableAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)positionCommentTableAdapter).DeleteCommand.Transaction = positionCommentTableAdapter.Transaction;
                // The delete parameter is looked up by name, and its value is set by late binding
                // to the database form of positionId, through a member whose name comes from
                // StringTable.
                NewLateBinding.LateSetComplex(((AdapterBase)positionCommentTableAdapter).DeleteCommand.Parameters[StringTable.aCb()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(positionId) }, null, null, false, true);
                ((AdapterBase)positionCommentTableAdapter).DeleteCommand.ExecuteNonQuery();
                positionCommentTableAdapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                positionCommentTableAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aCC(), ex);
            }
        }

        /// <summary>
        /// Fills a new dataset with the adapter's select, filtered by the parameter named abZ(),
        /// the same name InsertRecord gives the freshly generated record id. A warning naming this
        /// class is logged on every call before the query runs.
        /// </summary>
        public static G LoadRecords(Guid id)
        {
            Log.WarnFormat(StringTable.ue(), typeof(LedgerService).Name);
            try
            {
                BudgetAdapter positionCommentTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                G dataset = new G();
                positionCommentTableAdapter.DataAdapter.SelectCommand = ((AdapterBase)positionCommentTableAdapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(positionCommentTableAdapter.DataAdapter.SelectCommand, StringTable.abZ(), RecordHelper.ToDbValue(id));
                positionCommentTableAdapter.DataAdapter.Fill(dataset);
                return dataset;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aCc(), ex);
            }
        }

        /// <summary>
        /// Same query shape as LoadRecords but filtered by the abY() parameter, which InsertRecord
        /// fills from its contractId argument, so it returns every record stored under that id.
        /// With fillSignatures true the result also holds three computed rows in the Added state,
        /// and RecalculateRows may already have deleted records and updated entries in the
        /// database.
        /// </summary>
        public static G LoadSynced(Guid id, bool fillSignatures = false)
        {
            try
            {
                BudgetAdapter positionCommentTableAdapter = new BudgetAdapter(ref DbConnectionManager.Connection);
                G dataset = new G();
                positionCommentTableAdapter.DataAdapter.SelectCommand = positionCommentTableAdapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(positionCommentTableAdapter.DataAdapter.SelectCommand, StringTable.abY(), RecordHelper.ToDbValue(id));
                positionCommentTableAdapter.DataAdapter.Fill(dataset);
                if (fillSignatures)
                {
                    AddSummaryRows(id, dataset);
                }
                return dataset;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aCc(), ex);
            }
        }

        /// <summary>
        /// Has no try/catch, so lookup failures, including an empty contract.A or an empty result
        /// read through [0], reach the caller unwrapped. contract.A[0].A is both the key for
        /// LoadSynced and the signatureId passed on, while the id from ProcedureService selects the
        /// ownership type.
        /// </summary>
        public static void SyncDocument(RecordBatch contract)
        {
            // The first row of the ProcedureService result supplies the id that AddMissingEntries
            // compares with the ownership-type Guids.
            Guid contractId = ProcedureService.LoadByIdentifier(contract.A[0].B).A[0].a;
            G positionComments = LoadSynced(contract.A[0].A, false);
            AddMissingEntries(contractId, contract.A[0].A, positionComments);
            // Reloaded because CreateEntry inserted records under the same id, and the A.G check
            // and the linking below must see them.
            positionComments = LoadSynced(contract.A[0].A, false);
            ItemDataSet.ero expectedSignatureRoles = TransactionalRowStore.FetchByOwner(contractId).A;
            // When A.G is 0 after the reload, every entry of the owner with B false gets a record
            // through InsertRecord.
            if (positionComments.A.G == 0)
            {
                foreach (ItemDataSet.ItemRow item in expectedSignatureRoles)
                {
                    if (!item.B)
                    {
                        InsertRecord(contract.A[0].A, item.A, StringTable.ao());
                    }
                }
            }
            // Linking needs both the entries and the loaded records, since an entry is linked only
            // when some record's B equals its A.
            LinkExpectedEntries(expectedSignatureRoles, contract.A[0].A, positionComments);
        }

        /// <summary>
        /// Runs LinkSourceEntry first and then LinkEntryByCode for a fixed series of cost-item
        /// names, all under the group code Uy(); each call stands alone, and a name with no
        /// matching entry and record is skipped.
        /// </summary>
        private static void LinkExpectedEntries(ItemDataSet.ero expectedSignatureRoleEntities, Guid signatureId, G positionComments)
        {
            LinkSourceEntry(expectedSignatureRoleEntities, positionComments, signatureId);
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.b), StringTable.Uy(), StringTable.aCD());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.e), StringTable.Uy(), StringTable.aCd());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.o), StringTable.Uy(), StringTable.aCE());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.A), StringTable.Uy(), StringTable.aCe());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.D), StringTable.Uy(), StringTable.aCF());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.A), StringTable.Uy(), StringTable.aCe());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.A), StringTable.Uy(), StringTable.aCe());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.g), StringTable.Uy(), StringTable.aCf());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.J), StringTable.Uy(), StringTable.aCG());
            LinkEntryByCode(expectedSignatureRoleEntities, positionComments, signatureId, RecordHelper.GetCostItemName(RecordHelper.j.d), StringTable.Uy(), StringTable.aCg());
        }

        /// <summary>
        /// Picks the first entry whose name b equals positionCode exactly (CompareString with
        /// textCompare false is a binary, case-sensitive compare) and that has at least one record
        /// whose B equals the entry's A. It then takes the first group under signatureCode whose
        /// GroupName equals commentCode; a missing entry or group means no link.
        /// </summary>
        private static void LinkEntryByCode(ItemDataSet.ero expectedSignatureRoleEntities, G positionComments, Guid signatureId, string positionCode, string signatureCode, string commentCode)
        {
            ItemDataSet.ItemRow expectedSignatureRoleEntity = expectedSignatureRoleEntities.FirstOrDefault(item => positionComments.A.Any(row => row.B == item.A) && Operators.CompareString(item.b, positionCode, false) == 0);
            if (expectedSignatureRoleEntity != null)
            {
                AccountDataSet.GroupRow commentTypeRow = global::AppointmentSync.RecordRepository.LoadByCode(signatureCode).Groups.FirstOrDefault(group => Operators.CompareString(group.GroupName, commentCode, false) == 0);
                EnsureLink(expectedSignatureRoleEntity, commentTypeRow, signatureId, StringTable.Uy());
            }
        }

        /// <summary>
        /// Handles the entry named after j.n. Under group code CachedString971() it looks for a
        /// group named like the entry itself; when none exists it creates that group and links it
        /// at once, otherwise EnsureLink adds the link only if it is missing. Two further groups
        /// with fixed names are then linked the same way when present.
        /// </summary>
        private static void LinkSourceEntry(ItemDataSet.ero expectedSignatureRoleEntities, G positionComments, Guid signatureId)
        {
            ItemDataSet.ItemRow sourceEntry = expectedSignatureRoleEntities.FirstOrDefault(item => positionComments.A.Any(row => row.B == item.A) && Operators.CompareString(item.b, RecordHelper.GetCostItemName(RecordHelper.j.n), false) == 0);
            if (sourceEntry != null)
            {
                AccountDataSet.GroupRow t = global::AppointmentSync.RecordRepository.LoadByCode(StringTable.CachedString971()).Groups.FirstOrDefault(group => Operators.CompareString(group.GroupName, sourceEntry.b, false) == 0);
                if (t == null)
                {
                    LinkStore.InsertLink(sourceEntry.A, global::AppointmentSync.RecordRepository.InsertRecord(sourceEntry.b, StringTable.CachedString971()));
                }
                else
                {
                    EnsureLink(sourceEntry, t, signatureId, StringTable.CachedString971());
                }
                AccountDataSet.GroupRow t2 = global::AppointmentSync.RecordRepository.LoadByCode(StringTable.CachedString971()).Groups.FirstOrDefault(group => Operators.CompareString(group.GroupName, StringTable.ccp(), false) == 0);
                AccountDataSet.GroupRow t3 = global::AppointmentSync.RecordRepository.LoadByCode(StringTable.CachedString971()).Groups.FirstOrDefault(group => Operators.CompareString(group.GroupName, StringTable.cYK(), false) == 0);
                EnsureLink(sourceEntry, t2, signatureId, StringTable.CachedString971());
                EnsureLink(sourceEntry, t3, signatureId, StringTable.CachedString971());
            }
        }

        /// <summary>
        /// Does nothing when commentType is null. Otherwise it inserts a link from the entry's A to
        /// the group's GroupId only if the links loaded for that entry, signatureId and requestText
        /// have no a equal to GroupId, so a repeated call does not add a second copy of a link it
        /// finds.
        /// </summary>
        private static void EnsureLink(ItemDataSet.ItemRow expectedSignatureRoleEntity, AccountDataSet.GroupRow commentType, Guid signatureId, string requestText)
        {
            if (commentType != null && !LinkStore.LoadFilteredLinks(expectedSignatureRoleEntity.A, signatureId, requestText, false).A.Any(link => link.a == commentType.GroupId))
            {
                LinkStore.InsertLink(expectedSignatureRoleEntity.A, commentType.GroupId);
            }
        }

        /// <summary>
        /// RecalculateRows runs first, so null amounts are zero and unmapped rows are gone before
        /// ComputeTotals sums the table. The three rows are appended only after the totals are
        /// taken, so they never count toward their own values. Each row's A from AddEntryRow is
        /// replaced with a fixed Guid parsed from StringTable; new Guid throws FormatException if
        /// that text is not a Guid.
        /// </summary>
        private static void AddSummaryRows(Guid contractId, G positionComments)
        {
            RecalculateRows(positionComments);
            Hashtable totals = ComputeTotals(positionComments);
            G.ValueRecord firstRow = AddEntryRow(positionComments);
            firstRow.a = contractId;
            firstRow.A = new Guid(StringTable.aCH());
            firstRow.E = 1L;
            firstRow.d = RecordHelper.GetCashFlowItemName(RecordHelper.CashFlowItem.B);
            firstRow.B = Guid.Empty;
            // The first row takes the totals computed under filter aCM() and the second those
            // under aCn(); in both, c comes from expression aCN(), b from aCl() and C from aCm(),
            // matching the keys ComputeTotals stores.
            firstRow.c = Conversions.ToDecimal(totals[StringTable.aCh()]);
            firstRow.b = Conversions.ToDecimal(totals[StringTable.aCI()]);
            firstRow.C = Conversions.ToDecimal(totals[StringTable.aCi()]);
            firstRow.f = true;
            firstRow.e = false;
            G.ValueRecord secondRow = AddEntryRow(positionComments);
            secondRow.a = contractId;
            secondRow.A = new Guid(StringTable.aCJ());
            secondRow.E = 2L;
            secondRow.d = RecordHelper.GetCashFlowItemName(RecordHelper.CashFlowItem.B);
            secondRow.B = Guid.Empty;
            secondRow.c = Conversions.ToDecimal(totals[StringTable.aCj()]);
            secondRow.b = Conversions.ToDecimal(totals[StringTable.aCK()]);
            secondRow.C = Conversions.ToDecimal(totals[StringTable.aCk()]);
            secondRow.f = true;
            secondRow.e = false;
            G.ValueRecord thirdRow = AddEntryRow(positionComments);
            thirdRow.a = contractId;
            thirdRow.A = new Guid(StringTable.aCL());
            // E of 4 makes ToXmlNode wrap this row's values, since its flag is true whenever E
            // equals 4.
            thirdRow.E = 4L;
            thirdRow.d = RecordHelper.GetCashFlowItemName(RecordHelper.CashFlowItem.b);
            thirdRow.B = Guid.Empty;
            // Each field is the first row's value minus the second's, taken from the same totals:
            // with c totals of 100 and 30, the third row's c is 70, and a negative difference is
            // kept as it is.
            thirdRow.c = decimal.Subtract(Conversions.ToDecimal(totals[StringTable.aCh()]), Conversions.ToDecimal(totals[StringTable.aCj()]));
            thirdRow.b = decimal.Subtract(Conversions.ToDecimal(totals[StringTable.aCI()]), Conversions.ToDecimal(totals[StringTable.aCK()]));
            thirdRow.C = decimal.Subtract(Conversions.ToDecimal(totals[StringTable.aCi()]), Conversions.ToDecimal(totals[StringTable.aCk()]));
            // f true and e false keep these rows out of the entry lookup in RecalculateRows, which
            // only handles rows where both flags are false.
            thirdRow.f = true;
            thirdRow.e = false;
            positionComments.A.A(firstRow);
            positionComments.A.A(secondRow);
            positionComments.A.A(thirdRow);
        }

        /// <summary>
        /// Works on the array from Select(), a snapshot of the rows, so removing rows from r.A.Rows
        /// inside the loop does not disturb the iteration. Field edits only mark loaded rows
        /// Modified, but DeleteRecord and UpdateModified write to the database at once, outside any
        /// transaction of the caller.
        /// </summary>
        public static void RecalculateRows(G r)
        {
            SuppressRebuild = true;
            DataRow[] array = r.A.Select();
            for (int i = 0; i < array.Length; i++)
            {
                G.ValueRecord commentRow = (G.ValueRecord)array[i];
                if (commentRow.I())
                {
                    // Zeroing null amounts here lets ComputeTotals and the subtraction in
                    // AddSummaryRows work on numbers.
                    commentRow.b = decimal.Zero;
                }
                else
                {
                    SuppressRebuild = true;
                }
                if (commentRow.K())
                {
                    commentRow.c = decimal.Zero;
                }
                if (commentRow.J())
                {
                    commentRow.C = decimal.Zero;
                }
                if (commentRow.Q())
                {
                    commentRow.f = false;
                }
                if (commentRow.O())
                {
                    commentRow.e = false;
                }
                // Only rows with both e and f false are checked against their entry; the entry is
                // fetched by the row's B and the first one is used, so a B with no entry throws
                // here.
                if (!commentRow.e && !commentRow.f)
                {
                    ItemDataSet expectedSignatureRoleEntities = TransactionalRowStore.FetchByKey(commentRow.B);
                    ItemDataSet.ItemRow expectedSignatureRoleEntity = expectedSignatureRoleEntities.A[0];
                    // Maps the entry's b through its name in RecordHelper.j to the value of the
                    // CashFlowItem member with the same name; -1 means CashFlowItem has no member
                    // of that name.
                    int index = EnumTitles.FindValueByName(typeof(RecordHelper.CashFlowItem), EnumTitles.GetName(expectedSignatureRoleEntity.b, typeof(RecordHelper.j)));
                    if (index != -1)
                    {
                        // When the mapped value differs from E, both the row and the entry get the
                        // new value and the entry is saved, keeping the two in step.
                        if (index != commentRow.E)
                        {
                            commentRow.E = index;
                            expectedSignatureRoleEntity.a = index;
                            TransactionalRowStore.UpdateModified(expectedSignatureRoleEntities);
                        }
                    }
                    else
                    {
                        // With no CashFlowItem match, the record is deleted in the database by the
                        // row's A and the row leaves the table, so it is absent from the totals.
                        DeleteRecord(commentRow.A);
                        r.A.Rows.Remove(commentRow);
                    }
                }
            }
        }

        /// <summary>
        /// Chooses one kind list by matching positionId against ownership-type Guids and creates an
        /// entry for each kind unless some row has d equal to that kind's name and e false. The
        /// type sets here are wider than GetRowsForKind's: C, Primary, d and D appear only here. An
        /// id matching no type creates nothing, and entries created before a failure stay in the
        /// database.
        /// </summary>
        private static void AddMissingEntries(Guid positionId, Guid signatureId, G comments)
        {
            if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.A) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C))
            {
                foreach (int num in GroupOneKinds)
                {
                    RecordHelper.j kind = (RecordHelper.j)num;
                    // kind is declared inside the loop, so each lambda sees its own value; Any
                    // runs immediately in any case.
                    if (!comments.A.Any(row => Operators.CompareString(row.d, RecordHelper.GetCostItemName(kind), false) == 0 && !row.e))
                    {
                        CreateEntry(kind, positionId, signatureId);
                    }
                }
                // Each branch returns, so only one list is applied.
                return;
            }
            if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.b) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.d))
            {
                foreach (int num2 in GroupTwoKinds)
                {
                    RecordHelper.j kind = (RecordHelper.j)num2;
                    if (!comments.A.Any(row => Operators.CompareString(row.d, RecordHelper.GetCostItemName(kind), false) == 0 && !row.e))
                    {
                        CreateEntry(kind, positionId, signatureId);
                    }
                }
                return;
            }
            if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.B) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
            {
                foreach (int num3 in GroupThreeKinds)
                {
                    RecordHelper.j kind = (RecordHelper.j)num3;
                    if (!comments.A.Any(row => Operators.CompareString(row.d, RecordHelper.GetCostItemName(kind), false) == 0 && !row.e))
                    {
                        CreateEntry(kind, positionId, signatureId);
                    }
                }
                return;
            }
            if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e))
            {
                foreach (int num4 in GroupFourKinds)
                {
                    RecordHelper.j kind = (RecordHelper.j)num4;
                    if (!comments.A.Any(row => Operators.CompareString(row.d, RecordHelper.GetCostItemName(kind), false) == 0 && !row.e))
                    {
                        CreateEntry(kind, positionId, signatureId);
                    }
                }
                return;
            }
            if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
            {
                foreach (int num5 in GroupFiveKinds)
                {
                    RecordHelper.j kind = (RecordHelper.j)num5;
                    if (!comments.A.Any(row => Operators.CompareString(row.d, RecordHelper.GetCostItemName(kind), false) == 0 && !row.e))
                    {
                        CreateEntry(kind, positionId, signatureId);
                    }
                }
            }
        }

        /// <summary>
        /// Stores one new entry with B false, code a and name b taken from the kind, and owner C,
        /// then records it with InsertRecord. signatureId goes into the slot LoadSynced filters on
        /// and the new entry id into the positionId slot, which is what lets SyncDocument's reload
        /// find it.
        /// </summary>
        private static void CreateEntry(RecordHelper.j roleNameId, Guid contractId, Guid signatureId)
        {
            ItemDataSet expectedSignatureRoleEntities = new ItemDataSet();
            ItemDataSet.ItemRow expectedSignatureRoleEntity = TransactionalRowStore.CreateRowWithId(expectedSignatureRoleEntities);
            expectedSignatureRoleEntity.B = false;
            expectedSignatureRoleEntity.a = RecordHelper.GetCostItemCode(roleNameId);
            expectedSignatureRoleEntity.b = RecordHelper.GetCostItemName(roleNameId);
            expectedSignatureRoleEntity.C = contractId;
            expectedSignatureRoleEntities.A.A(expectedSignatureRoleEntity);
            Guid expectedSignatureRoleEntityId = TransactionalRowStore.InsertAdded(expectedSignatureRoleEntities);
            InsertRecord(signatureId, expectedSignatureRoleEntityId, StringTable.ao());
        }

        /// <summary>
        /// Builds an in-memory dataset without querying G records. When A.c is not 0 it makes one
        /// row per entry with B false, copying a to E, b to d and A to B; otherwise it makes one
        /// row per kind from the list chosen by owner type, with a and B empty. An unmatched type
        /// with no entries gives an empty dataset. The rows are in the Added state, so
        /// SaveAddedRows would insert them.
        /// </summary>
        public static G GetRowsForKind(Guid contractId)
        {
            G comments = new G();
            ItemDataSet expectedSignatureRoleEntities = TransactionalRowStore.FetchByOwner(contractId);
            if (expectedSignatureRoleEntities.A.c == 0)
            {
                int[] roleNameIds = null;
                Guid positionId = contractId;
                if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.A))
                {
                    roleNameIds = GroupOneKinds;
                }
                else if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.b))
                {
                    roleNameIds = GroupTwoKinds;
                }
                else if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.B))
                {
                    roleNameIds = GroupThreeKinds;
                }
                else if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
                {
                    roleNameIds = GroupFiveKinds;
                }
                else if (positionId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e))
                {
                    roleNameIds = GroupFourKinds;
                }
                if (roleNameIds != null)
                {
                    foreach (int num in roleNameIds)
                    {
                        RecordHelper.j roleNameId = (RecordHelper.j)num;
                        G.ValueRecord row = AddEntryRow(comments);
                        row.a = Guid.Empty;
                        row.E = RecordHelper.GetCostItemCode(roleNameId);
                        row.d = RecordHelper.GetCostItemName(roleNameId);
                        row.B = Guid.Empty;
                        comments.A.A(row);
                    }
                }
            }
            else
            {
                foreach (ItemDataSet.ItemRow item in expectedSignatureRoleEntities.A)
                {
                    if (!item.B)
                    {
                        G.ValueRecord row2 = AddEntryRow(comments);
                        row2.a = Guid.Empty;
                        row2.E = item.a;
                        row2.d = item.b;
                        row2.B = item.A;
                        comments.A.A(row2);
                    }
                }
            }
            return comments;
        }

        private static double ToDouble(object value)
        {
            double result;
            // DataTable.Compute returns DBNull when no rows match the filter, so an empty table or
            // filter gives 0.0 instead of a conversion error.
            if (value == DBNull.Value || value == null)
            {
                result = 0.0;
            }
            else
            {
                result = Conversions.ToDouble(value);
            }
            return result;
        }

        /// <summary>
        /// Evaluates three aggregate expressions (aCl, aCm, aCN) under each of two filters (aCM,
        /// aCn) and stores the six doubles under distinct keys; Hashtable.Add throws if two keys
        /// are equal. AddSummaryRows reads the values back through Conversions.ToDecimal.
        /// </summary>
        public static Hashtable ComputeTotals(G r)
        {
            Hashtable hashtable = new Hashtable();
            hashtable.Add(StringTable.aCI(), ToDouble(r.A.Compute(StringTable.aCl(), StringTable.aCM())));
            hashtable.Add(StringTable.aCi(), ToDouble(r.A.Compute(StringTable.aCm(), StringTable.aCM())));
            hashtable.Add(StringTable.aCh(), ToDouble(r.A.Compute(StringTable.aCN(), StringTable.aCM())));
            hashtable.Add(StringTable.aCK(), ToDouble(r.A.Compute(StringTable.aCl(), StringTable.aCn())));
            hashtable.Add(StringTable.aCk(), ToDouble(r.A.Compute(StringTable.aCm(), StringTable.aCn())));
            hashtable.Add(StringTable.aCj(), ToDouble(r.A.Compute(StringTable.aCN(), StringTable.aCn())));
            return hashtable;
        }

        /// <summary>
        /// Returns null for a null row; otherwise an element named rootName with five children in
        /// fixed order: the name d, the amounts b, c and C, and D. flag is true for E equal to 4 or
        /// for f true with Q() false, and then every text is wrapped between aCO() and aCo(), while
        /// null amounts get aCp() instead of the LocalText511() text used otherwise.
        /// </summary>
        public static XmlNode ToXmlNode(G.ValueRecord r, XmlDocument xmlDocument, string rootName = "item")
        {
            if (r == null)
            {
                return null;
            }
            bool flag = r.E == 4L || (!r.Q() && r.f);
            XmlElement itemElement = xmlDocument.CreateElement(rootName);
            XmlNode titleElement = xmlDocument.CreateElement(StringTable.Ks());
            titleElement.InnerText = Interaction.IIf(flag, StringTable.aCO() + r.d + StringTable.aCo(), r.d).ToString();
            itemElement.AppendChild(titleElement);
            titleElement = xmlDocument.CreateElement(StringTable.aCP());
            // When I(), K() or J() is true, b, c or C was null, and that amount field shows
            // placeholder text instead of a number.
            if (r.I())
            {
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCp(), StringTable.LocalText511()).ToString();
            }
            else
            {
                // Interaction.IIf evaluates both of its arguments before choosing, so
                // DecimalToText runs twice whichever branch is used.
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCO() + CommonHelpers.DecimalToText(r.b) + StringTable.aCo(), CommonHelpers.DecimalToText(r.b)).ToString();
            }
            itemElement.AppendChild(titleElement);
            titleElement = xmlDocument.CreateElement(StringTable.aCQ());
            if (r.K())
            {
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCp(), StringTable.LocalText511()).ToString();
            }
            else
            {
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCO() + CommonHelpers.DecimalToText(r.c) + StringTable.aCo(), CommonHelpers.DecimalToText(r.c)).ToString();
            }
            itemElement.AppendChild(titleElement);
            titleElement = xmlDocument.CreateElement(StringTable.aCq());
            if (r.J())
            {
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCp(), StringTable.LocalText511()).ToString();
            }
            else
            {
                titleElement.InnerText = Interaction.IIf(flag, StringTable.aCO() + CommonHelpers.DecimalToText(r.C) + StringTable.aCo(), CommonHelpers.DecimalToText(r.C)).ToString();
            }
            itemElement.AppendChild(titleElement);
            titleElement = xmlDocument.CreateElement(StringTable.vw());
            // D is written the same way as d, wrapped when flag is true.
            titleElement.InnerText = Interaction.IIf(flag, StringTable.aCO() + r.D + StringTable.aCo(), r.D).ToString();
            itemElement.AppendChild(titleElement);
            return itemElement;
        }
    }
}
