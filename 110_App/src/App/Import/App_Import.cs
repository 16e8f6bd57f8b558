/*
 * Imports externally read records into new DebtAccount item rows and drives that import from a
 * dialog. ReportRunner opens an EnterpriseSession and lets the user pick a mode, a date and a
 * group. For the chosen mode it pairs a record reader from SetReaderMode with one ImporterBase
 * writer. ReadWorker pulls records and hands each to the writer's Import, while ReadRows shows a
 * modal progress dialog and PrepareForm can pause or cancel the loop through the shared
 * resumeEvent. Each writer validates a record against rows loaded in its constructor, fills a row
 * in outputData and advances rowSequence; Finish inserts the gathered rows and logs the counts.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Access;
using App.Adapters2;
using App.Appointments;
using App.Core2;
using App.Csv;
using App.Data4;
using App.Processing;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Import
{
    /// <summary>
    /// Writes one row per accepted record into the cash-assets group. For records in the Percent100
    /// mode it links the row to a matching bank contact and checks the linked account entry against
    /// balanceDate.
    /// </summary>
    [ComVisible(true)]
    public class LateFeeWriter : ImporterBase
    {
        /// <summary>
        /// rowSequence starts from ReadLastSequence, and lookupData holds the cash-assets rows
        /// already stored so that repeats can be found. The procedure key comes from the first row
        /// returned for ownerId, and both entries and contacts are loaded for that key; the contact
        /// load also takes a fixed filter from StringTable.
        /// </summary>
        public LateFeeWriter(Guid ownerId, DateTime date) : base(ownerId)
        {
            this.balanceDate = date;
            this.rowSequence = ReadLastSequence();
            this.lookupData = RecordRepository2.LoadMatching(ownerId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets));
            this.outputData = new DebtAccount();
            Guid procedureKey = ProcedureService.LoadByIdentifier(ownerId).A[0].B;
            this.entries = EntryRepository.LoadById(procedureKey, null);
            this.contacts = AddressRepository.LoadByIdWithFilter(procedureKey, StringTable.dHf());
        }

        /// <summary>
        /// Rows are inserted only when ae of the output table is above zero, so a run where every
        /// record failed validation writes nothing to the repository; the three counts are logged
        /// in either case.
        /// </summary>
        public override void Finish()
        {
            if (((DebtAccount)outputData).A.ae > 0)
            {
                RecordRepository2.InsertRecords((DebtAccount)outputData, null);
            }
            messageLog.AppendLine(StringTable.dHB() + GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dHb() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dgV() + ((DebtAccount)outputData).A.ae.ToString());
        }

        public override void Import(IRecordSource record)
        {
            ProcessRecord(record);
        }

        /// <summary>
        /// The processed count rises before validation, so it includes rejected records.
        /// rowSequence rises only after a row is added, so accepted rows get consecutive numbers:
        /// if it starts at 40, three accepted records among five get 40, 41 and 42.
        /// </summary>
        public void ProcessRecord(IRecordSource record)
        {
            SetProcessedCount(checked(GetProcessedCount() + 1));
            if (Validate((IRecordLinks)record))
            {
                DebtAccount.ItemListRow newrow = RecordRepository2.CreateRecord((DebtAccount)outputData);
                newrow.b = rowSequence;
                newrow.a = clientId;
                newrow.B = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets);
                newrow.C = record.GetInstance();
                newrow.K = record.Amount();
                newrow.h = record.Note();
                IRecordLinks m = (IRecordLinks)record;
                // The mode decides the link data: Fit sets l to 0, Percent100 looks up the contact
                // and sets L and l to 1, and any other mode leaves L and l as CreateRecord made
                // them.
                ZoomLevel mode = m.GetRecord();
                if (mode != ZoomLevel.Fit)
                {
                    if (mode == ZoomLevel.Percent100)
                    {
                        // The contact is found with the same filter Validate used, and GetValue(0)
                        // takes the first match; Validate has already rejected non-Fit records
                        // with no matching contact.
                        BankContactCollection.ContactRow operation = (BankContactCollection.ContactRow)contacts.A.Select(string.Format(StringTable.dHG(), m.GetLinkedEntry().b().c(), m.GetLinkedEntry().b().B()))
                            .GetValue(0);
                        // When more than one entry refers to this contact's A, for example two
                        // entries, the contact's b is added to the note; with a single entry the
                        // note is left as it is.
                        if (entries.A.Select(string.Format(StringTable.dHg(), operation.A.ToString(StringTable.Ly()))).Length > 1)
                        {
                            DebtAccount.ItemListRow newrow2 = newrow;
                            newrow2.h += string.Format(StringTable.dHH(), operation.b);
                        }
                        DebtAccount.ItemListRow newrow3 = newrow;
                        // The appended text is formatted from the note as it stands at this point,
                        // plus the mode and the group name, so the earlier note ends up both at
                        // the start and inside the added part.
                        newrow3.h += string.Format(StringTable.dHh(), newrow.h, m.GetRecord(), m.GroupName());
                        newrow.L = operation.A;
                        newrow.l = 1;
                    }
                }
                else
                {
                    newrow.l = 0;
                }
                // These fixed values fill the rest of the row for every accepted record, whatever
                // its mode.
                newrow.k = StringTable.CachedString993();
                newrow.E = 0.0;
                newrow.e = 0.0;
                newrow.F = 0.0;
                newrow.f = 0.0;
                newrow.G = false;
                newrow.g = false;
                newrow.H = false;
                newrow.o = false;
                newrow.J = false;
                newrow.m = false;
                newrow.p = 0;
                ((DebtAccount)outputData).A.A(newrow);
                int num = rowSequence;
                rowSequence = checked(num + 1);
            }
        }

        /// <summary>
        /// Returns whether a record may be written and adds its messages to messageLog. Fit-mode
        /// records are checked only against lookupData and the sign of the amount. All other modes
        /// must resolve to a contact and an account entry, pass the date check and not repeat an
        /// instance already in lookupData.
        /// </summary>
        private bool Validate(IRecordLinks links)
        {
            StringBuilder stringBuilder = new StringBuilder();
            AccountSet.AccountEntry entry = null;
            bool result = true;
            if (links.GetRecord() == ZoomLevel.Fit)
            {
                // The filter string is fixed, so once lookupData holds any matching row, every Fit
                // record in this run is rejected; rows added to outputData during the run are not
                // part of lookupData and do not count.
                if (((DebtAccount)lookupData).A.Select(StringTable.dHI()).Length > 0)
                {
                    messageLog.AppendLine(StringTable.dHi());
                    base.SetErrorCount(checked(GetErrorCount() + 1));
                    result = false;
                }
                else if (((IRecordSource)links).Amount() < 0.0)
                {
                    // A negative Fit amount is logged and rejected; this path leaves the error
                    // count unchanged.
                    messageLog.AppendLine(StringTable.dHJ());
                    result = false;
                }
                else
                {
                    result = true;
                }
            }
            else
            {
                // The builder starts with a header naming the linked entry, so the messages
                // appended below belong to this record; it reaches messageLog only at the end of
                // this branch.
                stringBuilder.AppendFormat(StringTable.dHj(), links.GetLinkedEntry().B(), links.GetLinkedEntry().b().A());
                if (contacts.A.Select(string.Format(StringTable.dHG(), links.GetLinkedEntry().b().c(), links.GetLinkedEntry().b().B())).Length == 0)
                {
                    stringBuilder.Append(StringTable.dHK());
                    result = false;
                }
                else
                {
                    BankContactCollection.ContactRow operation = (BankContactCollection.ContactRow)contacts.A.Select(string.Format(StringTable.dHG(), links.GetLinkedEntry().b().c(), links.GetLinkedEntry().b().B())).GetValue(0);
                    // Both lookups must succeed: first a contact matched on the linked entry's c
                    // and B, then an entry matching the linked entry's B and the contact's A.
                    // Failing either gives the same message and a false result, and entry stays
                    // null, which the short-circuit on result keeps from being read.
                    if (entries.A.Select(string.Format(StringTable.dHk(), links.GetLinkedEntry().B(), operation.A)).Length == 0)
                    {
                        stringBuilder.Append(StringTable.dHK());
                        result = false;
                    }
                    else
                    {
                        entry = (AccountSet.AccountEntry)entries.A.Select(string.Format(StringTable.dHk(), links.GetLinkedEntry().B(), operation.A)).GetValue(0);
                    }
                }
                // The entry is rejected when its F flag is set and balanceDate is later than its f
                // date. With f on the 10th and balanceDate on the 11th it fails; on the same day
                // it passes, because Compare then returns zero.
                if (result && entry.F && DateTime.Compare(balanceDate, entry.f) > 0)
                {
                    stringBuilder.AppendFormat(StringTable.dHL(), entry.f.ToShortDateString());
                    result = false;
                }
                // A repeated instance clears the builder first, so only the repeat message is
                // logged for that record, without the header.
                if (result && ((DebtAccount)lookupData).A.Select(string.Format(StringTable.dHl(), ((IRecordSource)links).GetInstance())).Length > 0)
                {
                    stringBuilder.Remove(0, stringBuilder.Length);
                    stringBuilder.AppendFormat(StringTable.dHM());
                    result = false;
                }
                // A negative amount here only adds a message; result stays true and the row is
                // still written.
                if (result && ((IRecordSource)links).Amount() < 0.0)
                {
                    stringBuilder.AppendFormat(StringTable.dHm());
                }
                // The error count rises at most once per record, however many checks failed.
                if (!result)
                {
                    base.SetErrorCount(checked(GetErrorCount() + 1));
                }
                messageLog.AppendLine(stringBuilder.ToString());
            }
            return result;
        }

        /// <summary>
        /// Compared with an entry's f date in Validate; set once from the constructor's date.
        /// </summary>
        private DateTime balanceDate;

        /// <summary>
        /// Account entries for the procedure key, searched with Select in both Validate and
        /// ProcessRecord.
        /// </summary>
        private AccountSet entries;

        /// <summary>
        /// Bank contacts for the procedure key, matched on the linked entry's c and B.
        /// </summary>
        private BankContactCollection contacts;
    }
}
namespace App.Import
{
    /// <summary>
    /// Writes one row per accepted record into groupId, with a fixed instance value from
    /// StringTable instead of the record's own.
    /// </summary>
    [ComVisible(true)]
    public class NegativeBalanceWriter : ImporterBase
    {
        /// <summary>
        /// lookupData is limited to the rows of groupId, so the check in ValidateBalance looks only
        /// at that group.
        /// </summary>
        public NegativeBalanceWriter(Guid ownerId, Guid groupId) : base(ownerId)
        {
            this.groupId = groupId;
            this.rowSequence = ReadLastSequence();
            this.lookupData = RecordRepository2.LoadMatching(ownerId, groupId);
            this.outputData = new DebtAccount();
        }

        public override void Finish()
        {
            if (((DebtAccount)outputData).A.ae > 0)
            {
                RecordRepository2.InsertRecords((DebtAccount)outputData, null);
            }
            messageLog.AppendLine(StringTable.dgU() + GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dgu() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dgV() + ((DebtAccount)outputData).A.ae.ToString());
        }

        public override void Import(IRecordSource record)
        {
            ProcessRecord(record);
        }

        /// <summary>
        /// Counts, validates, fills, adds and then advances rowSequence. The instance C is a fixed
        /// StringTable value, the same one RunNegativeBalanceImport passes to ReadRows as its
        /// title, so all rows of a run share it.
        /// </summary>
        public void ProcessRecord(IRecordSource record)
        {
            SetProcessedCount(checked(GetProcessedCount() + 1));
            if (ValidateBalance(record))
            {
                DebtAccount.ItemListRow newrow = RecordRepository2.CreateRecord((DebtAccount)outputData);
                newrow.b = rowSequence;
                newrow.a = clientId;
                newrow.B = groupId;
                newrow.C = StringTable.dHN();
                newrow.K = record.Amount();
                newrow.h = record.Note();
                newrow.E = 0.0;
                newrow.e = 0.0;
                newrow.F = 0.0;
                newrow.f = 0.0;
                newrow.G = false;
                newrow.g = false;
                newrow.H = false;
                newrow.o = false;
                newrow.J = false;
                newrow.m = false;
                newrow.p = 0;
                ((DebtAccount)outputData).A.A(newrow);
                int num = rowSequence;
                rowSequence = checked(num + 1);
            }
        }

        /// <summary>
        /// Records with a negative amount are rejected first, and the lookupData check runs only
        /// for records that pass, so a record adds at most one to the error count. Because the
        /// filter is fixed, a single matching row in lookupData rejects every record of the run.
        /// </summary>
        public bool ValidateBalance(IRecordSource record)
        {
            StringBuilder stringBuilder = new StringBuilder();
            bool result = true;
            if (record.Amount() < 0.0)
            {
                stringBuilder.Append(StringTable.dHn());
                result = false;
            }
            if (result && ((DebtAccount)lookupData).A.Select(StringTable.dHO()).Length > 0)
            {
                stringBuilder.Append(StringTable.dgx());
                stringBuilder.Append(StringTable.dHo());
                result = false;
            }
            if (!result)
            {
                base.SetErrorCount(checked(GetErrorCount() + 1));
            }
            messageLog.AppendLine(stringBuilder.ToString());
            return result;
        }

        private Guid groupId;
    }
}
namespace App.Import
{
    /// <summary>
    /// Writes rows that carry the item's amount, volume, year, quantity and comment into groupId.
    /// It can be limited to records whose unit matches a definition's title.
    /// </summary>
    [ComVisible(true)]
    public class RecordWriter : ImporterBase
    {
        /// <summary>
        /// lookupData here comes from LoadByKey for the owner and is not limited to one group.
        /// </summary>
        public RecordWriter(Guid ownerId, Guid groupId, ITextProvider definition) : base(ownerId)
        {
            this.lookupData = RecordRepository2.LoadByKey(ownerId);
            this.outputData = new DebtAccount();
            this.groupId = groupId;
            this.rowSequence = ReadLastSequence();
            this.definition = definition;
        }

        /// <summary>
        /// Changing Definition between records changes which later records Import passes on.
        /// </summary>
        public ITextProvider Definition
        {
            get
            {
                return definition;
            }
            set
            {
                definition = value;
            }
        }

        /// <summary>
        /// With no definition every record is processed; otherwise only records whose Unit equals
        /// the definition's title in a case-sensitive compare, and skipped records are not counted.
        /// Every record must also be an IRecordInfo, as the cast requires.
        /// </summary>
        public override void Import(IRecordSource record)
        {
            if (Information.IsNothing(definition) || Operators.CompareString(((IRecordInfo)record).Unit(), definition.GetTitle(), false) == 0)
            {
                ProcessItem((IRecordInfo)record);
            }
        }

        public void ProcessItem(IRecordInfo item)
        {
            SetProcessedCount(checked(base.GetProcessedCount() + 1));
            if (this.ValidateItem(item))
            {
                DebtAccount.ItemListRow newrow = RecordRepository2.CreateRecord((DebtAccount)outputData);
                newrow.b = rowSequence;
                newrow.a = clientId;
                newrow.B = groupId;
                newrow.c = item.Parent();
                newrow.C = item.GetInstance();
                newrow.E = item.Amount();
                newrow.e = item.Volume();
                // The year is set only when MeasuredOn is not DateTime.MinValue, so an unset date
                // leaves D as CreateRecord made it; a date in 2019 yields the short 2019 through
                // its text form.
                if (DateTime.Compare(item.MeasuredOn(), DateTime.MinValue) != 0)
                {
                    newrow.D = Conversions.ToShort(item.MeasuredOn().Year.ToString());
                }
                newrow.d = item.Quantity();
                newrow.k = item.Comment();
                // O is true when copies equal quantity or coefficient equals amount, by exact
                // equality; 3 copies with a quantity of 3 give true even when the other pair
                // differs.
                newrow.O = (item.Copies() == item.Quantity() || item.Coefficient() == item.Amount());
                // The note carries the moment of import in long form, so importing the same data
                // twice gives different notes.
                newrow.h = string.Format(StringTable.dHP(), item.Note(), CommonHelpers.FormatDate(DateTime.Now, CommonHelpers.DateMode.Long));
                newrow.F = 0.0;
                newrow.f = 0.0;
                newrow.G = false;
                newrow.g = false;
                newrow.H = false;
                newrow.K = 0.0;
                // o is true in this writer, while LateFeeWriter, NegativeBalanceWriter and
                // MinimalWriter set it to false.
                newrow.o = true;
                newrow.J = false;
                newrow.m = false;
                newrow.p = 0;
                ((DebtAccount)outputData).A.A(newrow);
                int num = rowSequence;
                rowSequence = checked(num + 1);
            }
        }

        /// <summary>
        /// Checks a non-empty instance, no row in lookupData matching the parent, and a
        /// non-negative amount, and logs one block per item. The parent check runs even after an
        /// empty instance, so one item can collect both messages, while the error count still rises
        /// only once.
        /// </summary>
        public bool ValidateItem(IRecordInfo item)
        {
            bool result = true;
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.dHp());
            if (Information.IsNothing(item.GetInstance()) || item.GetInstance().Length == 0)
            {
                stringBuilder.Append(StringTable.dHQ());
                result = false;
            }
            else
            {
                stringBuilder.AppendFormat(StringTable.dgX(), item.GetInstance());
            }
            if (item.Parent() != null && item.Parent().Length > 0)
            {
                stringBuilder.AppendFormat(StringTable.dHq(), item.Parent());
            }
            // A null parent is formatted as empty text, so the filter is then built with an empty
            // value.
            if (((DebtAccount)lookupData).A.Select(string.Format(StringTable.dHR(), item.Parent())).Length > 0)
            {
                stringBuilder.Append(StringTable.dHE());
                result = false;
            }
            // The amount is checked only for items still valid, so a negative amount on an item
            // already rejected adds no message.
            if (result && item.Amount() < 0.0)
            {
                stringBuilder.AppendFormat(StringTable.dHr());
                result = false;
            }
            if (!result)
            {
                base.SetErrorCount(checked(GetErrorCount() + 1));
            }
            messageLog.AppendLine(stringBuilder.ToString());
            return result;
        }

        public override void Finish()
        {
            if (((DebtAccount)outputData).A.ae > 0)
            {
                RecordRepository2.InsertRecords((DebtAccount)outputData, null);
            }
            messageLog.AppendLine(StringTable.dHS() + base.GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dHs() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dHT() + ((DebtAccount)outputData).A.ae.ToString());
        }

        private ITextProvider definition;

        private Guid groupId;
    }
}
namespace App.Import
{
    /// <summary>
    /// Writes a row per accepted record with the record's instance, amount and parent, a d of 1 and
    /// a fixed k value from StringTable.
    /// </summary>
    [ComVisible(true)]
    public class MinimalWriter : ImporterBase
    {
        public MinimalWriter(Guid ownerId, Guid groupId) : base(ownerId)
        {
            this.groupId = groupId;
            this.rowSequence = ReadLastSequence();
            this.lookupData = RecordRepository2.LoadByKey(ownerId);
            this.outputData = new DebtAccount();
        }

        public override void Finish()
        {
            if (((DebtAccount)outputData).A.ae > 0)
            {
                RecordRepository2.InsertRecords((DebtAccount)outputData, null);
            }
            messageLog.AppendLine(StringTable.dgU() + GetProcessedCount().ToString());
            messageLog.AppendLine(StringTable.dgu() + GetErrorCount().ToString());
            messageLog.AppendLine(StringTable.dgV() + ((DebtAccount)outputData).A.ae.ToString());
        }

        public override void Import(IRecordSource record)
        {
            ProcessRecord(record);
        }

        /// <summary>
        /// Only E carries the amount here, while K and e are zeroed.
        /// </summary>
        public void ProcessRecord(IRecordSource record)
        {
            SetProcessedCount(checked(GetProcessedCount() + 1));
            if (Validate(record))
            {
                DebtAccount.ItemListRow newrow = RecordRepository2.CreateRecord((DebtAccount)outputData);
                newrow.b = rowSequence;
                newrow.a = clientId;
                newrow.B = groupId;
                newrow.C = record.GetInstance();
                newrow.E = record.Amount();
                newrow.c = record.Parent();
                newrow.h = record.Note();
                newrow.d = 1.0;
                newrow.k = StringTable.CbZ();
                newrow.K = 0.0;
                newrow.e = 0.0;
                newrow.F = 0.0;
                newrow.f = 0.0;
                newrow.G = false;
                newrow.g = false;
                newrow.H = false;
                newrow.o = false;
                newrow.J = false;
                newrow.m = false;
                newrow.p = 0;
                ((DebtAccount)outputData).A.A(newrow);
                int num = rowSequence;
                rowSequence = checked(num + 1);
            }
        }

        /// <summary>
        /// A record without an instance is logged with its parent and rejected. Otherwise its
        /// instance and parent are logged, and it is rejected when lookupData has a row with that
        /// instance. The amount is checked last, only for records still valid, and the ao text is
        /// written to messageLog before each block.
        /// </summary>
        private bool Validate(IRecordSource record)
        {
            StringBuilder stringBuilder = new StringBuilder();
            bool result = true;
            stringBuilder.Append(StringTable.dHt());
            if (Information.IsNothing(record) || Information.IsNothing(record.GetInstance()) || record.GetInstance().Length == 0)
            {
                stringBuilder.AppendFormat(StringTable.dHU(), record.Parent());
                result = false;
            }
            else
            {
                stringBuilder.AppendFormat(StringTable.dHu(), record.GetInstance(), record.Parent());
                if (((DebtAccount)lookupData).A.Select(string.Format(StringTable.dHV(), record.GetInstance())).Length > 0)
                {
                    stringBuilder.Append(StringTable.dHv());
                    result = false;
                }
            }
            if (result && record.Amount() < 0.0)
            {
                stringBuilder.AppendFormat(StringTable.dHW());
                result = false;
            }
            if (!result)
            {
                base.SetErrorCount(checked(GetErrorCount() + 1));
            }
            messageLog.AppendLine(StringTable.ao());
            messageLog.AppendLine(stringBuilder.ToString());
            return result;
        }

        private Guid groupId;
    }
}
namespace App.Import
{
    /// <summary>
    /// Runs one import from start to end on the caller's thread while records are read on a worker
    /// thread; the progress dialog is given this object as its worker.
    /// </summary>
    [ComVisible(true)]
    public class ReportRunner : ReportWorker, IDisposable
    {
        /// <summary>
        /// paused starts false, and owner is kept as the parent for the dialogs, cast to Form when
        /// they are shown.
        /// </summary>
        public ReportRunner(object owner, Guid procedureId)
        {
            this.paused = false;
            this.procedureId = procedureId;
            this.log = new LogFileWriter();
            this.session = new EnterpriseSession();
            this.logger = LogManager.GetLogger(typeof(ReportRunner));
            this.owner = RuntimeHelpers.GetObjectValue(owner);
        }

        /// <summary>
        /// Returns whether the session is open after the attempt; OpenSession swallows its errors,
        /// so a failed open shows only as a false result and lines in the log.
        /// </summary>
        private bool ConnectSession()
        {
            this.OpenSession();
            return this.session.IsOpen();
        }

        /// <summary>
        /// EnterpriseException and any other exception are both caught and logged, the first with
        /// its message and two extra lines, so no error from Open leaves this method.
        /// </summary>
        private void OpenSession()
        {
            try
            {
                this.session.Open();
            }
            catch (EnterpriseException ex)
            {
                ProjectData.SetProjectError(ex);
                EnterpriseException ex2 = ex;
                this.logger.Error(ex2);
                this.log.AppendLine(ex2.Message);
                this.log.AppendLine(StringTable.dHw());
                this.log.AppendLine(StringTable.dHX());
                ProjectData.ClearProjectError();
            }
            catch (Exception ex3)
            {
                ProjectData.SetProjectError(ex3);
                Exception ex4 = ex3;
                this.logger.Error(ex4);
                this.log.AppendLine(StringTable.dHx());
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Shutdown runs whether or not the session was open, and Close runs only when it was.
        /// </summary>
        private void CloseSession()
        {
            if (this.session.IsOpen())
            {
                this.session.Close();
            }
            this.session.Shutdown();
        }

        /// <summary>
        /// The steps run in a fixed order: connect, read the exported definitions, show the
        /// selection dialog, set the reader for the chosen mode, then run one import. A closed
        /// session or a null definition list ends Run after the opening log lines; a cancelled
        /// dialog closes the session and returns.
        /// </summary>
        public void Run()
        {
            Progress.jbf = true;
            Progress.jbg = true;
            Progress.jbh = true;
            Progress.a(5);
            Progress.A(0);
            log.AppendLine(StringTable.dHY());
            log.AppendLine(StringTable.ao());
            this.ConnectSession();
            if (session.IsOpen())
            {
                // Exported returns null only after a COMException, which it logs; other exceptions
                // from it are not caught in Run, because this call lies outside the try.
                ITextProvider[] operations = this.Exported();
                if (operations != null)
                {
                    DateTime date = ProcedureService.LoadByIdentifier(procedureId).A[0].h;
                    MileageImportDialog operationTypeSelection = new MileageImportDialog(date, procedureId);
                    operationTypeSelection.PopulateGroupItems(operations);
                    // The dialog's date starts at the connection date that ReadSessionDate logs,
                    // and the date the user confirms becomes importDate for the writers and
                    // readers.
                    operationTypeSelection.SelectedDate = this.ReadSessionDate();
                    log.AppendLine(StringTable.ao());
                    if (operationTypeSelection.ShowDialog((Form)this.owner) == DialogResult.Cancel)
                    {
                        log.AppendLine(StringTable.dHy());
                        this.CloseSession();
                        return;
                    }
                    importDate = operationTypeSelection.ParseDateText();
                    assetCategory = operationTypeSelection.GetSelectedAssetRow();
                    try
                    {
                        // The reader is set before the switch, and each mode pairs it with a
                        // writer. Name uses FixedAssetsSection with RecordWriter, Size ItemReport
                        // with LateFeeWriter, Date MaterialsCalculation with TransactionImporter,
                        // Owner ConstructionObjectsSection with MinimalWriter, Priority
                        // HeaderSection with NegativeBalanceWriter, and Type CounterpartyImporter
                        // with ItemImporter. Any other mode makes SetReaderMode throw, which the
                        // catch below logs.
                        SetReaderMode(operationTypeSelection.GetKmImportMode());
                        switch (operationTypeSelection.GetKmImportMode())
                        {
                            case SortField.Name:
                                this.RunRecordImport(operationTypeSelection.GetSelectedGroup());
                                break;
                            case SortField.Size:
                                this.RunLateFeeImport();
                                break;
                            case SortField.Date:
                                RunTransactionImport();
                                break;
                            case SortField.Owner:
                                RunMinimalImport();
                                break;
                            case SortField.Priority:
                                RunNegativeBalanceImport();
                                break;
                            case SortField.Type:
                                RunItemImport();
                                break;
                            default:
                                MessageDisplay.ShowGeneralError();
                                break;
                        }
                        return;
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        Exception ex2 = ex;
                        this.log.AppendLine(StringTable.dHZ());
                        this.log.AppendLine(StringTable.ao());
                        this.log.AppendLine(ex2.Message);
                        this.logger.Error(ex2.Message, ex2);
                        ProjectData.ClearProjectError();
                        return;
                    }
                    finally
                    {
                        // Closes the session after the import, whether the try returned normally
                        // or through the catch.
                        this.CloseSession();
                    }
                }
            }
        }

        private DateTime ReadSessionDate()
        {
            DateTime bq = this.session.Connection().Bq();
            this.log.AppendLine(StringTable.dHz() + bq.ToLongDateString());
            return bq;
        }

        /// <summary>
        /// Reads the definitions offered in the dialog through RowReader with a fixed StringTable
        /// value and the session's connection.
        /// </summary>
        public ITextProvider[] Exported()
        {
            ITextProvider[] result;
            try
            {
                result = RowReader.IReader(StringTable.dhA(), this.session.Connection());
            }
            catch (COMException ex)
            {
                ProjectData.SetProjectError(ex);
                COMException ex2 = ex;
                log.AppendLine(StringTable.dha());
                log.AppendLine(StringTable.ao());
                log.AppendLine(ex2.Message);
                log.AppendLine(StringTable.ao());
                logger.Error(ex2.Message, ex2);
                result = null;
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Replaces reader with a new instance for the given mode; a mode outside the six listed
        /// throws an ApplicationException and leaves reader unchanged.
        /// </summary>
        public void SetReaderMode(SortField mode)
        {
            SortField current = mode;
            if (current != SortField.Type)
            {
                if (current != SortField.Date)
                {
                    if (current != SortField.Name)
                    {
                        if (current != SortField.Priority)
                        {
                            if (current != SortField.Owner)
                            {
                                if (current != SortField.Size)
                                {
                                    throw new ApplicationException(StringTable.dhB());
                                }
                                reader = new ItemReport();
                            }
                            else
                            {
                                reader = new ConstructionObjectsSection();
                            }
                        }
                        else
                        {
                            reader = new HeaderSection();
                        }
                    }
                    else
                    {
                        reader = new FixedAssetsSection();
                    }
                }
                else
                {
                    reader = new MaterialsCalculation();
                }
            }
            else
            {
                reader = new CounterpartyImporter();
            }
        }

        /// <summary>
        /// Runs two passes with fresh LateFeeWriter objects: first with the reader SetReaderMode
        /// chose, then, only if that pass succeeds, with TitleSection. FinishImport runs once, on
        /// the second writer, so only rows from the TitleSection pass reach InsertRecords; both
        /// passes write their messages to the same log.
        /// </summary>
        private void RunLateFeeImport()
        {
            this.log.AppendLine(StringTable.dhb());
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new LateFeeWriter(this.procedureId, this.importDate);
            if (this.ReadRows(StringTable.dhc()))
            {
                this.reader = new TitleSection();
                this.importer = new LateFeeWriter(this.procedureId, this.importDate);
                if (this.ReadRows(StringTable.dhc()))
                {
                    this.FinishImport(StringTable.dhD());
                }
            }
            this.log.AppendLine(StringTable.dhd());
        }

        /// <summary>
        /// Passes the chosen asset category's A as the writer's group; the Run methods below follow
        /// the same pattern of three header lines, ReadRows, FinishImport only on success, and a
        /// closing line.
        /// </summary>
        private void RunTransactionImport()
        {
            this.log.AppendLine(StringTable.dhE());
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new TransactionImporter(this.procedureId, this.assetCategory.A);
            if (this.ReadRows(StringTable.dhe()))
            {
                this.FinishImport(StringTable.dhF());
            }
            this.log.AppendLine(StringTable.dhf());
        }

        private void RunMinimalImport()
        {
            // The category's a is written into the header, and its A becomes the writer's group.
            this.log.AppendLine(string.Format(StringTable.dhG(), this.assetCategory.a));
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new MinimalWriter(this.procedureId, this.assetCategory.A);
            if (this.ReadRows(StringTable.dhg()))
            {
                this.FinishImport(StringTable.dhH());
            }
            this.log.AppendLine(StringTable.dhh());
        }

        private void RunNegativeBalanceImport()
        {
            this.log.AppendLine(string.Format(StringTable.dhI(), this.assetCategory.a));
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new NegativeBalanceWriter(this.procedureId, this.assetCategory.A);
            if (this.ReadRows(StringTable.dHN()))
            {
                this.FinishImport(StringTable.dhi());
            }
            this.log.AppendLine(StringTable.dhJ());
        }

        private void RunItemImport()
        {
            this.log.AppendLine(StringTable.dhj());
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new ItemImporter(this.procedureId);
            if (this.ReadRows(StringTable.dhK()))
            {
                this.FinishImport(StringTable.dhk());
            }
            this.log.AppendLine(StringTable.dhL());
        }

        private void RunRecordImport(ITextProvider definition)
        {
            this.log.AppendLine(string.Format(StringTable.dhl(), definition.Name(), this.assetCategory.a));
            this.log.AppendLine(StringTable.dhC() + this.importDate.ToLongDateString());
            this.log.AppendLine(StringTable.ao());
            this.importer = new RecordWriter(this.procedureId, this.assetCategory.A, definition);
            if (this.ReadRows(StringTable.dhM()))
            {
                this.FinishImport(StringTable.dfK());
            }
            this.log.AppendLine(StringTable.dhm());
        }

        /// <summary>
        /// Prepares the shared state for one reading pass, shows the modal progress dialog and
        /// reports whether the pass ended normally. A worker exception is rethrown as an
        /// ApplicationException and logged by the catch here. A cancel through PrepareForm or a
        /// Level2 progress state logs a message and also returns false, so the callers skip
        /// FinishImport.
        /// </summary>
        private bool ReadRows(string title)
        {
            // Every writer logs into the runner's log, so its messages land among the runner's own
            // lines.
            this.importer.SetMessageLog(this.log);
            // readerDate and workerError are set before the thread object is made, since
            // ReadWorker reads the first and writes the second.
            this.readerDate = this.importDate;
            this.workerError = null;
            this.UseSecondary = false;
            bool result;
            try
            {
                // WorkThread gets a new thread over ReadWorker; this method does not start it, and
                // the dialog receives this runner as its worker.
                WorkThread = new Thread(new ThreadStart(ReadWorker));
                base.ReadLastSequence();
                ProgressDialog loadingForm = new ProgressDialog(StringTable.dhN() + title + StringTable.dhn(), this);
                loadingForm.ShowDialog((Form)this.owner);
                if (this.workerError != null)
                {
                    throw new ApplicationException(this.workerError.Message, this.workerError);
                }
                if (Progress.c() == Priority.Level2 || this.UseSecondary)
                {
                    this.log.AppendLine(StringTable.dhN() + title + StringTable.dhO());
                    result = false;
                }
                else
                {
                    result = true;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                this.log.AppendLine(StringTable.dho() + title + StringTable.dhP());
                this.log.AppendLine(StringTable.ao());
                this.log.AppendLine(ex2.Message);
                this.logger.Error(ex2.Message, ex2);
                this.log.AppendLine(StringTable.ao());
                result = false;
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Errors from Finish, including a failing insert, are logged under the caller's errorText
        /// and do not stop the caller's closing log line.
        /// </summary>
        private void FinishImport(string errorText)
        {
            try
            {
                this.log.AppendLine(StringTable.ao());
                this.importer.Finish();
                this.log.AppendLine(StringTable.ao());
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                this.log.AppendLine(errorText);
                this.log.AppendLine(StringTable.ao());
                this.log.AppendLine(ex2.Message);
                this.logger.Error(ex2.Message, ex2);
                this.log.AppendLine(StringTable.ao());
                ProjectData.ClearProjectError();
            }
        }

        public LogFileWriter Log
        {
            get
            {
                return this.log;
            }
        }

        /// <summary>
        /// Reads records until Build returns null, the progress state reaches Level2, or an
        /// exception occurs. Pause and cancel are checked both before and after Build, so a pause
        /// or cancel made while Build was running takes effect before that record is imported.
        /// Exceptions are stored in workerError for ReadRows to rethrow on the caller's thread.
        /// </summary>
        private void ReadWorker()
        {
            try
            {
                this.reader.Open(this.readerDate, this.session.Connection());
                while (true)
                {
                    if (this.paused)
                    {
                        resumeEvent.WaitOne();
                    }
                    if (Progress.c() == Priority.Level2)
                    {
                        break;
                    }
                    IRecordSource record = this.reader.Build();
                    if (record == null)
                    {
                        return;
                    }
                    if (this.paused)
                    {
                        resumeEvent.WaitOne();
                    }
                    if (Progress.c() == Priority.Level2)
                    {
                        break;
                    }
                    // Progress receives the instance of each record just before the writer imports
                    // it.
                    Progress.A(record.GetInstance());
                    this.importer.Import(record);
                }
            }
            catch (Exception ex)
            {
                this.workerError = ex;
            }
            finally
            {
                // This runs on every exit: end of data, cancel, or an exception from Open, Build
                // or Import. ReadRows then tells a cancel apart from a normal end by reading
                // UseSecondary, which PrepareForm sets when the user confirms cancelling.
                Progress.A(Priority.Level4);
            }
        }

        /// <summary>
        /// Pauses the worker while the confirmation is shown; a yes sets Progress to Level2, which
        /// ReadWorker and ReadRows treat as a cancel. Set then releases a worker waiting on
        /// resumeEvent; if none is waiting, the AutoResetEvent stays signaled and the next WaitOne
        /// returns at once.
        /// </summary>
        public override void PrepareForm(Form parentForm)
        {
            this.paused = true;
            this.UseSecondary = MessageDisplay.ConfirmYesNo(parentForm, StringTable.MW());
            if (this.UseSecondary)
            {
                Progress.A(Priority.Level2);
            }
            this.paused = false;
            resumeEvent.Set();
        }

        public void Dispose()
        {
        }

        private EnterpriseSession session;

        private ImporterBase importer;

        private DateTime readerDate;

        /// <summary>
        /// Set only during PrepareForm; ReadWorker blocks on resumeEvent while it is true.
        /// </summary>
        private bool paused;

        /// <summary>
        /// Written on the worker thread and read in ReadRows after the dialog closes; cleared at
        /// the start of each pass.
        /// </summary>
        private Exception workerError;

        /// <summary>
        /// Replaced by SetReaderMode, and by TitleSection in the second late-fee pass; ReadWorker
        /// opens it with readerDate.
        /// </summary>
        private RecordReaderBase reader;

        private readonly Guid procedureId;

        private LogFileWriter log;

        private ILog logger;

        /// <summary>
        /// Row chosen in the dialog; its A is passed to writers as the group and its a goes into
        /// the log headers.
        /// </summary>
        private ItemGroup.AssetCategoryRow assetCategory;

        private DateTime importDate;

        private object owner;

        /// <summary>
        /// Static, so every ReportRunner instance shares this one event.
        /// </summary>
        private static EventWaitHandle resumeEvent = new AutoResetEvent(false);
    }
}
namespace App.Appointments
{
    /// <summary>
    /// Holds seven independent booleans with plain get and set; nothing here links or checks them.
    /// </summary>
    [ComVisible(true)]
    public class ReportFlags
    {
        public ReportFlags()
        {
        }

        public bool Enabled
        {
            get
            {
                return this.enabled;
            }
            set
            {
                this.enabled = value;
            }
        }

        public bool Visible
        {
            get
            {
                return this.visible;
            }
            set
            {
                this.visible = value;
            }
        }

        public bool Locked
        {
            get
            {
                return this.locked;
            }
            set
            {
                this.locked = value;
            }
        }

        public bool Required
        {
            get
            {
                return this.required;
            }
            set
            {
                this.required = value;
            }
        }

        public bool Archived
        {
            get
            {
                return this.archived;
            }
            set
            {
                this.archived = value;
            }
        }

        public bool Exported
        {
            get
            {
                return this.exported;
            }
            set
            {
                this.exported = value;
            }
        }

        public bool Printable
        {
            get
            {
                return this.printable;
            }
            set
            {
                this.printable = value;
            }
        }

        private bool enabled;

        private bool visible;

        private bool locked;

        private bool required;

        private bool archived;

        private bool exported;

        private bool printable;
    }
}
