using AmaCore;
using Api;
using App.Browser;
using App.Calendar2;
using App.Data4;
using App.Efrsb.CreditorReport;
using App.Efrsb.Messages;
using App.Exposure;
using App.Lists;
using App.Messages;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataAccess2;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using PersonalPropertyReports;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace App.Storage
{
    /// <summary>
    /// StandardModule marks the class as a Visual Basic module, so VB code can call its members
    /// without qualifying them, and ComVisible(true) exposes it to COM. Every member here is
    /// static, and the two static fields hold state that every call shares.
    /// </summary>
    [StandardModule, ComVisible(true)]
    public sealed class ProcedureDialogs
    {
        /// <summary>
        /// Window reused across calls by ShowDocumentWindow. A null field, or a form whose Text is
        /// empty, means a new window is opened through the client. The field is set back to null
        /// only after the modal branch, so a window shown without an owner stays referenced here
        /// and is reused by later calls.
        /// </summary>
        private static BrowserForm browserForm;
        /// <summary>
        /// Current document for the whole class. CreateDocument and OpenProcedureDocument replace
        /// it, and every SetValue in this class writes to its ResourceFilter. A dialog that creates
        /// it before its editor opens and then returns on cancel still leaves the newly filled
        /// client here, unshown.
        /// </summary>
        private static BankruptClient client;
        private const string SubsidiaryLiabilityText = "Привлечь к субсидиарной ответственности";
        private const string SubsidiaryLiabilityRefusalText = "Отказать в привлечении к субсидиарной ответственности";
        private const string SubsidiaryLiabilityPartialText = "Требование о привлечении к субсидиарной ответственности удовлетворено частично";
        private const string ActionConfigFileName = "ActionConfig.xml";
        /// <summary>
        /// Logger used when ShowBiddingDialog cannot parse its bidding JSON.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ProcedureDialogs));

        /// <summary>
        /// Opens a document that carries only the manager's identifiers, with no procedure or
        /// debtor values. Row 0 of the Managers table is read without a count check, so the manager
        /// id must yield at least one row. Clearing the filter right after construction removes
        /// whatever the new client's filter starts with, so only the FillPartyIdentifiers values
        /// and anything ShowDocumentWindow reads remain.
        /// </summary>
        public static void OpenProcedureDocument(Guid managerId)
        {
            ManagerDataSet.ManagerRow manager = DebtorRepository2.B(managerId).Managers[0];
            client = new BankruptClient(StringTable.BdA());
            client.ResourceFilter.Clear();
            FillPartyIdentifiers(manager);
            ShowDocumentWindow(StringTable.Bda(), null);
        }

        /// <summary>
        /// Replaces the shared client with a new one and also returns it; callers in this class
        /// ignore the return value and use the field instead. With the new UI enabled, one fixed
        /// URL is used for every debtor. Otherwise the URL is formatted from three parts. Only the
        /// first part depends on the debtor: BdC for an individual debtor and an empty string
        /// otherwise. The two kinds of debtor therefore get different addresses.
        /// </summary>
        public static BankruptClient CreateDocument(bool isIndividual)
        {
            string url;
            if (FormatHelper.IsNewUiEnabled())
            {
                url = StringTable.BdB();
            }
            else
            {
                url = string.Format(StringTable.Bdb(), isIndividual ? StringTable.BdC() : string.Empty, StringTable.Bdc(), StringTable.BdD());
            }
            client = new BankruptClient(url);
            return client;
        }

        /// <summary>
        /// Shows the current client in the shared window, choosing one of four paths. With no form,
        /// or a form with empty Text, a new window comes from client.OpenWindow. With an existing
        /// form and no owner, the form is shown and focused without blocking and stays in the
        /// field. With an existing form and an owner, it is shown modally, then disposed and
        /// cleared.
        /// </summary>
        public static void ShowDocumentWindow(string title, IWin32Window owner = null)
        {
            // The BdE value is read from the filter before any window work. Callers that send BdE
            // must therefore set it before calling this method. Those that never set it track
            // whatever the filter returns for that key.
            ReportUploader.GetInstance().Track(StringTable.Bdd(), title, client.ResourceFilter.GetValue(StringTable.BdE()));
            if (browserForm == null)
            {
                // OpenWindow receives the owner as well, so a first call with an owner opens the
                // window through the client instead of reaching the modal branch below.
                browserForm = client.OpenWindow(title, owner);
                return;
            }
            // Operators.CompareString with binary comparison returns 0 for equal strings, and
            // Visual Basic string comparison treats a null Text like an empty one. Either case is
            // handled like a missing form.
            if (Operators.CompareString(browserForm.Text, string.Empty, false) == 0)
            {
                browserForm = client.OpenWindow(title, owner);
                return;
            }
            if (owner == null)
            {
                // The form stays in the field, so later calls without an owner keep bringing the
                // same window forward instead of opening another one.
                browserForm.Show();
                browserForm.Focus();
                return;
            }
            // ShowDialog blocks until the user closes the window. Disposing the form and clearing
            // the field afterwards makes the next call go back through OpenWindow.
            browserForm.ShowDialog(owner);
            browserForm.Dispose();
            browserForm = null;
        }

        /// <summary>
        /// Returns true only when none of three values is zero: managers.Managers.aM, debtors.A.ao
        /// and procedures.A.au. They are tested in that order and the method stops at the first
        /// zero, so the user sees at most one message box, with the same Bde text and BdF caption
        /// in every case. Callers read row 0 of all three data sets right after a true result.
        /// </summary>
        public static bool CheckProcedureData(ManagerDataSet managers, ManagerProcedureDataSet procedures, DebtorTable debtors)
        {
            bool result;
            if (managers.Managers.aM == 0)
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                result = false;
            }
            else if (debtors.A.ao == 0)
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                result = false;
            }
            else if (procedures.A.au == 0)
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                result = false;
            }
            else
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Checks only that the procedure table has any row, using LINQ Any over procedures.A, and
        /// shows the same message box as CheckProcedureData otherwise. The Start methods call it
        /// before reading procedures.A[0], because the manager and debtor data they load next are
        /// looked up from values of that row.
        /// </summary>
        public static bool ValidateCreditorsPresent(ManagerProcedureDataSet procedures)
        {
            bool result;
            if (!procedures.A.Any<ManagerProcedureDataSet.ManagerProcedureRow>())
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                result = false;
            }
            else
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Writes procedure.G under Bdf and debtor.C under LocalText702. FillDebtorRequestFields
        /// and ShowProcedureStartDialog also write LocalText702, so whichever writes last decides
        /// the value sent.
        /// </summary>
        public static void FillDebtorAndCreditor(DebtorTable.DebtorRow debtor, ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            client.ResourceFilter.SetValue(StringTable.Bdf(), procedure.G);
            client.ResourceFilter.SetValue(StringTable.LocalText702(), debtor.C);
        }

        /// <summary>
        /// Does nothing when either row is null. Otherwise it writes manager.Column25, or empty
        /// when that column is null, under BdG. Under Bdg it writes the procedure's aP value,
        /// falling back to manager.Column41 and then to an empty string. Example: aP empty and
        /// Column41 null sends an empty string; a non-empty aP is sent whatever Column41 holds.
        /// </summary>
        public static void FillPartyFields(ManagerDataSet.ManagerRow manager, ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            if (manager == null)
                return;
            if (procedure == null)
                return;
            client.ResourceFilter.SetValue(StringTable.BdG(), manager.IsColumn25Null() ? string.Empty : manager.Column25);
            string organization = procedure.aP;
            if (string.IsNullOrEmpty(organization))
            {
                organization = manager.IsColumn41Null() ? string.Empty : manager.Column41;
            }
            client.ResourceFilter.SetValue(StringTable.Bdg(), organization);
        }

        /// <summary>
        /// Sends a message built from one creditor claim. The procedure is loaded by id and checked
        /// for a row first, because the manager and debtor data are looked up from values of that
        /// row. The claim becomes a single ProcedureRecord with a contact row made from the
        /// creditor fields. The client is created and filled only after the editor returns OK, so
        /// cancelling leaves the previous client in place.
        /// </summary>
        public static void StartSubsidiaryLiabilityProcess(Guid procedureId, CreditorClaim claim, IWin32Window owner = null)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            if (!ValidateCreditorsPresent(procedures))
            {
                return;
            }
            // Row 0 exists here because ValidateCreditorsPresent returned true. The manager and
            // debtor rows are read only after CheckProcedureData has confirmed their tables too.
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet managers = DebtorRepository2.B(procedure.A);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            // The contact row comes from a new BankContactCollection and is filled only from the
            // claim. It reaches the output solely as the record's Status, and nothing in this
            // method saves it.
            BankContactCollection.ContactRow contact = new BankContactCollection().A.aD();
            // For an organization, claim.CreditorName is copied unchanged into both b and h. For a
            // person, ParseCreditorName fills the row from the name text and h still receives the
            // whole name. The group guid written to a differs between the two cases:
            // CreditorGroup.B for an organization and CreditorGroup.Person2 for a person.
            if (claim.CreditorIsOrganization)
            {
                contact.b = claim.CreditorName;
                contact.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.B);
                contact.h = claim.CreditorName;
            }
            else
            {
                MessageBuilder.ParseCreditorName(claim.CreditorName, contact);
                contact.a = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
                contact.h = claim.CreditorName;
            }
            // CreditorInn and CreditorOgrn are copied the same way for both kinds of creditor.
            contact.i = claim.CreditorInn;
            contact.N = claim.CreditorOgrn;
            // Claim fields go onto the record's setters by position: Id, ReceiptDate, ClaimSum,
            // StatedClaimAmount as a nullable decimal, and then the reason document's name, number
            // and date. Code that reads the record back must use this same mapping, because the
            // setter names differ from the claim fields they receive.
            ProcedureRecord record = new ProcedureRecord();
            record.SetProcedureId(claim.Id);
            record.SetModifiedAt(new DateTime?(claim.ReceiptDate));
            record.SetTotal(claim.ClaimSum);
            record.SetDiscount(new decimal?(claim.StatedClaimAmount));
            record.SetCode(claim.ReasonDocName);
            record.SetTitle(claim.ReasonDocNumber);
            record.SetClosedAt(claim.ReasonDocDate);
            record.Status = contact;
            // The one-element list is the collection that SerializeRecords receives below.
            List<ProcedureRecord> records = new List<ProcedureRecord>();
            records.Add(record);
            string messageText = string.Empty;
            // The same E.m message type is used again for the Bdh label after OK, so the report
            // and the label refer to one type.
            SingleReport report = new SingleReport(procedure, manager, debtor, E.m, record);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdH());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                // After OK the client is created using the debtor kind to choose the URL. It is
                // then filled in a fixed order: identifiers, the debtor and procedure values, the
                // party fields, and finally the values specific to this message.
                CreateDocument(DebtorRepository.IsIndividualDebtor(debtor));
                FillPartyIdentifiers(manager);
                FillDebtorAndCreditor(debtor, procedure);
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.m));
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdi(), FormatHelper.SerializeRecords(records));
                FormatHelper.SerializeRecords(records);
                ShowDocumentWindow(StringTable.BdJ(), null);
            }
        }

        /// <summary>
        /// Same flow as StartSubsidiaryLiabilityProcess, but for many creditors.
        /// GroupClaimsByCreditor turns the list into a dictionary of record lists. GroupedReport
        /// and SerializeGroups receive that grouped form, while each record's contact is resolved
        /// one record at a time.
        /// </summary>
        public static void StartCreditorSelectionProcess(Guid procedureId, List<CreditorSelectForEfrsbInfo> creditors, IWin32Window owner = null)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            ManagerProcedureDataSet.ManagerProcedureRow procedure;
            ManagerDataSet managers;
            DebtorTable debtors;
            ManagerDataSet.ManagerRow manager;
            DebtorTable.DebtorRow debtor;
            Dictionary<string, List<ProcedureRecord>> groups;
            BankContactCollection contacts;
            if (ValidateCreditorsPresent(procedures))
            {
                procedure = procedures.A[0];
                managers = DebtorRepository2.B(procedure.A);
                debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
                if (CheckProcedureData(managers, procedures, debtors))
                {
                    manager = managers.Managers[0];
                    debtor = debtors.A[0];
                    groups = CreditorReportBuilder.GroupClaimsByCreditor(creditors);
                    contacts = new BankContactCollection();
                    // Flattens every group into one list so that each record gets its contact row.
                    // Because ProcedureRecord is a class, setting Status here changes the same
                    // objects that groups holds.
                    foreach (ProcedureRecord record in groups.Values.SelectMany<List<ProcedureRecord>, ProcedureRecord>((List<ProcedureRecord> group) => group).ToList<ProcedureRecord>())
                    {
                        // contacts works as a cache. A group id that is missing is loaded with
                        // AddressRepository.LoadByKey, merged in and looked up again. Example:
                        // records with group ids X, Y, X load X and Y once each, and both X
                        // records share one row. If the load finds nothing, the second lookup
                        // returns null and Status is set to null.
                        BankContactCollection.ContactRow contact = contacts.A.A(record.GetGroupId());
                        if (contact == null)
                        {
                            contacts.Merge(AddressRepository.LoadByKey(record.GetGroupId(), null, null));
                            contact = contacts.A.A(record.GetGroupId());
                        }
                        record.Status = contact;
                    }
                    string messageText = string.Empty;
                    GroupedReport report = new GroupedReport(procedure, manager, debtor, E.m, groups);
                    MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdH());
                    if (editor.ShowDialog(owner) == DialogResult.OK)
                    {
                        messageText = editor.GetMessageText();
                        CreateDocument(DebtorRepository.IsIndividualDebtor(debtor));
                        FillPartyIdentifiers(manager);
                        FillDebtorAndCreditor(debtor, procedure);
                        FillPartyFields(manager, procedure);
                        client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.m));
                        client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                        client.ResourceFilter.SetValue(StringTable.Bdi(), FormatHelper.SerializeGroups(groups));
                        ShowDocumentWindow(StringTable.BdJ(), null);
                    }
                }
            }
        }

        /// <summary>
        /// Builds records from lot data in a CreditorRegistryDataSet and sends them as a list
        /// message. The procedure, manager and debtor checks are the same as in the other Start
        /// methods. The contact of the lot's first A row is attached to every record.
        /// </summary>
        public static void StartLotBasedProcess(Guid procedureId, CreditorRegistryDataSet lots, IWin32Window owner = null)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            ManagerProcedureDataSet.ManagerProcedureRow procedure;
            ManagerDataSet managers;
            DebtorTable debtors;
            ManagerDataSet.ManagerRow manager;
            DebtorTable.DebtorRow debtor;
            IEnumerable<ProcedureRecord> records;
            BankContactCollection.ContactRow contact;
            if (ValidateCreditorsPresent(procedures))
            {
                procedure = procedures.A[0];
                managers = DebtorRepository2.B(procedure.A);
                debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
                if (CheckProcedureData(managers, procedures, debtors))
                {
                    manager = managers.Managers[0];
                    debtor = debtors.A[0];
                    // When lots.A has no rows, the data set is first loaded in a transaction using
                    // lots.a[0].j, so lots.a must already hold a row. Row 0 of lots.A is read
                    // right afterwards, so that load has to fill it.
                    if (!lots.A.Any<CreditorRegistryDataSet.CreditorRow>())
                    {
                        DataSetLoader2.LoadDataSetInTransaction(lots.a[0].j, lots, null);
                    }
                    // A D value of 100 in the first lot row chooses a single claim from
                    // CreateSingleClaim. Any other value loads the claims with LoadClaims.
                    if (lots.A[0].D == 100)
                    {
                        records = NoticeFactory.CreateSingleClaim(procedureId, lots.a[0]);
                    }
                    else
                    {
                        records = NoticeFactory.LoadClaims(procedureId, lots.a[0]);
                    }
                    // One contact row is looked up by lots.A[0].a and taken at index 0. It is
                    // shared by every record, so the lookup must return at least one row.
                    contact = AddressRepository.LoadByKey(lots.A[0].a, null, null).A[0];
                    foreach (ProcedureRecord record in records)
                    {
                        record.Status = contact;
                    }
                    string messageText = string.Empty;
                    ListReport report = new ListReport(procedure, manager, debtor, E.m, records);
                    MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdH());
                    if (editor.ShowDialog(owner) == DialogResult.OK)
                    {
                        messageText = editor.GetMessageText();
                        CreateDocument(DebtorRepository.IsIndividualDebtor(debtor));
                        FillPartyIdentifiers(manager);
                        FillDebtorAndCreditor(debtor, procedure);
                        FillPartyFields(manager, procedure);
                        client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.m));
                        client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                        client.ResourceFilter.SetValue(StringTable.Bdi(), FormatHelper.SerializeRecords(records));
                        ShowDocumentWindow(StringTable.BdJ(), null);
                    }
                }
            }
        }

        /// <summary>
        /// Like StartLotBasedProcess, with three differences. ConfirmSend asks for confirmation
        /// before any editor opens. Each record's quantity, sequence and lock flag are rewritten.
        /// The report, label and title use E.N instead of E.m, and the editor title is Bdj.
        /// </summary>
        public static void StartLotProcessWithConfirmation(Guid procedureId, CreditorRegistryDataSet lots, IWin32Window owner = null)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            ManagerProcedureDataSet.ManagerProcedureRow procedure;
            ManagerDataSet managers;
            DebtorTable debtors;
            ManagerDataSet.ManagerRow manager;
            DebtorTable.DebtorRow debtor;
            IEnumerable<ProcedureRecord> records;
            BankContactCollection.ContactRow contact;
            bool hasDefaultDebtor;
            if (ValidateCreditorsPresent(procedures))
            {
                procedure = procedures.A[0];
                managers = DebtorRepository2.B(procedure.A);
                debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
                if (CheckProcedureData(managers, procedures, debtors))
                {
                    manager = managers.Managers[0];
                    debtor = debtors.A[0];
                    if (!lots.A.Any<CreditorRegistryDataSet.CreditorRow>())
                    {
                        DataSetLoader2.LoadDataSetInTransaction(lots.a[0].j, lots, null);
                    }
                    // LoadClaims and ConfirmSend receive the same lot row, procedure id and key. A
                    // false result from ConfirmSend ends the method without touching the client.
                    records = CreditorReportBuilder.LoadClaims(lots.a[0], procedureId, lots.A[0].a);
                    if (CreditorReportBuilder.ConfirmSend(records, lots.a[0], procedureId, lots.A[0].a, owner))
                    {
                        contact = AddressRepository.LoadByKey(lots.A[0].a, null, null).A[0];
                        // Computed once and copied into IsLocked of every record.
                        hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(procedure.B, null);
                        // Each record is rewritten in a fixed order. First, quantity 41 or 42
                        // resets the sequence to 0. Then quantity 42, 43 or 44 becomes 41. Last,
                        // sequence 1 with a non-empty owner id becomes 3. Example: quantity 42
                        // with sequence 1 ends as quantity 41 and sequence 0. Quantity 43 with
                        // sequence 1 and an owner ends as quantity 41 and sequence 3. Quantity 44
                        // with sequence 2 ends as quantity 41 and sequence 2.
                        foreach (ProcedureRecord record in records)
                        {
                            // This test reads the quantity before the next step rewrites it, so
                            // records entering with 43 or 44 keep their sequence.
                            if (record.GetQuantity() == 41 || record.GetQuantity() == 42)
                            {
                                record.SetSequence(0);
                            }
                            if (record.GetQuantity() == 42 || record.GetQuantity() == 43 || record.GetQuantity() == 44)
                            {
                                record.SetQuantity(41);
                            }
                            record.Status = contact;
                            record.IsLocked = hasDefaultDebtor;
                            // This runs after the reset above, so a record that entered with
                            // quantity 41 or 42 has sequence 0 by now and never becomes 3.
                            if (record.GetSequence() == 1 && record.GetOwnerId() != Guid.Empty)
                            {
                                record.SetSequence(3);
                            }
                        }
                        string messageText = string.Empty;
                        ListReport report = new ListReport(procedure, manager, debtor, E.N, records);
                        MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.Bdj());
                        if (editor.ShowDialog(owner) == DialogResult.OK)
                        {
                            messageText = editor.GetMessageText();
                            CreateDocument(DebtorRepository.IsIndividualDebtor(debtor));
                            FillPartyIdentifiers(manager);
                            FillDebtorAndCreditor(debtor, procedure);
                            FillPartyFields(manager, procedure);
                            client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.N));
                            client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                            client.ResourceFilter.SetValue(StringTable.Bdi(), FormatHelper.SerializeList(records));
                            // The window title is also derived from E.N, through
                            // MessageTypeExtensions.GetTitle, rather than taken from a StringTable
                            // text.
                            ShowDocumentWindow(MessageTypeExtensions.GetTitle(E.N), null);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads the three data sets directly from the given ids. It creates and fills the client
        /// before the editor opens, so a cancelled editor leaves a newly filled client in the
        /// shared field without showing it. The report uses CourtActKind.ExtendProcedureTerm. After
        /// OK, three optional values, the dialog name and the saved procedure state are added.
        /// </summary>
        public static void ShowRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            // The debtor kind is computed once and used both to choose the URL and to decide which
            // name fields FillDebtorRequestFields writes.
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, CourtActKind.ExtendProcedureTerm, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdK());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                // Each optional value is computed only when its column passes the null check, and
                // otherwise goes out as an empty string. The court document date comes from
                // GetLastCourtDocDate, and the period date is DateValue8 formatted with the ci
                // pattern.
                string courtDocDate = string.Empty;
                if (!procedure.IsColumn50Null())
                {
                    courtDocDate = ProcedureMessageBuilder.GetLastCourtDocDate(procedure.aI);
                }
                string periodDate = string.Empty;
                if (!procedure.IsColumn15Null())
                {
                    periodDate = procedure.DateValue8.ToString(StringTable.ci());
                }
                string courtName = string.Empty;
                // The court name is taken from the b value of the first contact row, and only when
                // that value is non-empty. Rows found with an empty b still send an empty name.
                if (!procedure.IsColumn05Null())
                {
                    BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                    if (courts.A.Any<BankContactCollection.ContactRow>())
                    {
                        BankContactCollection.ContactRow court = courts.A[0];
                        if (!string.IsNullOrEmpty(court.b))
                        {
                            courtName = court.b;
                        }
                    }
                }
                string dialogName = StringTable.Bdk();
                FillPartyFields(manager, procedure);
                // SaveProcedureState writes BeL using the notice kind that GetDialogTypeByName
                // finds for this dialog name; Bdk maps to NoticeKind.c.
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), courtDocDate);
                client.ResourceFilter.SetValue(StringTable.Bdm(), periodDate);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BdN()));
                ShowDocumentWindow(StringTable.Bdn(), null);
            }
        }

        /// <summary>
        /// Same setup as ShowRequestDialog, with CourtActKind.ApproveManager. After OK it sends a
        /// decision date and the nominative foundation text from FoundationTextBuilder. The dialog
        /// name Bdo maps to NoticeKind.e in GetDialogTypeByName.
        /// </summary>
        public static void ShowAlternativeRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, CourtActKind.ApproveManager, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdO());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                // The date is DateValue3 unless Column37 is non-null, in which case DateValue14
                // replaces it. ToShortDateString uses the current culture's short date pattern, so
                // the text sent depends on the machine's regional settings.
                DateTime decisionDate = procedure.DateValue3;
                string decisionDateText = decisionDate.ToShortDateString();
                if (!procedure.IsColumn37Null())
                {
                    decisionDate = procedure.DateValue14;
                    decisionDateText = decisionDate.ToShortDateString();
                }
                string dialogName = StringTable.Bdo();
                FillPartyFields(manager, procedure);
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), decisionDateText);
                client.ResourceFilter.SetValue(StringTable.BdP(), FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, true));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Bdp()));
                ShowDocumentWindow(StringTable.BdQ(), null);
            }
        }

        /// <summary>
        /// Builds the long debtor text used by BuildFoundationText. It holds the declined full
        /// name, several row values with anr (or aOe for one of them) as the fallback, an optional
        /// D part, an address part and the aliases, and is closed by aki. useNominative chooses
        /// nominative or genitive case for the name. includeExtraField adds the ais value.
        /// </summary>
        private static string BuildDebtorDescription(DebtorTable.DebtorRow debtor, bool useNominative, bool includeExtraField = false)
        {
            string personName = TextUtils.FormatPersonName(ProcedureService.GetRowValueText(debtor, StringTable.aiL(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.aiM(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.ail(), string.Empty));
            Padezh padezh = useNominative ? Padezh.Nominative : Padezh.Genitive;
            string fullName = StringTable.anr();
            // The declined name is used only when the three name parts give a non-empty text.
            // Otherwise fullName keeps the anr default, so a debtor without these name parts gets
            // that placeholder.
            if (!string.IsNullOrEmpty(personName))
            {
                fullName = DeclensionExtensions.DeclineFullName(FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), padezh);
            }
            StringBuilder text = new StringBuilder();
            text.Append(fullName);
            text.AppendFormat(StringTable.aOJ(), ProcedureService.GetRowValueText(debtor, StringTable.aMH(), StringTable.anr()));
            text.AppendFormat(StringTable.aOj(), ProcedureService.GetRowValueText(debtor, StringTable.aiN(), StringTable.anr()));
            if (includeExtraField)
            {
                text.AppendFormat(StringTable.aOK(), ProcedureService.GetRowValueText(debtor, StringTable.ais(), StringTable.anr()));
            }
            text.AppendFormat(StringTable.aOk(), ProcedureService.GetRowValueText(debtor, StringTable.aiJ(), StringTable.aOe()));
            text.AppendFormat(StringTable.aOL(), ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.anr()));
            // D is appended only when debtor.at() returns false and D is non-empty.
            if (!debtor.at() && !string.IsNullOrEmpty(debtor.D))
            {
                text.AppendFormat(StringTable.aOl(), debtor.D);
            }
            // The single & evaluates all four tests, so noAddress is true only when h, I, i and J
            // are all null or empty. Interaction.IIf then picks the lead-in text, and it evaluates
            // both StringTable calls before choosing.
            bool noAddress = string.IsNullOrEmpty(debtor.h) & string.IsNullOrEmpty(debtor.I) & string.IsNullOrEmpty(debtor.i) & string.IsNullOrEmpty(debtor.J);
            text.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf(noAddress, StringTable.aOG(), StringTable.Bdq())));
            // The aj flag takes precedence: its fixed aOU text is appended even when address parts
            // exist. Otherwise K is used when all four parts are empty, and the four parts are
            // joined compactly when any of them is set.
            if (debtor.aj)
            {
                text.Append(StringTable.aOU());
            }
            else if (noAddress)
            {
                text.Append(debtor.K);
            }
            else
            {
                text.Append(TextUtils.JoinParts(debtor.h, debtor.I, debtor.i, debtor.J, TextUtils.JoinMode.Compact));
            }
            // Aliases are added in their own format only when GetDebtorAliasesText returns a
            // non-empty text.
            string aliases = GetDebtorAliasesText(debtor);
            if (!string.IsNullOrEmpty(aliases))
            {
                text.AppendFormat(StringTable.RX(), aliases);
            }
            return text.Append(StringTable.aki()).ToString();
        }

        /// <summary>
        /// Returns an empty string for a null row or when debtor.bv() returns true. Otherwise the
        /// result is DebtorNameFormatter.FormatWithCount(debtor, true), and the JSON in aE is
        /// deserialized first.
        /// </summary>
        private static string GetDebtorAliasesText(DebtorTable.DebtorRow debtor)
        {
            string result;
            if (debtor == null)
            {
                result = string.Empty;
            }
            else
            {
                DebtorFIO currentName = new DebtorFIO();
                currentName.Lastname = debtor.x;
                currentName.Firstname = debtor.w;
                currentName.Middlename = debtor.X;
                if (!debtor.bv())
                {
                    new JavaScriptSerializer().Deserialize<List<DebtorFIO>>(debtor.aE);
                    result = DebtorNameFormatter.FormatWithCount(debtor, true);
                }
                else
                {
                    result = string.Empty;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds a bidding message from late-bound JSON. The bidding object is parsed from
        /// biddingJson or, when that argument is empty, taken as the first element of the array
        /// stored in procedure.TextValue17. JavaScriptSerializer.DeserializeObject returns
        /// dictionaries for JSON objects and object arrays for JSON arrays, so everything below
        /// reads bidding through late binding. A DebtorAccountForm then decides which accounts
        /// BuildDecisionText receives.
        /// </summary>
        public static void ShowManagerChoiceDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, string biddingJson = "")
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            object parsed;
            object bidding;
            if (biddingJson.Equals(string.Empty))
            {
                // A null parse result leaves bidding null. The method then continues, and
                // BuildDecisionText and the field writes below take their no-bidding branches.
                parsed = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(procedure.TextValue17));
                if (parsed != null)
                {
                    bidding = RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(parsed, new object[]
                    {
                        0
                    }, null));
                }
                else
                {
                    bidding = RuntimeHelpers.GetObjectValue(parsed);
                }
            }
            else
            {
                bidding = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(biddingJson));
            }
            FoundationTextBuilder.GetKindForDocument(procedure);
            // The form is built with IdentifierValue4. Its makingDebtorAccount and
            // debtorAccountForRest fields carry the accounts picked by the user when it closes
            // with Yes.
            DebtorAccountForm accountForm = new DebtorAccountForm(procedure.IdentifierValue4);
            accountForm.ShowDialog(owner);
            string decisionText;
            // Yes passes both chosen accounts and No passes none, so BuildAccountText falls back
            // to its BFY placeholders. Any other result, such as closing the form, ends the method
            // after the client was already created and filled.
            if (accountForm.DialogResult == DialogResult.Yes)
            {
                decisionText = BuildDecisionText(RuntimeHelpers.GetObjectValue(bidding), manager.Column25, procedure, debtor, isIndividual, accountForm.makingDebtorAccount, accountForm.debtorAccountForRest);
            }
            else if (accountForm.DialogResult == DialogResult.No)
            {
                decisionText = BuildDecisionText(RuntimeHelpers.GetObjectValue(bidding), manager.Column25, procedure, debtor, isIndividual, null, null);
            }
            else
            {
                return;
            }
            string messageText = string.Empty;
            EfrsbReport report = new EfrsbReport(procedure, manager, debtor, decisionText);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdR());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.Bdr(), messageText);
                // BdS receives ProcedureService.GetDefaultMessage here, while ShowBiddingDialog
                // sends the message's own rule text under the same key.
                client.ResourceFilter.SetValue(StringTable.BdS(), ProcedureService.GetDefaultMessage());
                if (bidding != null)
                {
                    // Each section is read only when the bidding object's lookup method reports
                    // the key. Otherwise the section is null and its fields go out empty.
                    // The indexer runs only when the key is reported.
                    Dictionary<string, object> fillingStart = Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                    {
                        StringTable.BdT()
                    }, null, null, null)) ? (Dictionary<string, object>)RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.BdT()
                    }, null)) : null;
                    Dictionary<string, object> fillingEnd = Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                    {
                        StringTable.Bdt()
                    }, null, null, null)) ? (Dictionary<string, object>)RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.Bdt()
                    }, null)) : null;
                    Dictionary<string, object> auctionDate = Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                    {
                        StringTable.BdU()
                    }, null, null, null)) ? (Dictionary<string, object>)RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.BdU()
                    }, null)) : null;
                    Dictionary<string, object> terms = Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                    {
                        StringTable.Bdu()
                    }, null, null, null)) ? (Dictionary<string, object>)RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.Bdu()
                    }, null)) : null;
                    // Each section is a dictionary holding a Bdv value, which BuildDecisionText
                    // parses as a date, and a Bdw value. A missing section or key sends an empty
                    // string. The six keys are filled in pairs: filling start, filling end, then
                    // auction.
                    client.ResourceFilter.SetValue(StringTable.BdV(), fillingStart != null && fillingStart.ContainsKey(StringTable.Bdv()) ? Conversions.ToString(fillingStart[StringTable.Bdv()]) : string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdW(), fillingStart != null && fillingStart.ContainsKey(StringTable.Bdw()) ? Conversions.ToString(fillingStart[StringTable.Bdw()]) : string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdX(), fillingEnd != null && fillingEnd.ContainsKey(StringTable.Bdv()) ? Conversions.ToString(fillingEnd[StringTable.Bdv()]) : string.Empty);
                    client.ResourceFilter.SetValue(StringTable.Bdx(), fillingEnd != null && fillingEnd.ContainsKey(StringTable.Bdw()) ? Conversions.ToString(fillingEnd[StringTable.Bdw()]) : string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdY(), auctionDate != null && auctionDate.ContainsKey(StringTable.Bdv()) ? Conversions.ToString(auctionDate[StringTable.Bdv()]) : string.Empty);
                    client.ResourceFilter.SetValue(StringTable.Bdy(), auctionDate != null && auctionDate.ContainsKey(StringTable.Bdw()) ? Conversions.ToString(auctionDate[StringTable.Bdw()]) : string.Empty);
                    // Trade type is 4 when the BdZ value equals Bdz and 0 otherwise.
                    // FillBiddingFields maps the same Bdz text to 4, so both paths send the same
                    // number for that type.
                    if (NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.BdZ()
                    }, null).Equals(StringTable.Bdz()))
                    {
                        client.ResourceFilter.SetValue(StringTable.BEA(), Conversions.ToString(4));
                    }
                    else
                    {
                        client.ResourceFilter.SetValue(StringTable.BEA(), Conversions.ToString(0));
                    }
                    // When the terms section is present, its BEB value is sent, and Dictionary's
                    // indexer throws KeyNotFoundException if that section lacks BEB. Without the
                    // section, the text of 0 is sent.
                    if (terms != null)
                    {
                        client.ResourceFilter.SetValue(StringTable.BEa(), Conversions.ToString(terms[StringTable.BEB()]));
                    }
                    else
                    {
                        client.ResourceFilter.SetValue(StringTable.BEa(), Conversions.ToString(0));
                    }
                    // The BEC member of bidding, which BuildDecisionText reads as the lot list, is
                    // serialized back to JSON with JavaScriptSerializer and sent under BEb.
                    client.ResourceFilter.SetValue(StringTable.BEb(), new JavaScriptSerializer().Serialize(RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                    {
                        StringTable.BEC()
                    }, null))));
                }
                else
                {
                    // Without bidding, every bidding field is cleared exactly as FillBiddingFields
                    // clears them: empty texts, and the text of 0 for the two numeric keys.
                    client.ResourceFilter.SetValue(StringTable.BdV(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdW(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdX(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.Bdx(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BdY(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.Bdy(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BEa(), Conversions.ToString(0));
                    client.ResourceFilter.SetValue(StringTable.BEb(), string.Empty);
                    client.ResourceFilter.SetValue(StringTable.BEA(), Conversions.ToString(0));
                }
                // Written after the bidding fields, so the label and the FormatPartyOrDefault
                // value are sent in both branches.
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BEc()));
                client.ResourceFilter.SetValue(StringTable.BED(), FormatHelper.FormatPartyOrDefault(procedure));
                ShowDocumentWindow(StringTable.BEd(), null);
            }
        }

        /// <summary>
        /// Writes the bidding fields from a typed BiddingData instead of the late-bound
        /// dictionaries used by ShowManagerChoiceDialog. The keys are the same, so both paths fill
        /// the same document fields. A null bidding or a null Message clears them all.
        /// </summary>
        private static void FillBiddingFields(global::OBVEVO.Domain.Biddings.BiddingData bidding)
        {
            if (bidding != null && bidding.Message != null)
            {
                global::OBVEVO.Domain.Biddings.MessageData message = bidding.Message;
                string beginDate = string.Empty;
                string beginTime = string.Empty;
                string endDate = string.Empty;
                string endTime = string.Empty;
                string auctionDate = string.Empty;
                string auctionTime = string.Empty;
                // Each of the three date-time texts is split on single spaces and used only when
                // it gives at least two parts: part 0 becomes the date and part 1 the time.
                // Example: "A B" gives date A and time B; "A B C" drops C; "A" leaves both empty.
                // Two spaces in a row give an empty time, since Split keeps empty entries.
                if (!string.IsNullOrEmpty(message.DateBeginFilling))
                {
                    string[] beginParts = message.DateBeginFilling.Split(new char[]
                    {
                        ' '
                    });
                    if (beginParts.Length >= 2)
                    {
                        beginDate = beginParts[0];
                        beginTime = beginParts[1];
                    }
                }
                if (!string.IsNullOrEmpty(message.DateEndFilling))
                {
                    string[] endParts = message.DateEndFilling.Split(new char[]
                    {
                        ' '
                    });
                    if (endParts.Length >= 2)
                    {
                        endDate = endParts[0];
                        endTime = endParts[1];
                    }
                }
                if (!string.IsNullOrEmpty(message.AuctionDateTime))
                {
                    string[] auctionParts = message.AuctionDateTime.Split(new char[]
                    {
                        ' '
                    });
                    if (auctionParts.Length >= 2)
                    {
                        auctionDate = auctionParts[0];
                        auctionTime = auctionParts[1];
                    }
                }
                client.ResourceFilter.SetValue(StringTable.BdV(), beginDate);
                client.ResourceFilter.SetValue(StringTable.BdW(), beginTime);
                client.ResourceFilter.SetValue(StringTable.BdX(), endDate);
                client.ResourceFilter.SetValue(StringTable.Bdx(), endTime);
                client.ResourceFilter.SetValue(StringTable.BdY(), auctionDate);
                client.ResourceFilter.SetValue(StringTable.Bdy(), auctionTime);
                // Trade type names are compared case-sensitively with a binary CompareString. The
                // numbers 0 to 5 follow the order of the comparisons. An unknown name and the
                // first listed name both give 0, as does an empty TradeType.
                int tradeType = 0;
                if (!string.IsNullOrEmpty(message.TradeType))
                {
                    string tradeTypeName = message.TradeType;
                    if (Operators.CompareString(tradeTypeName, StringTable.BEE(), false) == 0)
                    {
                        tradeType = 0;
                    }
                    else if (Operators.CompareString(tradeTypeName, StringTable.BEe(), false) == 0)
                    {
                        tradeType = 1;
                    }
                    else if (Operators.CompareString(tradeTypeName, StringTable.BEF(), false) == 0)
                    {
                        tradeType = 2;
                    }
                    else if (Operators.CompareString(tradeTypeName, StringTable.BEf(), false) == 0)
                    {
                        tradeType = 3;
                    }
                    else if (Operators.CompareString(tradeTypeName, StringTable.Bdz(), false) == 0)
                    {
                        tradeType = 4;
                    }
                    else if (Operators.CompareString(tradeTypeName, StringTable.BEG(), false) == 0)
                    {
                        tradeType = 5;
                    }
                }
                client.ResourceFilter.SetValue(StringTable.BEA(), Conversions.ToString(tradeType));
                // The price type is always 0 here. ShowBiddingDialog writes BEa again afterwards
                // with Message.Location whenever a message exists, replacing this value.
                int priceType = 0;
                client.ResourceFilter.SetValue(StringTable.BEa(), Conversions.ToString(priceType));
                string lotsJson = string.Empty;
                if (bidding.Message.Lots != null)
                {
                    // Newtonsoft serializes the typed Lots collection; null Lots sends an empty
                    // string.
                    lotsJson = JsonConvert.SerializeObject(bidding.Message.Lots);
                }
                client.ResourceFilter.SetValue(StringTable.BEb(), lotsJson);
                return;
            }
            client.ResourceFilter.SetValue(StringTable.BdV(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.BdW(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.BdX(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.Bdx(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.BdY(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.Bdy(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.BEa(), Conversions.ToString(0));
            client.ResourceFilter.SetValue(StringTable.BEb(), string.Empty);
            client.ResourceFilter.SetValue(StringTable.BEA(), Conversions.ToString(0));
        }

        /// <summary>
        /// Typed-JSON counterpart of ShowManagerChoiceDialog. The JSON is parsed into BiddingData
        /// with Newtonsoft, the editor text is prefilled from Message.Text, and the fields are
        /// written by FillBiddingFields. An empty biddingJson leaves bidding null, which gives an
        /// empty message and cleared bidding fields.
        /// </summary>
        public static void ShowBiddingDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, string biddingJson)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            global::OBVEVO.Domain.Biddings.BiddingData bidding = null;
            if (!string.IsNullOrEmpty(biddingJson))
            {
                try
                {
                    bidding = JsonConvert.DeserializeObject<global::OBVEVO.Domain.Biddings.BiddingData>(biddingJson);
                }
                catch (Exception ex)
                {
                    // On a parse failure the error is logged and shown, and the method ends. The
                    // client was already created and filled above, so it stays in the shared field
                    // unshown.
                    log.Error(StringTable.BEg(), ex);
                    MessageDisplay.ShowExceptionDialog(StringTable.BEg(), ex, null);
                    return;
                }
            }
            string messageText = string.Empty;
            if (bidding != null && bidding.Message != null)
            {
                messageText = bidding.Message.Text ?? string.Empty;
            }
            TextReport report = new TextReport(procedure, manager, debtor, messageText);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BdR());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.Bdr(), messageText);
                // BdS receives the message's TradeApllicationsRule, or an empty string when there
                // is no message.
                client.ResourceFilter.SetValue(StringTable.BdS(), bidding != null && bidding.Message != null ? bidding.Message.TradeApllicationsRule : string.Empty);
                // FillBiddingFields sets BEa to 0, so it must run before the block below that
                // replaces BEa.
                FillBiddingFields(bidding);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BEc()));
                client.ResourceFilter.SetValue(StringTable.BED(), FormatHelper.FormatPartyOrDefault(procedure));
                // These writes must stay after FillBiddingFields: BEa, set to 0 there, is replaced
                // here by Location. BEH and BEh are written only when a message exists, so
                // otherwise they keep whatever the client already held.
                global::OBVEVO.Domain.Biddings.MessageData message = bidding != null ? bidding.Message : null;
                if (message != null)
                {
                    client.ResourceFilter.SetValue(StringTable.BEa(), message.Location);
                    client.ResourceFilter.SetValue(StringTable.BEH(), message.TradePriceType);
                    client.ResourceFilter.SetValue(StringTable.BEh(), message.AdditionalInfo);
                }
                // Unlike the other dialogs, the owner is passed, so when a window already exists
                // it is shown modally and then disposed.
                ShowDocumentWindow(StringTable.BEd(), owner);
            }
        }

        /// <summary>
        /// Plain message flow with report type E.e and CourtActKind.Unspecified. After OK it writes
        /// the party fields, the BdE value, the message text and the label resolved from BEi. No
        /// procedure state is saved.
        /// </summary>
        public static void ShowSecondaryRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.e, procedure, manager, debtor, CourtActKind.Unspecified, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEI());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BEi()));
                ShowDocumentWindow(StringTable.BEJ(), null);
            }
        }

        /// <summary>
        /// Same flow as ShowSecondaryRequestDialog with report type E.I. The Yl text is used both
        /// to resolve the label and as the window title.
        /// </summary>
        public static void ShowTertiaryRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.I, procedure, manager, debtor, CourtActKind.Unspecified, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEj());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Yl()));
                ShowDocumentWindow(StringTable.Yl(), null);
            }
        }

        /// <summary>
        /// Message for CourtActKind.DischargeDenied. The court name and date come from the finish
        /// model only when the procedure is Completed with ReleaseType.NotAccepted. Otherwise the
        /// court name is the b value of the first contact row, and the date stays the text of
        /// DateValue2's date part.
        /// </summary>
        public static void ShowCourtDecisionDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finishModel = new ManagerProcedureFinishRepository().GetFinishModel(procedure.IdentifierValue4);
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            DateTime date = procedure.DateValue2;
            // Conversions.ToString formats the date with Visual Basic rules, not with the ci
            // pattern used for the court date below.
            string decisionDate = Conversions.ToString(date.Date);
            string courtName = string.Empty;
            if (finishModel != null && finishModel.ProcedureFinishStatus == global::OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus.Completed && finishModel.ReleaseType == global::OBVEVO.Domain.ManagerProcedure.ReleaseType.NotAccepted)
            {
                courtName = finishModel.CourtName;
                string courtDate;
                // A court date equal to DateTime.MinValue is sent as an empty string rather than
                // as a formatted minimum date.
                if (DateTime.Compare(finishModel.CourtDate, DateTime.MinValue) == 0)
                {
                    courtDate = string.Empty;
                }
                else
                {
                    date = finishModel.CourtDate;
                    courtDate = date.ToString(StringTable.ci());
                }
                decisionDate = courtDate;
            }
            else
            {
                BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                // Row 0 is read only when the ab value is above 0, so a procedure without a court
                // row sends an empty name.
                if (courts.A.ab > 0)
                {
                    courtName = courts.A[0].b;
                }
            }
            string messageText = string.Empty;
            FinishReport report = new FinishReport(E.a, procedure, manager, debtor, finishModel, CourtActKind.DischargeDenied, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEK());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string dialogName = StringTable.BEk();
                FillPartyFields(manager, procedure);
                // BEk maps to NoticeKind.L in GetDialogTypeByName.
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), decisionDate);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BEL()));
                ShowDocumentWindow(StringTable.BEL(), null);
                // Tracking runs after ShowDocumentWindow returns. It sends the fixed LocalText596
                // value instead of the ownership code that the other court dialogs look up.
                ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BEL(), StringTable.LocalText596());
            }
        }

        /// <summary>
        /// Collects subsidiary entries from two sources. The first is the JSON list stored in
        /// procedure.aF, read only when Column44 is non-null. The second is one entry per linked
        /// member from FamilyRepository, built with CreateSubsidiaryInfo(member, false). An empty
        /// result only shows an information message; the editor still opens, with an empty list.
        /// </summary>
        public static void ShowSubsidiaryListDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            List<SubsidiaryInfo> subsidiaries = new List<SubsidiaryInfo>();
            if (!procedure.IsColumn44Null())
            {
                subsidiaries = new JavaScriptSerializer().Deserialize<List<SubsidiaryInfo>>(procedure.aF);
            }
            // FamilyRepository uses the shared DbConnectionManager connection and
            // IdentifierValue4, and GetLinkedMembers supplies the members appended after the
            // stored entries.
            IList<OrderBook> members = new FamilyRepository(DbConnectionManager.Connection, procedure.IdentifierValue4).GetLinkedMembers();
            foreach (OrderBook member in members)
            {
                subsidiaries.Add(SubsidiaryReportBuilder.CreateSubsidiaryInfo(member, false));
            }
            if (!subsidiaries.Any<SubsidiaryInfo>())
            {
                string warning = StringTable.BEl();
                MessageDisplay.ShowInformation(owner, warning);
            }
            string messageText = string.Empty;
            SubsidiaryReport report = new SubsidiaryReport(E.z, procedure, manager, debtor, subsidiaries);
            MessageEditorForm editor = new MessageEditorForm(report, false, null);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.z));
                ShowDocumentWindow(MessageTypeExtensions.GetTitle(E.z), null);
            }
        }

        /// <summary>
        /// Same collection as ShowSubsidiaryListDialog, except that the stored entries have
        /// ДатаТребований set to null and members are converted with the second argument true. The
        /// report type is E.aA, and its empty-list warning uses BEM.
        /// </summary>
        public static void ShowSubsidiaryCreditorDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            List<SubsidiaryInfo> subsidiaries = new List<SubsidiaryInfo>();
            IList<OrderBook> members = new FamilyRepository(DbConnectionManager.Connection, procedure.IdentifierValue4).GetLinkedMembers();
            if (!procedure.IsColumn44Null())
            {
                subsidiaries = new JavaScriptSerializer().Deserialize<List<SubsidiaryInfo>>(procedure.aF);
                // Clearing happens before members are appended, so only the stored entries lose
                // their ДатаТребований value.
                subsidiaries.ForEach(delegate (SubsidiaryInfo item)
                {
                    item.ДатаТребований = null;
                });
            }
            foreach (OrderBook member in members)
            {
                subsidiaries.Add(SubsidiaryReportBuilder.CreateSubsidiaryInfo(member, true));
            }
            if (subsidiaries.Count == 0)
            {
                string warning = StringTable.BEM();
                MessageDisplay.ShowInformation(owner, warning);
            }
            string messageText = string.Empty;
            SubsidiaryReport report = new SubsidiaryReport(E.aA, procedure, manager, debtor, subsidiaries);
            MessageEditorForm editor = new MessageEditorForm(report, false, null);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.aA));
                ShowDocumentWindow(MessageTypeExtensions.GetTitle(E.aA), null);
            }
        }

        /// <summary>
        /// Same sources as ShowSubsidiaryCreditorDialog, with three differences. Members are
        /// filtered and added through AddDistinctSubsidiaryInfo. There is no empty-list warning.
        /// The client is created and filled only after the editor returns OK, so a cancel leaves
        /// the previous client in place.
        /// </summary>
        public static void ShowFilteredSubsidiaryDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            List<SubsidiaryInfo> subsidiaries = new List<SubsidiaryInfo>();
            IList<OrderBook> members = new FamilyRepository(DbConnectionManager.Connection, procedure.IdentifierValue4).GetLinkedMembers();
            if (!procedure.IsColumn44Null())
            {
                subsidiaries = new JavaScriptSerializer().Deserialize<List<SubsidiaryInfo>>(procedure.aF);
                subsidiaries.ForEach(delegate (SubsidiaryInfo item)
                {
                    item.ДатаТребований = null;
                });
            }
            // One addedKeys set serves the whole loop, so whatever keys AddDistinctSubsidiaryInfo
            // records for one member are still present for the next.
            HashSet<string> addedKeys = new HashSet<string>();
            foreach (OrderBook member in members)
            {
                // A member is used only when it is non-null and has at least one Ordinal entry.
                // Its c() text must also be non-empty and differ from BEm in a binary comparison.
                if (member != null && member.Ordinal != null && member.Ordinal.Any<MeetingRecord>() && !string.IsNullOrEmpty(member.c()) && Operators.CompareString(member.c(), StringTable.BEm(), false) != 0)
                {
                    SubsidiaryReportBuilder.AddDistinctSubsidiaryInfo(member, subsidiaries, addedKeys);
                }
            }
            string messageText = string.Empty;
            SubsidiaryReport report = new SubsidiaryReport(E.Z, procedure, manager, debtor, subsidiaries);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEN());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                CreateDocument(isIndividual);
                FillPartyIdentifiers(manager);
                FillDebtorAndCreditor(debtor, procedure);
                FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.Z));
                ShowDocumentWindow(StringTable.BEn(), null);
            }
        }

        /// <summary>
        /// Sends the subsidiary list for E.G together with one request date shared by all entries.
        /// The entries come first from the stored JSON, with ДатаТребований cleared, and then from
        /// the linked members built with true.
        /// </summary>
        public static void ShowRequestDateDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            DateTime? requestDate = null;
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            List<SubsidiaryInfo> subsidiaries = new List<SubsidiaryInfo>();
            if (!procedure.IsColumn44Null())
            {
                subsidiaries = new JavaScriptSerializer().Deserialize<List<SubsidiaryInfo>>(procedure.aF);
                subsidiaries.ForEach(delegate (SubsidiaryInfo item)
                {
                    item.ДатаТребований = null;
                });
            }
            IList<OrderBook> members = new FamilyRepository(DbConnectionManager.Connection, procedure.IdentifierValue4).GetLinkedMembers();
            foreach (OrderBook member in members)
            {
                subsidiaries.Add(SubsidiaryReportBuilder.CreateSubsidiaryInfo(member, true));
            }
            string messageText = string.Empty;
            SubsidiaryReport report = new SubsidiaryReport(E.G, procedure, manager, debtor, subsidiaries);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEO());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                // The date is kept only when every entry carries the same value. It starts from
                // entry 0 and becomes null when any entry lacks a date or differs from it.
                // Examples: dates X and X give X; X and none give null; entry 0 without a date
                // gives null from the start; a single entry gives its own value. With no entries
                // it stays null.
                if (subsidiaries.Count > 0)
                {
                    requestDate = subsidiaries[0].ДатаТребований;
                    if (requestDate.HasValue && subsidiaries.Count > 1 && !subsidiaries.All((SubsidiaryInfo item) => item.ДатаТребований.HasValue && item.ДатаТребований.GetValueOrDefault() == requestDate.GetValueOrDefault()))
                    {
                        requestDate = null;
                    }
                }
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                if (requestDate.HasValue)
                {
                    // Conversions.ToString formats the date with Visual Basic rules. Without a
                    // date the ao text is sent instead.
                    client.ResourceFilter.SetValue(StringTable.BEo(), Conversions.ToString(requestDate.Value));
                }
                else
                {
                    client.ResourceFilter.SetValue(StringTable.BEo(), StringTable.ao());
                }
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.yg()));
                ShowDocumentWindow(StringTable.yg(), null);
            }
        }

        /// <summary>
        /// Plain message flow with report type E.h and CourtActKind.Unspecified. The Yg text is
        /// used both to resolve the label and as the window title.
        /// </summary>
        public static void ShowPostponementDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.h, procedure, manager, debtor, CourtActKind.Unspecified, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.BEP());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Yg()));
                ShowDocumentWindow(StringTable.Yg(), null);
            }
        }

        /// <summary>
        /// Message for CourtActKind.TerminateProceedings. When the finish model reports
        /// ProductionFinished, the court name, court date and Definition enum name all come from
        /// it. Otherwise the court name comes from the first contact row, and the date and
        /// definition go out empty.
        /// </summary>
        public static void ShowFinishedProcedureDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finishModel = new ManagerProcedureFinishRepository().GetFinishModel(procedure.IdentifierValue4);
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string title = StringTable.BEp();
            string messageText = string.Empty;
            FinishReport report = new FinishReport(E.a, procedure, manager, debtor, finishModel, CourtActKind.TerminateProceedings, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string courtName = string.Empty;
                string courtDate = string.Empty;
                string definition = string.Empty;
                if (finishModel != null && finishModel.ProcedureFinishStatus == global::OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus.ProductionFinished)
                {
                    courtName = finishModel.CourtName;
                    string courtDateText;
                    if (DateTime.Compare(finishModel.CourtDate, DateTime.MinValue) == 0)
                    {
                        courtDateText = string.Empty;
                    }
                    else
                    {
                        DateTime date = finishModel.CourtDate;
                        courtDateText = date.ToString(StringTable.ci());
                    }
                    courtDate = courtDateText;
                    global::OBVEVO.Domain.ManagerProcedure.Definition finishDefinition = finishModel.Definition;
                    // ToString on the enum gives its member name, which is sent under BEq.
                    definition = finishDefinition.ToString();
                }
                else
                {
                    BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                    if (courts.A.ab > 0)
                    {
                        courtName = courts.A[0].b;
                    }
                }
                string dialogName = StringTable.BEQ();
                FillPartyFields(manager, procedure);
                // BEQ maps to NoticeKind.h in GetDialogTypeByName.
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.BEq(), definition);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), courtDate);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BER()));
                ShowDocumentWindow(StringTable.BEr(), null);
                // Tracking happens only when the procedure kind found by id maps to a non-empty
                // ownership code.
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BER(), ownershipCode);
                }
            }
        }

        /// <summary>
        /// flag switches between two titles and two tracking event names, and it is passed on to
        /// FlagReport. The court name is read before the editor opens, and the date sent is the
        /// text of DateValue2's date part. Tracking needs both a non-empty event name and a
        /// non-empty ownership code.
        /// </summary>
        public static void ShowLetterDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, bool flag = false)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string courtName = string.Empty;
            BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = courts.A[0].b;
            }
            string title = flag ? StringTable.BEs() : StringTable.BES();
            string messageText = string.Empty;
            FlagReport report = new FlagReport(procedure, manager, debtor, flag);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string dialogName = StringTable.BET();
                FillPartyFields(manager, procedure);
                // BET maps to NoticeKind.F in GetDialogTypeByName.
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(procedure.DateValue2.Date));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(E.a));
                ShowDocumentWindow(StringTable.BEr(), null);
                string eventName = flag ? StringTable.BEU() : StringTable.BEt();
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(eventName) && !string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), eventName, ownershipCode);
                }
            }
        }

        /// <summary>
        /// Chooses the act kind and dialog name by procedure type. E gives CompleteRestructuring. e
        /// and F give CompleteAssetSale. Secondary, b, Primary and d give CompleteLiquidation. Any
        /// other type keeps Unspecified and an empty dialog name. Court data come from the finish
        /// model when it is Completed. This method writes no SaveProcedureState value, unlike
        /// ShowFinishedProcedureDialog.
        /// </summary>
        public static void ShowReleaseDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finishModel = new ManagerProcedureFinishRepository().GetFinishModel(procedure.IdentifierValue4);
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            // The procedure type is looked up once. It decides both whether the release type is
            // sent and which act kind and dialog name are used.
            RecordHelper.OwnershipType2 procedureType = RecordHelper.FindAssetType(procedureId, null);
            string courtName = string.Empty;
            string courtDate = string.Empty;
            string releaseType = string.Empty;
            if (finishModel != null && finishModel.ProcedureFinishStatus == global::OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus.Completed)
            {
                courtName = finishModel.CourtName;
                string courtDateText;
                if (DateTime.Compare(finishModel.CourtDate, DateTime.MinValue) == 0)
                {
                    courtDateText = string.Empty;
                }
                else
                {
                    DateTime date = finishModel.CourtDate;
                    courtDateText = date.ToString(StringTable.ci());
                }
                courtDate = courtDateText;
                // For type E the release type is not sent, so BEq stays empty even for a completed
                // procedure.
                if (procedureType != RecordHelper.OwnershipType2.E)
                {
                    global::OBVEVO.Domain.ManagerProcedure.ReleaseType release = finishModel.ReleaseType;
                    releaseType = release.ToString();
                }
            }
            else
            {
                BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                if (courts.A.ab > 0)
                {
                    courtName = courts.A[0].b;
                }
            }
            string dialogName = string.Empty;
            CourtActKind actKind = CourtActKind.Unspecified;
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.E:
                    actKind = CourtActKind.CompleteRestructuring;
                    dialogName = StringTable.BEu();
                    break;
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    actKind = CourtActKind.CompleteAssetSale;
                    dialogName = StringTable.BEV();
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    actKind = CourtActKind.CompleteLiquidation;
                    dialogName = StringTable.BEv();
                    break;
            }
            string title = StringTable.BEW();
            string messageText = string.Empty;
            FinishReport report = new FinishReport(E.a, procedure, manager, debtor, finishModel, actKind, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                FillPartyFields(manager, procedure);
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.BEq(), releaseType);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), courtDate);
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BEr()));
                ShowDocumentWindow(StringTable.BEr(), null);
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BEr(), ownershipCode);
                }
            }
        }

        /// <summary>
        /// Opens a document without any message editor. The procedure row is needed to find the
        /// manager and debtor, so its own count is checked first, and CheckProcedureData then tests
        /// all three. The client is always created as for a non-individual debtor, and
        /// FillDebtorAndCreditor is not called, so only the values below are sent.
        /// </summary>
        public static void ShowProcedureStartDialog(Guid procedureId)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            if (procedures.A.au == 0)
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet managers = DebtorRepository2.B(procedure.A);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            CreateDocument(false);
            FillPartyIdentifiers(manager);
            // Interaction.IIf evaluates both arguments before choosing, so debtor.C is read even
            // when ar() returns true and ao is the value sent.
            string debtorCode = Conversions.ToString(Interaction.IIf(debtor.ar(), StringTable.ao(), debtor.C));
            string procedureName = string.Empty;
            // Types not listed, such as B, D, b and d, leave the procedure name empty.
            switch (RecordHelper.FindAssetType(procedure.a, null))
            {
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    procedureName = StringTable.CachedString953();
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Primary:
                    procedureName = StringTable.CachedString952();
                    break;
                case RecordHelper.OwnershipType2.E:
                    procedureName = StringTable.BEw();
                    break;
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    procedureName = StringTable.BEX();
                    break;
            }
            client.ResourceFilter.SetValue(StringTable.LocalText702(), debtorCode);
            // G is trimmed here, while FillDebtorAndCreditor sends it untrimmed under a different
            // key.
            client.ResourceFilter.SetValue(StringTable.BEx(), procedure.G.Trim());
            client.ResourceFilter.SetValue(StringTable.BEY(), procedureName);
            ShowDocumentWindow(StringTable.BEy(), null);
        }

        /// <summary>
        /// Generic message flow for any message type. E.A only adds an information message before
        /// continuing. The act kind comes from GetTermByCategory for the type, the term and the
        /// debtor kind. The client is created after OK, and the act kind is sent under BeA as its
        /// string attribute value.
        /// </summary>
        public static void ShowProcedureDialogWithMode(IWin32Window owner, Guid procedureId, E messageType, string term)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            if (!procedures.A.Any<ManagerProcedureDataSet.ManagerProcedureRow>())
            {
                MessageBox.Show(StringTable.Bde(), StringTable.BdF());
                return;
            }
            if (messageType == E.A)
            {
                MessageDisplay.ShowInformation(owner, StringTable.BEZ());
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet managers = DebtorRepository2.B(procedure.A);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CourtActKind actKind = FormatHelper.GetTermByCategory(messageType, term, isIndividual);
            // For E.a an Unspecified act kind shows a notice, but the editor still opens with that
            // act kind.
            if ((messageType == E.a && (actKind == CourtActKind.Unspecified || actKind == CourtActKind.Unspecified)))
            {
                MessageDisplay.ShowInformation(owner, StringTable.BEz());
            }
            ReportBase report = new ReportBase(messageType, procedure, manager, debtor, actKind, null);
            // true is passed as the second editor argument, unlike every other report-based editor
            // in this class.
            MessageEditorForm editor = new MessageEditorForm(report, true, null);
            if (editor.ShowDialog(owner) != DialogResult.OK)
            {
                return;
            }
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillPartyFields(manager, procedure);
            client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.FormatCategory(messageType));
            client.ResourceFilter.SetValue(StringTable.BdI(), editor.GetMessageText());
            client.ResourceFilter.SetValue(StringTable.BeA(), AttributeExtensions.GetStringValue(actKind));
            ShowDocumentWindow(StringTable.Bea(), null);
        }

        /// <summary>
        /// Assembles a long foundation text from StringTable fragments and values of the three
        /// rows. The parts are an opening court paragraph, the debtor description, a phrase chosen
        /// by procedure type, a second court paragraph or a capitalized procedure text, and the
        /// manager's details and registry data.
        /// </summary>
        [Obsolete("Use OBVEVO.Data.ManagerProcedure.Controllers.ManagerProcedureController.GetFoundation(...)")]
        public static string BuildFoundationText(ManagerDataSet.ManagerRow manager, ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, bool fullDebtorInfo, RecordHelper.OwnershipType2 procedureType)
        {
            StringBuilder text = new StringBuilder();
            // A non-zero ShortValue1 chooses BeB as the opening and zero chooses Beb.
            if (procedure.ShortValue1 != 0)
            {
                text.Append(StringTable.BeB());
            }
            else
            {
                text.Append(StringTable.Beb());
            }
            // The court row is taken at index 0 without a count check, so this method needs a
            // court row for IdentifierValue2. The genitive court name is reused in the second
            // paragraph.
            string courtName = TextUtils.DeclinePhrase(AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0].b, Padezh.Genitive);
            text.Append(courtName);
            text.Append(StringTable.Vi()).Append(procedure.DateValue1.ToShortDateString() + StringTable.Ti());
            if (!procedure.IsColumn36Null())
            {
                text.Append(StringTable.aON());
                text.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.aOn());
            }
            text.Append(StringTable.aOO()).Append(procedure.f).Append(StringTable.d());
            if (fullDebtorInfo)
            {
                // This branch runs only when fullDebtorInfo is true, so BuildDebtorDescription
                // always receives useNominative true here. The extra field is included only for
                // type F.
                text.Append(BuildDebtorDescription(debtor, fullDebtorInfo, procedureType == RecordHelper.OwnershipType2.F));
            }
            else
            {
                text.Append(debtor.B);
                text.Append(StringTable.aOE()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.aOe()));
                text.Append(StringTable.aDZ()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.BeC()));
                text.Append(StringTable.aOF());
                text.Append(TextUtils.JoinParts(debtor.h, debtor.I, debtor.i, debtor.J, TextUtils.JoinMode.Compact)).Append(StringTable.aki());
            }
            string procedureText = string.Empty;
            string roleText = string.Empty;
            string foundationText = string.Empty;
            // The switch picks three texts per type. Types not listed, Secondary and Primary among
            // them, use the default case. That case shares procedureText and roleText with b and d
            // but has its own foundation text, BeF.
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    procedureText = StringTable.avk();
                    roleText = StringTable.anZ();
                    foundationText = StringTable.Bec();
                    break;
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    procedureText = StringTable.avK();
                    roleText = StringTable.anw();
                    foundationText = StringTable.BeD();
                    break;
                case RecordHelper.OwnershipType2.E:
                    procedureText = StringTable.avl();
                    roleText = StringTable.aOB();
                    foundationText = StringTable.Bed();
                    break;
                case RecordHelper.OwnershipType2.e:
                    procedureText = StringTable.avl();
                    roleText = StringTable.aOB();
                    // For type e, LocalText538 is inserted into the phrase only when debtor.Y is
                    // false; otherwise an empty string takes its place.
                    foundationText = string.Format(StringTable.BeE(), debtor.Y ? string.Empty : StringTable.LocalText538());
                    break;
                case RecordHelper.OwnershipType2.F:
                    procedureText = StringTable.avl();
                    roleText = StringTable.aOB();
                    // For type F, the status description goes through EnsureEnding so that it ends
                    // with BJ before being inserted.
                    foundationText = string.Format(StringTable.CachedString784(), EnsureEnding(ProcedureService.DescribeElrolorStatus(procedure, debtor)));
                    break;
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.d:
                    procedureText = StringTable.avL();
                    roleText = StringTable.ant();
                    foundationText = StringTable.Bee();
                    break;
                default:
                    procedureText = StringTable.avL();
                    roleText = StringTable.ant();
                    foundationText = StringTable.BeF();
                    break;
            }
            text.Append(foundationText).Append(StringTable.CachedString745()).Append(StringTable.CachedString745());
            // ~ShortValue2 is zero only when ShortValue2 is -1. Every other value, 0 included,
            // takes this branch, and -1 goes to the else branch. Example: ShortValue2 = 0 gives ~0
            // = -1, which is not 0, so the branch runs.
            if (~procedure.ShortValue2 != 0)
            {
                text.Append(StringTable.BeB()).Append(courtName);
                text.Append(StringTable.Vi()).Append(procedure.DateValue3.ToShortDateString() + StringTable.Ti());
                if (!procedure.IsColumn37Null())
                {
                    text.Append(StringTable.aON()).Append(procedure.DateValue14.ToShortDateString() + StringTable.Ti()).Append(StringTable.aB());
                }
                text.Append(StringTable.aOO()).Append(procedure.f);
                text.Append(StringTable.d()).Append(procedureText);
            }
            else
            {
                // Upper-cases the first character of procedureText and keeps the rest; for example
                // "abc" becomes "Abc". procedureText must hold at least one character for the
                // index to work.
                char first = procedureText[0];
                text.Append(first.ToString().ToUpper()).Append(procedureText.Substring(1));
            }
            // LocalText538 is inserted only when manager.Column05 is false.
            text.AppendFormat(StringTable.Bef(), manager.Column05 ? string.Empty : StringTable.LocalText538());
            // The manager name falls back in steps: the aMg value, then Column07, Column06,
            // Column08 and Column09 joined compactly, and finally the anr text.
            string managerName = ProcedureService.GetRowValueText(manager, StringTable.aMg(), string.Empty);
            if (string.IsNullOrEmpty(managerName))
            {
                managerName = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Compact);
            }
            if (string.IsNullOrEmpty(managerName))
            {
                managerName = StringTable.anr();
            }
            string managerAddress = DebtorRepository2.A(manager.Column01, false, null, false, null);
            // Interaction.IIf evaluates both value arguments, so FormatSplitName runs even when
            // the aiJ field is DBNull. DBNull.ToString returns an empty string, and anK is the
            // value chosen in that case. The registry text below follows the same DBNull-to-anK
            // rule for the aMI and aMi fields.
            string managerRequisites = string.Format(StringTable.BeG(), manager.Column30, Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.aiJ()])), StringTable.anK(), ProcedureService.FormatSplitName(manager[StringTable.aiJ()].ToString())), roleText, managerName);
            string registryText = string.Format(StringTable.ank(), RuntimeHelpers.GetObjectValue(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.aMI()])), StringTable.anK(), RuntimeHelpers.GetObjectValue(manager[StringTable.aMI()]))), RuntimeHelpers.GetObjectValue(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.aMi()])), StringTable.anK(), RuntimeHelpers.GetObjectValue(manager[StringTable.aMi()]))));
            text.Append(managerAddress);
            text.Append(managerRequisites);
            text.Append(StringTable.Beg());
            // Column16 is declined into the genitive when present; a null or empty value gives
            // anr.
            if (manager.IsColumn16Null() || string.IsNullOrEmpty(manager.Column16))
            {
                text.Append(StringTable.anr());
            }
            else
            {
                text.Append(DebtorRepository2.A(manager.Column16, Padezh.Genitive));
            }
            text.Append(StringTable.VK());
            text.Append(registryText);
            text.Append(StringTable.anl()).Append(manager.Column18).Append(StringTable.aOf());
            return text.ToString();
        }

        /// <summary>
        /// Writes Column38 under BeH, and the CommonHelpers.DecryptText result of Column39 under
        /// apH. Each is written only when non-null and non-empty. A skipped value leaves whatever
        /// the filter already held for that key.
        /// </summary>
        public static void FillPartyIdentifiers(ManagerDataSet.ManagerRow manager)
        {
            if (!manager.IsColumn38Null() && !string.IsNullOrEmpty(manager.Column38))
            {
                client.ResourceFilter.SetValue(StringTable.BeH(), manager.Column38);
            }
            if (!manager.IsColumn39Null() && !string.IsNullOrEmpty(manager.Column39))
            {
                client.ResourceFilter.SetValue(StringTable.apH(), CommonHelpers.DecryptText(manager.Column39));
            }
        }

        /// <summary>
        /// Maps the procedure type and debtor kind to a ManagerRole by numeric value. Each group of
        /// types has a pair of values, the individual one being one above the other. Example: B
        /// with an individual debtor gives 4 and otherwise 3; E, e or F gives 10 or 9. Unlisted
        /// types give ManagerRole.A for both kinds.
        /// </summary>
        public static ManagerRole GetManagerRole(RecordHelper.OwnershipType2 procedureType, bool isIndividual)
        {
            RecordHelper.OwnershipType2 type = procedureType;
            ManagerRole role;
            switch (type)
            {
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    role = (isIndividual ? ((ManagerRole)6) : ((ManagerRole)5));
                    break;
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    role = (isIndividual ? ((ManagerRole)4) : ((ManagerRole)3));
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    role = (isIndividual ? ((ManagerRole)8) : ((ManagerRole)7));
                    break;
                case RecordHelper.OwnershipType2.E:
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    role = (isIndividual ? ((ManagerRole)10) : ((ManagerRole)9));
                    break;
                default:
                    role = ManagerRole.A;
                    break;
            }
            return role;
        }

        /// <summary>
        /// Turns a dialog name back into a NoticeKind by exact, case-sensitive comparison. The
        /// names are checked in order and the first match returns, and a name matching none returns
        /// NoticeKind.A. The dialogs send the same name under Bdl and pass it here for
        /// SaveProcedureState, so a new dialog name needs an entry here to get its own kind.
        /// </summary>
        public static NoticeKind GetDialogTypeByName(string dialogName)
        {
            string name = dialogName;
            if (Operators.CompareString(name, StringTable.BEQ(), false) == 0)
            {
                return NoticeKind.h;
            }
            if (Operators.CompareString(name, StringTable.BeK(), false) == 0)
            {
                return NoticeKind.f;
            }
            if (Operators.CompareString(name, StringTable.Bej(), false) == 0)
            {
                return NoticeKind.B;
            }
            if (Operators.CompareString(name, StringTable.Bek(), false) == 0)
            {
                return NoticeKind.G;
            }
            if (Operators.CompareString(name, StringTable.Beh(), false) == 0)
            {
                return NoticeKind.b;
            }
            if (Operators.CompareString(name, StringTable.BeJ(), false) == 0)
            {
                return NoticeKind.K;
            }
            if (Operators.CompareString(name, StringTable.BET(), false) == 0)
            {
                return NoticeKind.F;
            }
            if (Operators.CompareString(name, StringTable.BEk(), false) == 0)
            {
                return NoticeKind.L;
            }
            if (Operators.CompareString(name, StringTable.BeI(), false) == 0)
            {
                return NoticeKind.a;
            }
            if (Operators.CompareString(name, StringTable.Bdk(), false) == 0)
            {
                return NoticeKind.c;
            }
            if (Operators.CompareString(name, StringTable.Bdo(), false) == 0)
            {
                return NoticeKind.e;
            }
            if (Operators.CompareString(name, StringTable.Bei(), false) == 0)
            {
                return NoticeKind.j;
            }
            return NoticeKind.A;
        }

        /// <summary>
        /// Serializes a Shipment with Newtonsoft and stores the JSON under BeL. It holds the notice
        /// kind and the manager role for the procedure's type, with procedure.al passed as the
        /// individual flag. It also holds DateValue1, DateValue6 or DateTime.MinValue when Column04
        /// is null, and DateValue8 only when Column15 is non-null.
        /// </summary>
        public static void SaveProcedureState(ManagerProcedureDataSet.ManagerProcedureRow procedure, NoticeKind kind)
        {
            Shipment settings = new Shipment();
            settings.A(kind);
            settings.A(GetManagerRole(RecordHelper.FindAssetType(procedure.a, null), procedure.al));
            DateTime? dateTime = procedure.DateValue1;
            // The conditional rebuilds the same nullable value. DateValue1 is a DateTime, so the
            // DateTime? passed here always has a value.
            settings.A((dateTime.HasValue ? new DateTime?(dateTime.GetValueOrDefault()) : default(DateTime?)));
            // A null Column04 gives DateTime.MinValue, so B always receives a value and never
            // null.
            dateTime = new DateTime?(procedure.IsColumn04Null() ? DateTime.MinValue : procedure.DateValue6);
            settings.B((dateTime.HasValue ? new DateTime?(dateTime.GetValueOrDefault()) : default(DateTime?)));
            if (!procedure.IsColumn15Null())
            {
                DateTime periodDate = procedure.DateValue8;
                settings.xwm(new DateTime?(periodDate));
            }
            client.ResourceFilter.SetValue(StringTable.BeL(), JsonConvert.SerializeObject(settings));
        }

        /// <summary>
        /// Older form of ShowRecoveryDialog. With messageText null, the text comes from
        /// BuildElrolorProcedureMessage and is edited in a text-based MessageEditorForm, and a
        /// cancel ends the method. A non-null messageText is sent as given, without any editor.
        /// Tracking runs before the fields are written, whether or not an editor was shown.
        /// </summary>
        [Obsolete("Use PostElrolorMessage2(...)")]
        public static void ShowLegacyRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, string messageText = null)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            // FillDebtorRequestFields runs before the other fills here, the reverse of most
            // dialogs. FillDebtorAndCreditor then writes LocalText702 again with the same debtor.C
            // value.
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            string text = messageText;
            if (Information.IsNothing(messageText))
            {
                text = ProcedureService.BuildElrolorProcedureMessage(procedure);
                MessageEditorForm editor = new MessageEditorForm(text, StringTable.Bel(), StringTable.BeM(), procedure.IdentifierValue4);
                if (editor.ShowDialog(owner) != DialogResult.OK)
                {
                    return;
                }
                // The edited text is read from the editor's Comment property, not from
                // GetMessageText as in the report-based editors.
                text = editor.Comment;
            }
            RecordHelper.OwnershipType2 procedureType = RecordHelper.FindAssetType(procedure.a, null);
            string dialogName = string.Empty;
            // Types not listed leave dialogName empty, and GetDialogTypeByName then gives
            // NoticeKind.A for a name that matches none of its entries.
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    dialogName = StringTable.Beh();
                    break;
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    dialogName = StringTable.BeI();
                    break;
                case RecordHelper.OwnershipType2.E:
                    dialogName = StringTable.Bei();
                    break;
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    dialogName = StringTable.BeJ();
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    dialogName = StringTable.Bej();
                    break;
            }
            string ownershipCode = RecordHelper.GetOwnershipCode(procedureType);
            ReportUploader.GetInstance().Track(StringTable.Bem(), StringTable.BeN(), ownershipCode);
            FillPartyFields(manager, procedure);
            SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
            client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
            client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
            client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(procedure.DateValue1.Date));
            client.ResourceFilter.SetValue(StringTable.BdI(), text);
            // Ben is sent only for an individual debtor whose Column04 is non-null, as the short
            // date of DateValue6.
            if (isIndividual && !procedure.IsColumn04Null())
            {
                client.ResourceFilter.SetValue(StringTable.Ben(), procedure.DateValue6.ToShortDateString());
            }
            client.ResourceFilter.SetValue(StringTable.BdP(), FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, true));
            client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BeM()));
            ShowDocumentWindow(StringTable.BdQ(), null);
        }

        /// <summary>
        /// The procedure type chooses both the dialog name and the act kind for the report. After
        /// OK, the same fields as in ShowLegacyRequestDialog are written. Tracking happens only
        /// after OK, unlike the legacy method.
        /// </summary>
        public static void ShowRecoveryDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            RecordHelper.OwnershipType2 procedureType = RecordHelper.FindAssetType(procedure.a, null);
            string ownershipCode = RecordHelper.GetOwnershipCode(procedureType);
            string dialogName = string.Empty;
            CourtActKind actKind = CourtActKind.Unspecified;
            // Example: type A gives dialog name BeI and IntroduceObservation, and
            // GetDialogTypeByName then maps BeI to NoticeKind.a. Types not listed keep Unspecified
            // and an empty name.
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    dialogName = StringTable.Beh();
                    actKind = CourtActKind.IntroduceExternalManagement;
                    break;
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    dialogName = StringTable.BeI();
                    actKind = CourtActKind.IntroduceObservation;
                    break;
                case RecordHelper.OwnershipType2.E:
                    dialogName = StringTable.Bei();
                    actKind = CourtActKind.IndividualRestructuring;
                    break;
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    dialogName = StringTable.BeJ();
                    actKind = CourtActKind.IndividualAssetSale;
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    dialogName = StringTable.Bej();
                    actKind = CourtActKind.DeclareLiquidation;
                    break;
            }
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, actKind, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, StringTable.Bel());
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                ReportUploader.GetInstance().Track(StringTable.Bem(), StringTable.BeN(), ownershipCode);
                FillPartyFields(manager, procedure);
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(procedure.DateValue1.Date));
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                if (isIndividual && !procedure.IsColumn04Null())
                {
                    client.ResourceFilter.SetValue(StringTable.Ben(), procedure.DateValue6.ToShortDateString());
                }
                client.ResourceFilter.SetValue(StringTable.BdP(), FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, true));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BeM()));
                ShowDocumentWindow(StringTable.BdQ(), null);
            }
        }

        /// <summary>
        /// Non-interactive version of ShowRecoveryDialog. messageText is sent as given, and the
        /// window is opened with the owner, so a window that already exists is shown modally. An
        /// empty procedure result throws ArgumentNullException instead of showing the message box
        /// used elsewhere.
        /// </summary>
        public static void ShowMessageWithText(Guid procedureId, string messageText, IWin32Window owner = null)
        {
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            if (procedures.A.au == 0)
            {
                throw new ArgumentNullException(StringTable.BeO());
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(procedure.B);
            ManagerDataSet managers = DebtorRepository2.B(procedure.A);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            DebtorTable.DebtorRow debtor = debtors.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            // The values passed as ids are read from the rows already loaded.
            // FillDebtorRequestFields reloads the debtor and procedure from them.
            FillDebtorRequestFields(debtor.A, isIndividual, manager.Column01, procedure.a);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            RecordHelper.OwnershipType2 procedureType = RecordHelper.FindAssetType(procedure.a, null);
            string dialogName = string.Empty;
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    dialogName = StringTable.Beh();
                    break;
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    dialogName = StringTable.BeI();
                    break;
                case RecordHelper.OwnershipType2.E:
                    dialogName = StringTable.Bei();
                    break;
                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    dialogName = StringTable.BeJ();
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    dialogName = StringTable.Bej();
                    break;
            }
            FillPartyFields(manager, procedure);
            SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
            client.ResourceFilter.SetValue(StringTable.BdE(), procedure.E);
            client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
            client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(procedure.DateValue1.Date));
            client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
            if (isIndividual && !procedure.IsColumn04Null())
            {
                client.ResourceFilter.SetValue(StringTable.Ben(), procedure.DateValue6.ToShortDateString());
            }
            client.ResourceFilter.SetValue(StringTable.BdP(), FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, true));
            client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.BeM()));
            ShowDocumentWindow(StringTable.BdQ(), owner);
        }

        /// <summary>
        /// All three ids are ignored; only the Beo information message is shown, with no owner
        /// window.
        /// </summary>
        public static void ShowNotAvailableMessage(Guid managerId, Guid procedureId, Guid debtorId)
        {
            MessageDisplay.ShowInformation(null, StringTable.Beo());
        }

        /// <summary>
        /// Reloads the debtor row and the procedure row by id, taking row 0 of each, and writes the
        /// debtor's details under about twenty keys. Individual debtors get their name parts. Other
        /// debtors get a capitalized b value under BeP. The dialogs call it after
        /// CheckProcedureData has confirmed rows for the same ids.
        /// </summary>
        public static void FillDebtorRequestFields(Guid debtorId, bool isIndividual, Guid managerId, Guid procedureId)
        {
            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorDefault(debtorId).A[0];
            string addressLine = string.Empty;
            string contactLine;
            // Joins i and J with LocalText487 only when both are non-empty, and | evaluates both
            // tests. Example: i "x" with J empty gives "x"; both set gives i, the separator, then
            // J. The second line below follows the same rule for k and L.
            if (string.IsNullOrEmpty(debtor.i) | string.IsNullOrEmpty(debtor.J))
            {
                contactLine = debtor.i + debtor.J;
            }
            else
            {
                contactLine = debtor.i + StringTable.LocalText487() + debtor.J;
            }
            string secondLine;
            if (string.IsNullOrEmpty(debtor.k) | string.IsNullOrEmpty(debtor.L))
            {
                secondLine = debtor.k + debtor.L;
            }
            else
            {
                secondLine = debtor.k + StringTable.LocalText487() + debtor.L;
            }
            // With l set, the line is nx, l, aki, then M; otherwise it is M alone.
            if (!string.IsNullOrEmpty(debtor.l))
            {
                addressLine = StringTable.nx() + debtor.l + StringTable.aki() + debtor.M;
            }
            else
            {
                addressLine = debtor.M;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadBooking(managerId, procedureId, debtorId).A[0];
            // Each of four columns is read by name, a DBNull value becomes ao, and
            // JoinWithSeparators combines the four results.
            string joinedAddress = TextUtils.JoinWithSeparators(Conversions.ToString(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(debtor[StringTable.ach()])), StringTable.ao(), RuntimeHelpers.GetObjectValue(debtor[StringTable.ach()]))), Conversions.ToString(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(debtor[StringTable.acI()])), StringTable.ao(), RuntimeHelpers.GetObjectValue(debtor[StringTable.acI()]))), Conversions.ToString(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(debtor[StringTable.aci()])), StringTable.ao(), RuntimeHelpers.GetObjectValue(debtor[StringTable.aci()]))), Conversions.ToString(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(debtor[StringTable.acJ()])), StringTable.ao(), RuntimeHelpers.GetObjectValue(debtor[StringTable.acJ()]))));
            if (isIndividual)
            {
                // The first part goes to BeP only when SplitByWordType returns exactly four parts.
                // Otherwise BeP is not written for an individual and keeps any earlier value.
                string[] nameParts = TextUtils.SplitByWordType(debtor.B);
                if (nameParts.Length == 4)
                {
                    client.ResourceFilter.SetValue(StringTable.BeP(), nameParts[0]);
                }
                // Each value is sent as empty when its paired flag method (bi, bg, bh, br, bq, bk)
                // returns true. ab is formatted with the current culture's short date pattern.
                client.ResourceFilter.SetValue(StringTable.Bep(), debtor.bi() ? string.Empty : debtor.x);
                client.ResourceFilter.SetValue(StringTable.BeQ(), debtor.bg() ? string.Empty : debtor.w);
                client.ResourceFilter.SetValue(StringTable.Beq(), debtor.bh() ? string.Empty : debtor.X);
                client.ResourceFilter.SetValue(StringTable.BeR(), debtor.br() ? string.Empty : debtor.aC);
                client.ResourceFilter.SetValue(StringTable.Ber(), debtor.bq() ? string.Empty : debtor.ab.ToShortDateString());
                client.ResourceFilter.SetValue(StringTable.BeS(), debtor.bk() ? string.Empty : debtor.y);
            }
            else
            {
                string capitalizedForm;
                // Upper-cases only the first character: "abc" becomes "Abc". When aq() returns
                // true or b is empty, an empty string is sent.
                if (!debtor.aq() && !string.IsNullOrEmpty(debtor.b))
                {
                    char first = debtor.b[0];
                    capitalizedForm = first.ToString().ToUpper() + debtor.b.Substring(1);
                }
                else
                {
                    capitalizedForm = string.Empty;
                }
                string legalForm = capitalizedForm;
                client.ResourceFilter.SetValue(StringTable.BeP(), legalForm);
            }
            client.ResourceFilter.SetValue(StringTable.Bes(), joinedAddress);
            client.ResourceFilter.SetValue(StringTable.BeT(), debtor.bs() ? string.Empty : debtor.ac);
            client.ResourceFilter.SetValue(StringTable.LocalText702(), debtor.C);
            client.ResourceFilter.SetValue(StringTable.Bet(), debtor.a);
            client.ResourceFilter.SetValue(StringTable.BeU(), debtor.B);
            client.ResourceFilter.SetValue(StringTable.Beu(), addressLine);
            client.ResourceFilter.SetValue(StringTable.BeV(), contactLine);
            // debtor.D is written under two keys, LocalText703 and Bev.
            client.ResourceFilter.SetValue(StringTable.LocalText703(), debtor.D);
            client.ResourceFilter.SetValue(StringTable.Bev(), debtor.D);
            client.ResourceFilter.SetValue(StringTable.BeW(), secondLine);
            client.ResourceFilter.SetValue(StringTable.Bew(), debtor.E);
            // The procedure reloaded above is used only for this last value.
            client.ResourceFilter.SetValue(StringTable.BeX(), FormatHelper.FormatParty(procedure));
        }

        /// <summary>
        /// Builds the decision text for a bidding message. With a bidding object, it writes one
        /// numbered entry per lot for each of several lot properties, plus term, auction and
        /// filling-period lines. Without one, it appends a fixed sequence of texts. Account details
        /// in both forms come from BuildAccountText, once for debtorAccount and once for
        /// restAccount.
        /// </summary>
        public static string BuildDecisionText(object bidding, string managerName, ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, bool isIndividual, AccountSet.AccountEntry debtorAccount, AccountSet.AccountEntry restAccount)
        {
            RecordHelper.FindAssetType(procedure.a, null);
            StringBuilder text = new StringBuilder();
            string documentText = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, false, true, true);
            text.Append(StringTable.Bex());
            if (bidding != null)
            {
                // Interaction.IIf evaluates both value arguments, so each section is indexed even
                // when the lookup reports the key absent. In ShowManagerChoiceDialog the ?: form
                // indexes only after the lookup.
                Dictionary<string, object> fillingStart = (Dictionary<string, object>)Interaction.IIf(Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                {
                    StringTable.BdT()
                }, null, null, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                {
                    StringTable.BdT()
                }, null)), null);
                Dictionary<string, object> fillingEnd = (Dictionary<string, object>)Interaction.IIf(Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                {
                    StringTable.Bdt()
                }, null, null, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                {
                    StringTable.Bdt()
                }, null)), null);
                Dictionary<string, object> auctionDate = (Dictionary<string, object>)Interaction.IIf(Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                {
                    StringTable.BdU()
                }, null, null, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                {
                    StringTable.BdU()
                }, null)), null);
                Dictionary<string, object> terms = (Dictionary<string, object>)Interaction.IIf(Conversions.ToBoolean(NewLateBinding.LateGet(bidding, null, StringTable.Bds(), new object[]
                {
                    StringTable.Bdu()
                }, null, null, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                {
                    StringTable.Bdu()
                }, null)), null);
                // The lot count is read late-bound through the member named by StringTable.wn()
                // every time it is needed. Each lot is a dictionary keyed by StringTable texts.
                object lots = RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(bidding, new object[]
                {
                    StringTable.BEC()
                }, null));
                int lastIndex;
                int index;
                // Loops from 0 to count - 1; with zero lots lastIndex is -1 and the body never
                // runs. The numbers written into the text are 1-based. Example with three lots:
                // entries 1, 2 and 3, with the aaT separator after the first two and ao after the
                // last.
                for (lastIndex = Conversions.ToInteger(Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1)), index = 0; index <= lastIndex; index = checked(index + 1))
                {
                    Dictionary<string, object> lot = (Dictionary<string, object>)NewLateBinding.LateIndexGet(lots, new object[]
                    {
                        index
                    }, null);
                    text.AppendFormat(StringTable.BeY(), checked(index + 1), RuntimeHelpers.GetObjectValue(lot[StringTable.Bey()]));
                    text.Append(StringTable.BeZ());
                    // An empty BFA value is replaced by aGL before formatting.
                    text.AppendFormat(StringTable.Bez(), RuntimeHelpers.GetObjectValue(Operators.ConditionalCompareObjectEqual(lot[StringTable.BFA()], string.Empty, false) ? StringTable.aGL() : lot[StringTable.BFA()]), Operators.ConditionalCompareObjectLess(index, Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1), false) ? StringTable.aaT() : StringTable.ao());
                }
                // With no lots, the BFa text is appended in place of the lot entries.
                if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 0, false))
                {
                    text.Append(StringTable.BFa());
                }
                // The term text depends on which of the BFB and Wd values are empty. Both empty
                // gives BFb. One empty gives the format that shows only the other. Both set gives
                // BFD with both. A missing terms section, or a missing key, gives BFd.
                if (terms != null && terms.ContainsKey(StringTable.BFB()) && terms.ContainsKey(StringTable.Wd()))
                {
                    if (terms[StringTable.BFB()].Equals(string.Empty) && terms[StringTable.Wd()].Equals(string.Empty))
                    {
                        text.Append(StringTable.BFb());
                    }
                    else if (terms[StringTable.BFB()].Equals(string.Empty))
                    {
                        text.AppendFormat(StringTable.BFC(), terms[StringTable.Wd()]);
                    }
                    else if (terms[StringTable.Wd()].Equals(string.Empty))
                    {
                        text.AppendFormat(StringTable.BFc(), terms[StringTable.BFB()]);
                    }
                    else
                    {
                        text.AppendFormat(StringTable.BFD(), terms[StringTable.BFB()], terms[StringTable.Wd()]);
                    }
                }
                else
                {
                    text.AppendFormat(StringTable.BFd(), new object[0]);
                }
                // The day defaults to BFE and the time to TJ. A non-empty Bdv value is converted
                // with Conversions.ToDate and formatted in long form, and a non-empty Bdw value is
                // used as text. The same rule is repeated below for the filling start and end.
                string auctionDay = StringTable.BFE();
                if (auctionDate.ContainsKey(StringTable.Bdv()) && !auctionDate[StringTable.Bdv()].Equals(string.Empty))
                {
                    auctionDay = CommonHelpers.FormatDate(Conversions.ToDate(auctionDate[StringTable.Bdv()]), CommonHelpers.DateMode.Long);
                }
                string auctionTime = StringTable.TJ();
                if (auctionDate.ContainsKey(StringTable.Bdw()) && !auctionDate[StringTable.Bdw()].Equals(string.Empty))
                {
                    auctionTime = Conversions.ToString(auctionDate[StringTable.Bdw()]);
                }
                text.AppendFormat(StringTable.BFe(), auctionDay, auctionTime);
                text.Append(StringTable.BFF());
                string startDay = StringTable.BFE();
                if (fillingStart.ContainsKey(StringTable.Bdv()) && !fillingStart[StringTable.Bdv()].Equals(string.Empty))
                {
                    startDay = CommonHelpers.FormatDate(Conversions.ToDate(fillingStart[StringTable.Bdv()]), CommonHelpers.DateMode.Long);
                }
                string startTime = StringTable.TJ();
                if (fillingStart.ContainsKey(StringTable.Bdw()) && !fillingStart[StringTable.Bdw()].Equals(string.Empty))
                {
                    startTime = Conversions.ToString(fillingStart[StringTable.Bdw()]);
                }
                string endDay = StringTable.BFE();
                if (fillingEnd.ContainsKey(StringTable.Bdv()) && !fillingEnd[StringTable.Bdv()].Equals(string.Empty))
                {
                    endDay = CommonHelpers.FormatDate(Conversions.ToDate(fillingEnd[StringTable.Bdv()]), CommonHelpers.DateMode.Long);
                }
                string endTime = StringTable.TJ();
                if (fillingEnd.ContainsKey(StringTable.Bdw()) && !fillingEnd[StringTable.Bdw()].Equals(string.Empty))
                {
                    endTime = Conversions.ToString(fillingEnd[StringTable.Bdw()]);
                }
                text.AppendFormat(StringTable.BFf(), startDay, startTime, endDay, endTime);
                text.Append(StringTable.BFG());
                text.Append(StringTable.BFg());
                int depositLastIndex;
                int depositIndex;
                for (depositLastIndex = Conversions.ToInteger(Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1)), depositIndex = 0; depositIndex <= depositLastIndex; depositIndex = checked(depositIndex + 1))
                {
                    Dictionary<string, object> lot = (Dictionary<string, object>)NewLateBinding.LateIndexGet(lots, new object[]
                    {
                        depositIndex
                    }, null);
                    // For each lot, an empty BFH value gives BFh with only the lot number.
                    // Otherwise the BFI value chooses the format: BFi when it equals
                    // CachedString950 and BFJ otherwise. LocalText487 separates the lots, with
                    // none after the last.
                    if (lot[StringTable.BFH()].Equals(string.Empty))
                    {
                        text.AppendFormat(StringTable.BFh(), checked(depositIndex + 1));
                    }
                    else if (lot[StringTable.BFI()].Equals(StringTable.CachedString950()))
                    {
                        text.AppendFormat(StringTable.BFi(), checked(depositIndex + 1), lot[StringTable.BFH()]);
                    }
                    else
                    {
                        text.AppendFormat(StringTable.BFJ(), checked(depositIndex + 1), lot[StringTable.BFH()]);
                    }
                    if (Operators.ConditionalCompareObjectLess(depositIndex, Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1), false))
                    {
                        text.Append(StringTable.LocalText487());
                    }
                }
                // The debtor account supplies the account details for this part.
                text.AppendFormat(StringTable.BFj(), BuildAccountText(debtor, isIndividual, debtorAccount));
                text.Append(StringTable.BFK());
                int stepLastIndex;
                int stepIndex;
                for (stepLastIndex = Conversions.ToInteger(Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1)), stepIndex = 0; stepIndex <= stepLastIndex; stepIndex = checked(stepIndex + 1))
                {
                    Dictionary<string, object> lot = (Dictionary<string, object>)NewLateBinding.LateIndexGet(lots, new object[]
                    {
                        stepIndex
                    }, null);
                    // Same three-way pattern as the lot loop above, using BFk for the value and
                    // BFl to choose the format.
                    if (lot[StringTable.BFk()].Equals(string.Empty))
                    {
                        text.AppendFormat(StringTable.BFL(), checked(stepIndex + 1));
                    }
                    else if (lot[StringTable.BFl()].Equals(StringTable.CachedString950()))
                    {
                        text.AppendFormat(StringTable.BFM(), checked(stepIndex + 1), lot[StringTable.BFk()]);
                    }
                    else
                    {
                        text.AppendFormat(StringTable.BFm(), checked(stepIndex + 1), lot[StringTable.BFk()]);
                    }
                    if (Operators.ConditionalCompareObjectLess(stepIndex, Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1), false))
                    {
                        text.Append(StringTable.LocalText487());
                    }
                }
                text.Append(StringTable.BJ());
                // restAccount is used here, together with documentText.
                text.AppendFormat(StringTable.BFN(), documentText, BuildAccountText(debtor, isIndividual, restAccount));
                text.Append(StringTable.BFn());
                int placeLastIndex;
                int placeIndex;
                for (placeLastIndex = Conversions.ToInteger(Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1)), placeIndex = 0; placeIndex <= placeLastIndex; placeIndex = checked(placeIndex + 1))
                {
                    Dictionary<string, object> lot = (Dictionary<string, object>)NewLateBinding.LateIndexGet(lots, new object[]
                    {
                        placeIndex
                    }, null);
                    // For each lot, a non-empty BFO value is used directly. If BFP is empty, the
                    // first BFp item decides: one of four BFQ values gives BFS, and anything else
                    // gives BFs with the manager name. No items also gives the manager name.
                    // Otherwise the BFP value fills BFs.
                    if (!lot[StringTable.BFO()].Equals(string.Empty))
                    {
                        text.AppendFormat(StringTable.BFo(), checked(placeIndex + 1), lot[StringTable.BFO()]);
                    }
                    else if (lot[StringTable.BFP()].Equals(string.Empty))
                    {
                        object items = RuntimeHelpers.GetObjectValue(lot[StringTable.BFp()]);
                        if (items != null && Operators.ConditionalCompareObjectGreater(NewLateBinding.LateGet(items, null, StringTable.wn(), new object[0], null, null, null), 0, false))
                        {
                            Dictionary<string, object> firstItem = (Dictionary<string, object>)NewLateBinding.LateIndexGet(items, new object[]
                            {
                                0
                            }, null);
                            if (firstItem[StringTable.BFQ()].Equals(StringTable.atK()) || firstItem[StringTable.BFQ()].Equals(StringTable.BFq()) || firstItem[StringTable.BFQ()].Equals(StringTable.BFR()) || firstItem[StringTable.BFQ()].Equals(StringTable.BFr()))
                            {
                                text.AppendFormat(StringTable.BFS(), checked(placeIndex + 1));
                            }
                            else
                            {
                                text.AppendFormat(StringTable.BFs(), checked(placeIndex + 1), managerName);
                            }
                        }
                        else
                        {
                            text.AppendFormat(StringTable.BFs(), checked(placeIndex + 1), managerName);
                        }
                    }
                    else
                    {
                        text.AppendFormat(StringTable.BFs(), checked(placeIndex + 1), lot[StringTable.BFP()]);
                    }
                    if (Operators.ConditionalCompareObjectLess(placeIndex, Operators.SubtractObject(NewLateBinding.LateGet(lots, null, StringTable.wn(), new object[0], null, null, null), 1), false))
                    {
                        text.Append(StringTable.LocalText487());
                    }
                }
                text.Append(StringTable.BFT());
            }
            else
            {
                // Without bidding, only fixed texts and the two account texts are appended.
                // documentText is joined into the format string between BFX and BFx rather than
                // passed as a format argument.
                text.Append(StringTable.BFt());
                text.Append(StringTable.BFU());
                text.Append(StringTable.BFu());
                text.Append(StringTable.BFF());
                text.Append(StringTable.BFV());
                text.Append(StringTable.BFv());
                text.AppendFormat(StringTable.BFW(), BuildAccountText(debtor, isIndividual, debtorAccount));
                text.Append(StringTable.BFw());
                text.AppendFormat(StringTable.BFX() + documentText + StringTable.BFx(), BuildAccountText(debtor, isIndividual, restAccount));
            }
            return text.ToString();
        }

        /// <summary>
        /// Starts every part at BFY: account number, bank name, BIK and correspondent account. The
        /// account's B and c values replace the first two. The bank contact's x, B and C values
        /// then replace their defaults only when the paired flag method returns false and the value
        /// is non-empty. Example: an account with no bank row gives the account's B and c plus BFY
        /// twice. The debtor's B value leads the formatted text.
        /// </summary>
        private static string BuildAccountText(DebtorTable.DebtorRow debtor, bool isIndividual, AccountSet.AccountEntry account)
        {
            string accountNumber = StringTable.BFY();
            string bankName = StringTable.BFY();
            string bik = StringTable.BFY();
            string correspondentAccount = StringTable.BFY();
            if (account != null)
            {
                accountNumber = account.B;
                bankName = account.c;
                BankContactCollection banks = AddressRepository.LoadByKey(account.b, null, null);
                if (banks.A.Any<BankContactCollection.ContactRow>())
                {
                    BankContactCollection.ContactRow bank = banks.A[0];
                    if (!bank.Bv() && !string.IsNullOrEmpty(bank.x))
                    {
                        bankName = bank.x;
                    }
                    if (!bank.ac() && !string.IsNullOrEmpty(bank.B))
                    {
                        bik = bank.B;
                    }
                    if (!bank.ae() && !string.IsNullOrEmpty(bank.C))
                    {
                        correspondentAccount = bank.C;
                    }
                }
            }
            return string.Format(StringTable.BFy(), debtor.B, accountNumber, bankName, bik, correspondentAccount);
        }

        /// <summary>
        /// Shows a three-line notice before the editor, whether or not the user then continues, and
        /// sends a ThirdPartyRepayment message. The date sent under BdM is the text of
        /// DateTime.MinValue, not a procedure date. BfB matches none of the entries in
        /// GetDialogTypeByName, so SaveProcedureState receives NoticeKind.A.
        /// </summary>
        public static void ShowCourtRequestDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            // AppendLine adds Environment.NewLine after each of the three texts, so the notice
            // shows them on separate lines.
            StringBuilder notice = new StringBuilder();
            notice.AppendLine(StringTable.BFZ());
            notice.AppendLine(StringTable.BFz());
            notice.AppendLine(StringTable.BfA());
            MessageDisplay.ShowInformation(owner, notice.ToString());
            string courtName = string.Empty;
            BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = courts.A[0].b;
            }
            string title = StringTable.Bfa();
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, CourtActKind.ThirdPartyRepayment, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string dialogName = StringTable.BfB();
                FillPartyFields(manager, procedure);
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(DateTime.MinValue));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Bfb()));
                ShowDocumentWindow(StringTable.Bfb(), null);
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BfC(), ownershipCode);
                }
            }
        }

        /// <summary>
        /// Same flow as ShowCourtRequestDialog without the notice, for CourtActKind.ManagerDamages.
        /// Dialog name Bek maps to NoticeKind.G, the label and title are Bfb, and the tracking
        /// event is BfD.
        /// </summary>
        public static void ShowSentenceDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string courtName = string.Empty;
            BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = courts.A[0].b;
            }
            string title = StringTable.Bfc();
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, CourtActKind.ManagerDamages, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string dialogName = StringTable.Bek();
                FillPartyFields(manager, procedure);
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(DateTime.MinValue));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Bfb()));
                ShowDocumentWindow(StringTable.Bfb(), null);
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BfD(), ownershipCode);
                }
            }
        }

        /// <summary>
        /// Same flow for CourtActKind.ManagerActionsUnlawful. Dialog name BeK maps to NoticeKind.f,
        /// the label and title are Bfb, and the tracking event is BfE.
        /// </summary>
        public static void ShowExclusionDialog(Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner)
        {
            ManagerDataSet managers = DebtorRepository2.B(managerId);
            ManagerProcedureDataSet procedures = ProcedureService.LoadBooking(managerId, procedureId, debtorId);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            if (!CheckProcedureData(managers, procedures, debtors))
            {
                return;
            }
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A[0];
            ManagerDataSet.ManagerRow manager = managers.Managers[0];
            DebtorTable.DebtorRow debtor = debtors.A[0];
            bool isIndividual = DebtorRepository.IsIndividualDebtor(debtor);
            CreateDocument(isIndividual);
            FillPartyIdentifiers(manager);
            FillDebtorAndCreditor(debtor, procedure);
            FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
            string courtName = string.Empty;
            BankContactCollection courts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = courts.A[0].b;
            }
            string title = StringTable.Bfd();
            string messageText = string.Empty;
            ReportBase report = new ReportBase(E.a, procedure, manager, debtor, CourtActKind.ManagerActionsUnlawful, null);
            MessageEditorForm editor = new MessageEditorForm(report, false, title);
            if (editor.ShowDialog(owner) == DialogResult.OK)
            {
                messageText = editor.GetMessageText();
                string dialogName = StringTable.BeK();
                FillPartyFields(manager, procedure);
                SaveProcedureState(procedure, GetDialogTypeByName(dialogName));
                client.ResourceFilter.SetValue(StringTable.BdL(), courtName);
                client.ResourceFilter.SetValue(StringTable.Bdl(), dialogName);
                client.ResourceFilter.SetValue(StringTable.BdI(), messageText);
                client.ResourceFilter.SetValue(StringTable.BdM(), Conversions.ToString(DateTime.MinValue));
                client.ResourceFilter.SetValue(StringTable.Bdh(), FormatHelper.ResolveLabel(StringTable.Bfb()));
                ShowDocumentWindow(StringTable.Bfb(), null);
                string ownershipCode = RecordHelper.GetOwnershipCode(FoundationTextBuilder.FindKindById(procedureId));
                if (!string.IsNullOrEmpty(ownershipCode))
                {
                    ReportUploader.GetInstance().Track(StringTable.Bdd(), StringTable.BfE(), ownershipCode);
                }
            }
        }

        /// <summary>
        /// Appends BJ unless the text already ends with it, and returns null and empty input
        /// unchanged. String.EndsWith(string) compares culture-sensitively. Example: "x" becomes
        /// "x" followed by BJ, while text already ending in BJ is returned as it is.
        /// </summary>
        private static string EnsureEnding(string text)
        {
            string result;
            if (string.IsNullOrEmpty(text))
            {
                result = text;
            }
            else if (text.EndsWith(StringTable.BJ()))
            {
                result = text;
            }
            else
            {
                result = text + StringTable.BJ();
            }
            return result;
        }
    }
}
