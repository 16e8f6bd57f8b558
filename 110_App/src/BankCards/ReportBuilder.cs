/*
 * Assembles a ProcedureReport, a report object whose many sections are each filled by a separate
 * builder in Reports2, for one procedure on a given date. There are two ways in: CreateReport
 * works from a procedure row (CreateReportById first loads that row by id), and
 * CreateReportForCase works from a PersonalPropertyContext. Both fill the shared sections first.
 * They then pick one of three variant detail objects (ReportBinding, PlanDetails or
 * PlanExtendedDetails) and pass it to the report's BankAccounts object. The row path times several
 * steps with ProcessTimer through MeasureStep. Both paths wrap any failure in a new Exception. The
 * remaining public methods are one-call wrappers that expose single sections.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BankCards
{
    /// <summary>
    /// Holds no state; every member is static, so calls from different places do not affect each
    /// other through this class.
    /// </summary>
    public class ReportBuilder
    {
        /// <summary>
        /// Runs step between a StartProcess and StopProcess pair for processType and returns what
        /// step returned. If step throws, the exception propagates out before StopProcess is
        /// called.
        /// </summary>
        private static TResult MeasureStep<TResult>(Func<TResult> step, global::OBVEVO.Domain.ProcessTimeHelper.ProcessType processType)
        {
            // The Guid returned by StartProcess is what ties this start to the matching
            // StopProcess call below.
            Guid processId = global::App.Quarters.ProcessTimer.Instance.StartProcess(processType);
            TResult result = step.Invoke();
            global::App.Quarters.ProcessTimer.Instance.StopProcess(processId);
            return result;
        }

        /// <summary>
        /// Returns null for a null row and builds nothing. Otherwise it fills the shared sections,
        /// then adds a variant section chosen by comparing row.D with three StringTable values.
        /// Lines before the try block (the debtor load and the ownership lookups) are not wrapped,
        /// so their exceptions reach the caller unchanged.
        /// </summary>
        public static ProcedureReport CreateReport(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime date)
        {
            if (row == null)
            {
                return null;
            }
            // Loaded once and used in two places: ProtocolBuilder.BuildReport for Reimbursements,
            // and IsLocked in the third branch. Only element 0 of the loaded collection is read.
            global::DataSync.DebtorTable.DebtorRow debtor = global::DataAccess.DebtorRepository.LoadDebtorDefault(row.B).A[0];
            // Computed once so the same value feeds both flagSet and the Comment label further
            // down.
            bool isJointOwnership = global::App.Data4.RecordHelper.IsJointOwnershipInDb(row.a);
            // flagSet is passed on to ReportBuilder2, SummaryReportBuilder and StatementBuilder.
            // The context-based path has no counterpart to this value.
            bool flagSet = global::Reports2.ProcedureHelper.IsFlagSet(isJointOwnership);
            // Kept in a local because it is both stored as ProcedureNumber and used to choose the
            // branch below.
            string procedureKind = row.D;
            try
            {
                // builder and report below refer to the same object; the second name is only an
                // alias used by the branching code.
                ProcedureReport builder = new ProcedureReport();
                builder.ReportCode = global::AmaCore.AppConfig.k().FullVersion;
                builder.CreatedOn = global::Reports2.DateFormatter.FormatDate(new DateTime?(date));
                builder.DebtorInfo = global::Reports2.ContractStatement.BuildStatement(row);
                // Timed under DebtorDataCollection; the untimed equivalent is BuildSummary near
                // the end of the class.
                builder.AssetsInfo = MeasureStep<Customer>(() => global::Reports2.DeclarationBuilder.BuildFromRequest(row, new DateTime?(date)), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.DebtorDataCollection);
                builder.ClaimsInfo = global::Reports2.O.A(row, date);
                builder.ProcedureStatus = global::Reports2.SummaryBuilder.BuildSummary(row.IdentifierValue4, new DateTime?(date));
                builder.Expenses = global::Reports2.JsonImporter.ImportRecords(row, new DateTime?(date));
                // Timed under MeasureDataCollection.
                builder.Creditors = MeasureStep<global::App.Forms2.OrderNote[]>(() => global::Reports2.ScheduleBuilder.BuildSchedule(row, new DateTime?(date)), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.MeasureDataCollection);
                builder.CreditorGroups = global::Reports2.OwnerDocumentBuilder.BuildOwnerDocument(row);
                builder.Reimbursements = global::Reports2.ProtocolBuilder.BuildReport(row, debtor, new DateTime?(date));
                // When IsColumn23Null reports null, TextValue9 is not read and CaseNote becomes an
                // empty string.
                builder.CaseNote = !row.IsColumn23Null() ? row.TextValue9 : string.Empty;
                // Timed under RegistryInfoDataCollection.
                builder.PageSettings = MeasureStep<global::Reports2.CaseData>(() => global::Reports2.ReportFactory.Build(row, new DateTime?(date)), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.RegistryInfoDataCollection);
                builder.Assets = global::Reports2.Exporter.GetEntries(row.IdentifierValue4, date);
                builder.Incomes = global::Reports2.StatementBuilder3.BuildStatement(row, new DateTime?(date));
                builder.Comment = global::Reports2.ProcedureHelper.LabelFor(isJointOwnership);
                // Taken from application config (ShowBookmarks), not from the row, so every report
                // built in one configuration gets the same value.
                builder.IsReviewed = global::AmaCore.AppConfig.k().ShowBookmarks;
                builder.ProcedureNumber = procedureKind;
                // Starts as a fresh Agreement. At most one branch below passes a variant object to
                // its A method; if no branch matches, it is left as constructed.
                builder.BankAccounts = new global::App.Forms2.Agreement();
                // Timed under CurrentClaimsDataCollection.
                builder.Contact = MeasureStep<global::App.Forms2.ScheduleSet>(() => global::Reports2.ReportBuilder2.BuildReport(row, flagSet, date), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.CurrentClaimsDataCollection);
                builder.FormatInfo = global::Reports2.DebtScheduleBuilder.BuildSchedule(row, date);
                builder.Transactions = global::Reports2.EntryService.A(row, date);
                builder.IsPublished = row.al;
                ProcedureReport report = builder;
                // The == operator on strings is an ordinal, case-sensitive comparison. If
                // procedureKind matches none of the three values, Address is never assigned and
                // the report is returned with only the shared sections.
                if (procedureKind == global::App.Resources.StringTable.CachedString955())
                {
                    // All three branches set Address through the same call, timed under
                    // CreditorClaimsDataCollection.
                    report.Address = MeasureStep<global::App.Forms2.AttachmentBatch>(() => global::Reports2.SummaryReportBuilder.BuildSummaryReport(row, flagSet, date), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    // ReportBinding is the smallest of the three variants: identity, settings,
                    // cycle, range, title and subtitle.
                    global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                    binding.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromRequest(row);
                    binding.Settings = global::Reports2.RestructuringReportMapper.CreateRestructuringReport(row, date);
                    binding.Cycle = global::Reports2.ReportBuilder3.BuildReport(row);
                    binding.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(row, new DateTime?(date));
                    // When the column is null, Title and Subtitle fall back to StringTable.ao();
                    // the context-based path uses string.Empty in the same situation.
                    binding.Title = !row.IsColumn30Null() ? row.TextValue13 : global::App.Resources.StringTable.ao();
                    binding.Subtitle = !row.IsColumn31Null() ? row.TextValue14 : global::App.Resources.StringTable.ao();
                    // agreement is the same instance as report.BankAccounts, so this call acts on
                    // the object the report already holds.
                    agreement.A(binding);
                }
                else if (procedureKind == global::App.Resources.StringTable.CachedString956())
                {
                    report.Address = MeasureStep<global::App.Forms2.AttachmentBatch>(() => global::Reports2.SummaryReportBuilder.BuildSummaryReport(row, flagSet, date), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    // PlanDetails adds groups, family members, funds and cashbox history, a
                    // default Scope, and owner, status, manager and approval data.
                    global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                    details.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromRequest(row);
                    details.Groups = global::Reports2.RecordExporter.ExportByGuid(row.IdentifierValue4, new DateTime?(date));
                    details.Targets = global::Reports2.DebtorFamilyReader.BuildFamilyMembers(row, new DateTime?(date));
                    details.Entries = global::Reports2.DebtorFundsHistory.GetFundsByDebtor(row.IdentifierValue4, new DateTime?(date));
                    details.Archive = global::Reports2.CashboxHistory.GetCashboxByDebtor(row.IdentifierValue4, new DateTime?(date));
                    // CreateDefaultSection returns a new PaymentSet on each call, so no two
                    // reports share a Scope instance.
                    details.Scope = CreateDefaultSection();
                    details.Title = !row.IsColumn30Null() ? row.TextValue13 : global::App.Resources.StringTable.ao();
                    details.Subtitle = !row.IsColumn31Null() ? row.TextValue14 : global::App.Resources.StringTable.ao();
                    details.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(row, new DateTime?(date));
                    details.Owner = global::Reports2.DebtReportBuilder.BuildDebtReport(row);
                    // This is the Reports2.ReportBuilder type, a different class from this
                    // BankCards.ReportBuilder; the global:: qualifier makes that explicit.
                    details.Status = global::Reports2.ReportBuilder.A(row);
                    details.Manager = global::Reports2.StatementBuilder.BuildStatement(row, flagSet, new DateTime?(date));
                    details.Cycle = global::Reports2.ReportBuilder3.BuildReport(row);
                    details.Approval = global::Reports2.ItemReportBuilder.BuildItems(row);
                    agreement.A(details);
                }
                else if (procedureKind == global::App.Resources.StringTable.atv())
                {
                    report.Address = MeasureStep<global::App.Forms2.AttachmentBatch>(() => global::Reports2.SummaryReportBuilder.BuildSummaryReport(row, flagSet, date), global::OBVEVO.Domain.ProcessTimeHelper.ProcessType.CreditorClaimsDataCollection);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    // PlanExtendedDetails gets the same fields as PlanDetails in the previous
                    // branch, plus IsLocked.
                    global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                    details.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromRequest(row);
                    details.Groups = global::Reports2.RecordExporter.ExportByGuid(row.IdentifierValue4, new DateTime?(date));
                    details.Targets = global::Reports2.DebtorFamilyReader.BuildFamilyMembers(row, new DateTime?(date));
                    details.Entries = global::Reports2.DebtorFundsHistory.GetFundsByDebtor(row.IdentifierValue4, new DateTime?(date));
                    details.Archive = global::Reports2.CashboxHistory.GetCashboxByDebtor(row.IdentifierValue4, new DateTime?(date));
                    details.Scope = CreateDefaultSection();
                    details.Title = !row.IsColumn30Null() ? row.TextValue13 : global::App.Resources.StringTable.ao();
                    details.Subtitle = !row.IsColumn31Null() ? row.TextValue14 : global::App.Resources.StringTable.ao();
                    details.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(row, new DateTime?(date));
                    details.Owner = global::Reports2.DebtReportBuilder.BuildDebtReport(row);
                    details.Status = global::Reports2.ReportBuilder.A(row);
                    details.Manager = global::Reports2.StatementBuilder.BuildStatement(row, flagSet, new DateTime?(date));
                    details.Cycle = global::Reports2.ReportBuilder3.BuildReport(row);
                    // Besides the Reimbursements section, this is the only place the debtor loaded
                    // before the try block is used.
                    details.IsLocked = debtor.aj;
                    details.Approval = global::Reports2.ItemReportBuilder.BuildItems(row);
                    agreement.A(details);
                }
                // Returned even when no branch matched, in which case Address is unset.
                return report;
            }
            catch (Exception ex)
            {
                // Any exception from the try block is rethrown as a plain Exception with a
                // StringTable message; the original is kept as InnerException, which callers must
                // inspect to see the real cause.
                throw new Exception(global::App.Resources.StringTable.bGu(), ex);
            }
        }

        /// <summary>
        /// Mirrors CreateReport but takes everything from a PersonalPropertyContext. There is no
        /// null check and no timing, and no separate debtor lookup: IsLocked comes from
        /// context.PortfolioLink instead.
        /// </summary>
        public static ProcedureReport CreateReportForCase(global::App.Core.PersonalPropertyContext context, DateTime date)
        {
            // A null context is not checked. It fails inside this try (at the latest on
            // context.OwnerLink) and so surfaces as the wrapped exception, not as a null return.
            try
            {
                ProcedureReport builder = new ProcedureReport();
                builder.ReportCode = global::AmaCore.AppConfig.k().FullVersion;
                builder.CreatedOn = global::Reports2.DateFormatter.FormatDate(new DateTime?(date));
                builder.DebtorInfo = global::Reports2.ContractStatement.BuildStatement(context);
                builder.AssetsInfo = global::Reports2.DeclarationBuilder.BuildFromContext(context, new DateTime?(date));
                builder.ClaimsInfo = global::Reports2.O.A(context, date);
                builder.ProcedureStatus = global::Reports2.SummaryBuilder.BuildSummary(context, new DateTime?(date));
                // Expenses is built from the OwnerLink row, not from the context itself.
                builder.Expenses = global::Reports2.JsonImporter.ImportRecords(context.OwnerLink, new DateTime?(date));
                builder.Creditors = global::Reports2.ScheduleBuilder.BuildSchedule(context, new DateTime?(date));
                builder.CreditorGroups = global::Reports2.OwnerDocumentBuilder.BuildOwnerDocumentFromRecord(context);
                builder.Reimbursements = global::Reports2.ProtocolBuilder.BuildReport(context, new DateTime?(date));
                // Same null guard as the row path, written with the condition inverted: empty
                // string when column 23 is null.
                builder.CaseNote = context.OwnerLink.IsColumn23Null() ? string.Empty : context.OwnerLink.TextValue9;
                builder.PageSettings = global::Reports2.ReportFactory.Build(context, new DateTime?(date));
                builder.Assets = global::Reports2.Exporter.GetEntriesFrom(context, date);
                builder.Incomes = global::Reports2.StatementBuilder3.BuildStatementFromRecord(context, new DateTime?(date));
                // Here the label depends on context.IsRestrictedOccupancy, not on the
                // joint-ownership database lookup used by CreateReport.
                builder.Comment = global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy);
                builder.IsReviewed = global::AmaCore.AppConfig.k().ShowBookmarks;
                builder.ProcedureNumber = context.OwnerLink.D;
                builder.BankAccounts = new global::App.Forms2.Agreement();
                // No flag argument is passed here, unlike ReportBuilder2.BuildReport in the row
                // path.
                builder.Contact = global::Reports2.ReportBuilder2.BuildReportFromRequest(context, date);
                builder.FormatInfo = global::Reports2.DebtScheduleBuilder.BuildScheduleFromCase(context, date);
                builder.Transactions = global::Reports2.EntryService.A(context, date);
                builder.IsPublished = context.OwnerLink.al;
                ProcedureReport report = builder;
                // The three flags are tested in this order. If more than one is true, only the
                // first matching branch runs.
                if (context.IsLeasehold)
                {
                    // All three branches set Address with the same untimed call.
                    report.Address = global::Reports2.SummaryReportBuilder.BuildReportFromConnection(context, date);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                    binding.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromCase(context);
                    binding.Settings = global::Reports2.RestructuringReportMapper.CreateRestructuringReport(context, date);
                    binding.Cycle = global::Reports2.ReportBuilder3.BuildReport(context);
                    binding.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(context, new DateTime?(date));
                    // Null columns give string.Empty here, where the row path uses
                    // StringTable.ao().
                    binding.Title = context.OwnerLink.IsColumn30Null() ? string.Empty : context.OwnerLink.TextValue13;
                    binding.Subtitle = context.OwnerLink.IsColumn31Null() ? string.Empty : context.OwnerLink.TextValue14;
                    agreement.A(binding);
                }
                else if (context.IsFreehold)
                {
                    report.Address = global::Reports2.SummaryReportBuilder.BuildReportFromConnection(context, date);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    // Unlike the matching row-path branch, Approval is not assigned on this
                    // PlanDetails.
                    global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                    details.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromCase(context);
                    details.Groups = global::Reports2.RecordExporter.ExportBySource(context, new DateTime?(date));
                    details.Targets = global::Reports2.DebtorFamilyReader.BuildFamilyMembers(context, new DateTime?(date));
                    details.Entries = global::Reports2.DebtorFundsHistory.GetFundsByCase(context, new DateTime?(date));
                    details.Archive = global::Reports2.CashboxHistory.GetCashboxByCase(context, new DateTime?(date));
                    details.Scope = CreateDefaultSection();
                    details.Title = context.OwnerLink.IsColumn30Null() ? string.Empty : context.OwnerLink.TextValue13;
                    details.Subtitle = context.OwnerLink.IsColumn31Null() ? string.Empty : context.OwnerLink.TextValue14;
                    details.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(context, new DateTime?(date));
                    details.Owner = global::Reports2.DebtReportBuilder.BuildDebtReport(context);
                    details.Status = global::Reports2.ReportBuilder.A(context);
                    // BuildStatementFromContext takes no flag; the row path passes flagSet.
                    details.Manager = global::Reports2.StatementBuilder.BuildStatementFromContext(context, new DateTime?(date));
                    details.Cycle = global::Reports2.ReportBuilder3.BuildReport(context);
                    agreement.A(details);
                }
                else if (context.IsTenanted)
                {
                    report.Address = global::Reports2.SummaryReportBuilder.BuildReportFromConnection(context, date);
                    global::App.Forms2.Agreement agreement = report.BankAccounts;
                    global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                    details.Identity = global::Reports2.DebtorSummaryBuilder.BuildFromCase(context);
                    details.Groups = global::Reports2.RecordExporter.ExportBySource(context, new DateTime?(date));
                    details.Targets = global::Reports2.DebtorFamilyReader.BuildFamilyMembers(context, new DateTime?(date));
                    details.Entries = global::Reports2.DebtorFundsHistory.GetFundsByCase(context, new DateTime?(date));
                    details.Archive = global::Reports2.CashboxHistory.GetCashboxByCase(context, new DateTime?(date));
                    // A fresh default section, as in the other PlanDetails and PlanExtendedDetails
                    // branches.
                    details.Scope = CreateDefaultSection();
                    details.Title = context.OwnerLink.IsColumn30Null() ? string.Empty : context.OwnerLink.TextValue13;
                    details.Subtitle = context.OwnerLink.IsColumn31Null() ? string.Empty : context.OwnerLink.TextValue14;
                    details.Range = global::Reports2.ScheduleBuilder2.BuildSchedule(context, new DateTime?(date));
                    details.Owner = global::Reports2.DebtReportBuilder.BuildDebtReport(context);
                    details.Status = global::Reports2.ReportBuilder.A(context);
                    details.Manager = global::Reports2.StatementBuilder.BuildStatementFromContext(context, new DateTime?(date));
                    details.Cycle = global::Reports2.ReportBuilder3.BuildReport(context);
                    // The lock value is read from context.PortfolioLink, where the row path reads
                    // it from the loaded debtor.
                    details.IsLocked = context.PortfolioLink.aj;
                    agreement.A(details);
                }
                return report;
            }
            catch (Exception ex)
            {
                // Same wrapping as in CreateReport, with the same message; the cause is in
                // InnerException.
                throw new Exception(global::App.Resources.StringTable.bGu(), ex);
            }
        }

        /// <summary>
        /// Loads the procedure data set for id. It returns null when dataSet.A.au is 0; otherwise
        /// it builds from row A[0] only, so any further rows are ignored.
        /// </summary>
        public static ProcedureReport CreateReportById(Guid id, DateTime date)
        {
            global::CreditorRegistry.ManagerProcedureDataSet dataSet = global::DataSync.ProcedureService.LoadByIdentifier(id);
            if (dataSet.A.au == 0)
            {
                return null;
            }
            // CreateReport's own null-row check is not reached here, since a row was just taken
            // from the set.
            return CreateReport(dataSet.A[0], date);
        }

        /// <summary>
        /// Same builder as the AssetsInfo section, but untimed. date defaults to null, whereas
        /// CreateReport always passes a value.
        /// </summary>
        public static Customer BuildSummary(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return global::Reports2.DeclarationBuilder.BuildFromRequest(row, date);
        }

        /// <summary>
        /// Builds the placeholder section used as Scope in the PlanDetails and PlanExtendedDetails
        /// branches. It passes an empty CustomerInfo array and StringTable.bGV() to the section's A
        /// overloads, chosen by argument type.
        /// </summary>
        public static global::App.Forms2.PaymentSet CreateDefaultSection()
        {
            global::App.Forms2.PaymentSet section = new global::App.Forms2.PaymentSet();
            section.A(new global::App.Forms2.CustomerInfo[0]);
            section.A(global::App.Resources.StringTable.bGV());
            return section;
        }

        /// <summary>
        /// Exposes the DebtorInfo section on its own.
        /// </summary>
        public static global::Reports2.OrderRecord BuildHeader(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            return global::Reports2.ContractStatement.BuildStatement(row);
        }

        /// <summary>
        /// Exposes the RestructuringReportMapper call that the ReportBinding branch uses for
        /// Settings.
        /// </summary>
        public static global::App.Forms2.RestructuringSettings BuildPeriodData(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime date)
        {
            return global::Reports2.RestructuringReportMapper.CreateRestructuringReport(row, date);
        }

        /// <summary>
        /// Same call as the Creditors section, without timing and with an optional date.
        /// </summary>
        public static global::App.Forms2.OrderNote[] BuildMeasures(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return global::Reports2.ScheduleBuilder.BuildSchedule(row, date);
        }

        /// <summary>
        /// Takes a Guid where CreateReport passes row.IdentifierValue4 to the same builder for
        /// ProcedureStatus.
        /// </summary>
        public static ResponseBody BuildSnapshot(Guid id, DateTime? date = null)
        {
            return global::Reports2.SummaryBuilder.BuildSummary(id, date);
        }

        /// <summary>
        /// Same call as the Expenses section, with an optional date.
        /// </summary>
        public static Shipment[] BuildRecords(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return global::Reports2.JsonImporter.ImportRecords(row, date);
        }

        /// <summary>
        /// Builds a CaseHolder from the page-settings builder plus the joint-ownership label, with
        /// no report date.
        /// </summary>
        public static global::Reports2.CaseHolder BuildStatus(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            bool isJointOwnership = global::App.Data4.RecordHelper.IsJointOwnershipInDb(row.a);
            global::Reports2.ProcedureHelper.IsFlagSet(isJointOwnership);
            global::Reports2.CaseHolder holder = new global::Reports2.CaseHolder();
            // default(DateTime?) is null, so ReportFactory.Build gets no date here, unlike the
            // PageSettings section in CreateReport.
            holder.Data = global::Reports2.ReportFactory.Build(row, default(DateTime?));
            // Same label text that CreateReport stores as Comment for this row.
            holder.note = global::Reports2.ProcedureHelper.LabelFor(isJointOwnership);
            return holder;
        }

        /// <summary>
        /// Same builder the variant sections use for Range.
        /// </summary>
        public static global::App.Forms2.ReceiptGroup BuildIndicators(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return global::Reports2.ScheduleBuilder2.BuildSchedule(row, date);
        }

        /// <summary>
        /// Works from an id, not a row.
        /// </summary>
        public static CardInfo[] BuildItemsById(Guid id, DateTime? date = null)
        {
            return global::Reports2.DeclarationBuilder.BuildEnforcementEntries(id, date);
        }

        /// <summary>
        /// Returns DeclarationBuilder.BuildPropertyItems output for the row; date is optional.
        /// </summary>
        public static global::App.Forms2.Y[] BuildEntries(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return global::Reports2.DeclarationBuilder.BuildPropertyItems(row, date);
        }

        /// <summary>
        /// Same call as the ClaimsInfo section, with a required date.
        /// </summary>
        public static global::App.Forms2.ShipmentInfo BuildTotals(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime date)
        {
            return global::Reports2.O.A(row, date);
        }

        /// <summary>
        /// Same call as the CreditorGroups section.
        /// </summary>
        public static global::App.Forms2.Applicant BuildTaxInfo(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            return global::Reports2.OwnerDocumentBuilder.BuildOwnerDocument(row);
        }

        /// <summary>
        /// Same call as the Transactions section, returning its array as is.
        /// </summary>
        public static global::App.Forms2.PlanSection[] BuildLines(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow row, DateTime date)
        {
            return global::Reports2.EntryService.A(row, date);
        }

        /// <summary>
        /// Id-based variant; ToList copies the returned array into a new List, the only use of
        /// System.Linq in this class.
        /// </summary>
        public static List<global::App.Forms2.PlanSection> BuildLinesById(Guid id, DateTime date)
        {
            return global::Reports2.EntryService.A(id, date).ToList();
        }

        /// <summary>
        /// Maps a standalone debtor info model without going through a procedure row.
        /// </summary>
        public static global::App.Forms2.GenericRecord BuildFaInfo(global::OBVEVO.Domain.FA.InfoAboutFADebtorPhysicalModel info)
        {
            return global::Reports2.DebtorSummaryBuilder.MapBankruptcyInfo(info);
        }

        /// <summary>
        /// Builds restructuring settings from plan content instead of from a procedure row and
        /// date.
        /// </summary>
        public static global::App.Forms2.RestructuringSettings BuildRestructuringPlan(global::OBVEVO.Domain.ManagerReportPreview.RestructuringPlan.RestructuringPlanContent content)
        {
            return global::Reports2.RestructuringReportMapper.CreateRestructuringReport(content);
        }

        /// <summary>
        /// Gives the same label text that the report's Comment field gets for a given flag value.
        /// </summary>
        public static string FormatFlag(bool value)
        {
            return global::Reports2.ProcedureHelper.LabelFor(value);
        }
    }
}
