/*
 * Defines a validation report (a debtor, a procedure and per-procedure lists of unverified items),
 * shows it in a modal dialog hosting a web view, and builds the payload objects that other code
 * requests for a property context. ValidationReportService.BuildValidationReport fills a
 * ValidationReport from a procedure report. ShowValidationReport opens ValidationReportForm on it.
 * The form offers itself to the web view as its scripting object, so its public SerializeReport,
 * SerializeOptions and LoadReport methods are the page's way to read the data and hand back an
 * edited report as JSON. RequestFactory wraps builder results in generic holder objects, choosing
 * the inner detail type from the context's tenure checks. ObjectMerger turns two such payloads
 * into ExpandoObject trees and deep-merges them.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Dynamic;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;

namespace App.Core
{
    /// <summary>
    /// One entry of ValidationReport.UnverifiedData: a procedure name with the items that passed
    /// and those that did not. The setters store the given lists by reference, so a caller that
    /// keeps a list and changes it later also changes this entry. A null passed in stays null.
    /// </summary>
    public class ProcedureDetails
    {
        private string procedureName;

        private List<string> verifiedItems;

        private List<string> unverifiedItems;

        public string GetProcedureName()
        {
            return procedureName;
        }

        public void SetProcedureName(string value)
        {
            procedureName = value;
        }

        public List<string> GetVerifiedItems()
        {
            return verifiedItems;
        }

        public void SetVerifiedItems(List<string> value)
        {
            verifiedItems = value;
        }

        public List<string> GetUnverifiedItems()
        {
            return unverifiedItems;
        }

        public void SetUnverifiedItems(List<string> value)
        {
            unverifiedItems = value;
        }
    }

    /// <summary>
    /// Travels between the form and the page as JSON under the names given in the JsonProperty
    /// attributes. ShowValidationReport returns the instance the form holds when it closes, which
    /// after LoadReport is a fresh object and not the one passed in.
    /// </summary>
    public class ValidationReport
    {
        private string debtorName;

        private string debtorShortName;

        private string procedureShortName;

        /// <summary>
        /// Filled by ValidationRules.BuildAllIssues in BuildValidationReport, one ProcedureDetails
        /// per procedure that has issues.
        /// </summary>
        private List<ProcedureDetails> unverifiedData;

        private bool rememberChoice;

        /// <summary>
        /// ReportMode.Unset means no action was chosen; ValidationReportForm_FormClosing replaces
        /// it with a default before the dialog returns.
        /// </summary>
        private ReportMode validationReportAction;

        [Newtonsoft.Json.JsonProperty("debtorName")]
        public string DebtorName
        {
            get
            {
                return debtorName;
            }
            set
            {
                debtorName = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("debtorShortName")]
        public string DebtorShortName
        {
            get
            {
                return debtorShortName;
            }
            set
            {
                debtorShortName = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("procedureShortName")]
        public string ProcedureShortName
        {
            get
            {
                return procedureShortName;
            }
            set
            {
                procedureShortName = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("unverifiedData")]
        public List<ProcedureDetails> UnverifiedData
        {
            get
            {
                return unverifiedData;
            }
            set
            {
                unverifiedData = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("rememberСhoice")]
        public bool RememberChoice
        {
            get
            {
                return rememberChoice;
            }
            set
            {
                rememberChoice = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("validationReportAction")]
        public ReportMode ValidationReportAction
        {
            get
            {
                return validationReportAction;
            }
            set
            {
                validationReportAction = value;
            }
        }
    }

    /// <summary>
    /// ComVisible exposes the public members of this class through COM, so the form can be handed
    /// to the web view as its scripting object in ValidationReportForm_Load.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ValidationReportForm : System.Windows.Forms.Form
    {
        private const string IndexPageName = "validationReportInfo.index.html";

        /// <summary>
        /// Set by the public constructor and replaced by LoadReport. BuildTitle and the FormClosing
        /// handler read it through GetReport without a null check, so the form expects a non-null
        /// report at load and at close.
        /// </summary>
        private ValidationReport report;

        /// <summary>
        /// Starts with both flags false; the constructor replaces it only when a non-null options
        /// object is passed.
        /// </summary>
        public ReportOptions Options = new ReportOptions();

        private System.ComponentModel.IContainer components;

        private UCWebView2Container webView;

        /// <summary>
        /// Serializes whatever report is current, so a call made after LoadReport returns the
        /// reloaded data.
        /// </summary>
        public string SerializeReport()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.GetReport());
        }

        public string SerializeOptions()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(Options);
        }

        /// <summary>
        /// Replaces the report with the one decoded from the page's JSON, marks the dialog OK and
        /// closes it. Close runs ValidationReportForm_FormClosing, which then sees the newly loaded
        /// report, so an Unset action in the JSON is defaulted there.
        /// </summary>
        public void LoadReport(string json)
        {
            report = Newtonsoft.Json.JsonConvert.DeserializeObject<ValidationReport>(json);
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        public ValidationReport GetReport()
        {
            return report;
        }

        /// <summary>
        /// Only builds the controls; the public constructor chains to it so every instance goes
        /// through InitializeComponent before the report and options are set.
        /// </summary>
        private ValidationReportForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// A null options argument keeps the default ReportOptions, with both flags false.
        /// </summary>
        public ValidationReportForm(ValidationReport validationReport, ReportOptions options = null)
            : this()
        {
            report = validationReport;
            if (options != null)
            {
                Options = options;
            }
        }

        /// <summary>
        /// Appends the debtor's short name and the procedure's short name to the title set in
        /// InitializeComponent, putting the same LocalText487 separator before each. It runs once,
        /// from the Load handler, so later changes to the report do not update the title.
        /// </summary>
        private string BuildTitle()
        {
            return Text + global::App.Resources.StringTable.LocalText487() + this.GetReport().DebtorShortName + global::App.Resources.StringTable.LocalText487() + this.GetReport().ProcedureShortName;
        }

        /// <summary>
        /// Clamps width and height separately to the working area of the screen the form is on,
        /// without moving the form. For example, an outer size of 680x700 on a working area of
        /// 1366x650 becomes 680x650, since only the height is too large.
        /// </summary>
        private void FitToScreen()
        {
            System.Drawing.Rectangle rectangle = System.Windows.Forms.Screen.FromControl(this).WorkingArea;
            int height = Size.Height;
            int width = Size.Width;
            if (height > rectangle.Height)
            {
                height = rectangle.Height;
            }
            if (width > rectangle.Width)
            {
                width = rectangle.Width;
            }
            Size = new System.Drawing.Size(width, height);
        }

        /// <summary>
        /// The scripting object is assigned before Navigate so that it is already in place when the
        /// page loads. The sizing happens first, so the dialog is no larger than the screen when it
        /// appears.
        /// </summary>
        private void ValidationReportForm_Load(object sender, System.EventArgs e)
        {
            this.FitToScreen();
            Text = this.BuildTitle();
            webView.ObjectForScriptng = this;
            webView.Navigate(global::Bankruptcy.Core.AppPaths.CombineWithBase(global::App.Resources.StringTable.biB()));
        }

        /// <summary>
        /// Runs on every close, both the one started by LoadReport and the user closing the window.
        /// When no action was chosen, it picks Basic if HideCancelReportSaving is set and Custom
        /// otherwise. Setting DialogResult to OK here means that a window closed without LoadReport
        /// still returns the current report from ShowValidationReport, not null.
        /// </summary>
        private void ValidationReportForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (this.GetReport().ValidationReportAction == ReportMode.Unset)
            {
                this.GetReport().ValidationReportAction = Options.HideCancelReportSaving ? ReportMode.Basic : ReportMode.Custom;
            }
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        /// <summary>
        /// Form.Dispose also disposes the child controls, including webView. This method disposes
        /// only the separate components container, and only when it exists.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-style layout: the web view fills a 664x661 client area given at 96 DPI and
        /// scaled by the Dpi mode on other displays. The dialog has a fixed border, no minimize or
        /// maximize box and no taskbar entry, and it opens centred on its parent. The Load and
        /// FormClosing handlers are attached here.
        /// </summary>
        private void InitializeComponent()
        {
            webView = new UCWebView2Container();
            SuspendLayout();
            webView.Dock = System.Windows.Forms.DockStyle.Fill;
            webView.IsAvailableBrowserWarnMessages = false;
            webView.IsAvailableConsoleMessages = true;
            webView.IsAvailableRuntimeErrorMessages = true;
            webView.IsBuiltInErrorPageEnabled = false;
            webView.IsWebBrowserContextMenuAvailable = false;
            webView.Location = new System.Drawing.Point(0, 0);
            webView.Name = global::App.Resources.StringTable.bib();
            webView.ObjectForScriptingName = global::App.Resources.StringTable.Byl();
            webView.Size = new System.Drawing.Size(664, 661);
            webView.TabIndex = 0;
            webView.UserAgent = global::App.Resources.StringTable.ao();
            AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(664, 661);
            Controls.Add(webView);
            Font = new System.Drawing.Font(global::App.Resources.StringTable.bs(), 8.25f);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = global::App.Resources.StringTable.biC();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = global::App.Resources.StringTable.bic();
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(ValidationReportForm_FormClosing);
            Load += new System.EventHandler(ValidationReportForm_Load);
            ResumeLayout(false);
        }

        /// <summary>
        /// Sent to the page through SerializeOptions under the attribute names.
        /// HideCancelReportSaving also chooses the default action in
        /// ValidationReportForm_FormClosing.
        /// </summary>
        public class ReportOptions
        {
            [Newtonsoft.Json.JsonProperty("hideRememberChoice")]
            public bool HideRememberChoice;

            [Newtonsoft.Json.JsonProperty("hideBtnCancelReportSavingProcess")]
            public bool HideCancelReportSaving;
        }
    }

    /// <summary>
    /// Each method builds one payload for a context and returns it as object, wrapping the builder
    /// results in a generic holder. Many methods start from an empty Agreement and add one detail
    /// object to it, chosen by tenure. IsFreehold gives PlanDetails, IsTenanted gives
    /// PlanExtendedDetails, and in some methods IsLeasehold gives ReportBinding. The checks run in
    /// that order and the first match wins. When no check matches, the holder is returned with an
    /// empty Agreement.
    /// </summary>
    public class RequestFactory
    {
        /// <summary>
        /// The date is passed on unchanged and may be null.
        /// </summary>
        public static object CreateCaseRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.ValueHolder<global::Reports2.CaseData>(global::Reports2.ReportFactory.Build(context, date));
        }

        public static object CreatePartyRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Box<global::App.Forms2.Applicant>(global::Reports2.OwnerDocumentBuilder.BuildOwnerDocumentFromRecord(context));
        }

        public static object CreateDocumentListRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Wrapper2<global::App.Forms2.OrderNote[]>(global::Reports2.ScheduleBuilder.BuildSchedule(context, date));
        }

        /// <summary>
        /// Only the Freehold and Tenanted branches exist here, so a Leasehold context gets an empty
        /// Agreement.
        /// </summary>
        public static object CreateFilterRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Status(global::Reports2.DebtReportBuilder.BuildDebtReport(context));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Status(global::Reports2.DebtReportBuilder.BuildDebtReport(context));
                agreement.A(details);
            }
            return wrapper;
        }

        public static object CreateNameRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // The label is computed from IsRestrictedOccupancy before any branch, so it is present
            // even when the Agreement stays empty.
            global::BankCards.Pair2<string, global::App.Forms2.Agreement> wrapper = new global::BankCards.Pair2<string, global::App.Forms2.Agreement>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Scope(global::Reports2.StatementBuilder.BuildStatementFromContext(context, date));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Scope(global::Reports2.StatementBuilder.BuildStatementFromContext(context, date));
                agreement.A(details);
            }
            return wrapper;
        }

        public static object CreateDescriptionRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                // Uses OwnerLink().y unless br() is true, in which case the subtitle is an empty
                // string.
                details.Subtitle((!context.OwnerLink().br()) ? context.OwnerLink().y : string.Empty);
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Subtitle((!context.OwnerLink().br()) ? context.OwnerLink().y : string.Empty);
                agreement.A(details);
            }
            else if (context.IsLeasehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                binding.Subtitle((!context.OwnerLink().br()) ? context.OwnerLink().y : string.Empty);
                agreement.A(binding);
            }
            return wrapper;
        }

        public static object CreateAddressRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                // Same pattern as the subtitle, with bq() deciding between OwnerLink().Y and an
                // empty string.
                details.Title((!context.OwnerLink().bq()) ? context.OwnerLink().Y : string.Empty);
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Title((!context.OwnerLink().bq()) ? context.OwnerLink().Y : string.Empty);
                agreement.A(details);
            }
            else if (context.IsLeasehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                binding.Title((!context.OwnerLink().bq()) ? context.OwnerLink().Y : string.Empty);
                agreement.A(binding);
            }
            return wrapper;
        }

        public static object CreateSearchRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // The label and the declaration are built for every context. Only the Agreement
            // depends on tenure, and the Leasehold branch sets Range but no Manager.
            global::BankCards.Triple<string, global::BankCards.Customer, global::App.Forms2.Agreement> wrapper = new global::BankCards.Triple<string, global::BankCards.Customer, global::App.Forms2.Agreement>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), global::Reports2.DeclarationBuilder.BuildFromContext(context, date), new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Third();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Manager(global::Reports2.ReportBuilder.A(context));
                details.Range(global::Reports2.ReportBuilder3.BuildReport(context));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Third();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Manager(global::Reports2.ReportBuilder.A(context));
                details.Range(global::Reports2.ReportBuilder3.BuildReport(context));
                agreement.A(details);
            }
            else if (context.IsLeasehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Third();
                global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                binding.Range(global::Reports2.ReportBuilder3.BuildReport(context));
                agreement.A(binding);
            }
            return wrapper;
        }

        public static object CreateStatusRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // The first value is OwnerLink().al and the second is the declaration; only a Tenanted
            // context gets details, with IsLocked taken from PortfolioLink().aj.
            global::BankCards.Trio<bool, global::BankCards.Customer, global::App.Forms2.Agreement> wrapper = new global::BankCards.Trio<bool, global::BankCards.Customer, global::App.Forms2.Agreement>(context.OwnerLink().al, global::Reports2.DeclarationBuilder.BuildFromContext(context, date), new global::App.Forms2.Agreement());
            if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Third();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.IsLocked(context.PortfolioLink().aj);
                agreement.A(details);
            }
            return wrapper;
        }

        public static object CreateSummaryRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Slot<global::BankCards.Shipment[]>(global::Reports2.JsonImporter.ImportRecords(context.OwnerLink(), date));
        }

        public static object CreateAttachmentRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Token<global::BankCards.ResponseBody>(global::Reports2.SummaryBuilder.BuildSummary(context, date));
        }

        public static object CreateLookupRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // The date is formatted as is, so a null date is handed to FormatDate.
            return new global::BankCards.Pair<string, global::Reports2.OrderRecord>(global::Reports2.DateFormatter.FormatDate(date), global::Reports2.ContractStatement.BuildStatement(context));
        }

        public static object CreateAmountRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // Unlike the methods that fall back to DateTime.Now, this one needs a date: date.Value
            // throws InvalidOperationException when it is null.
            return new global::BankCards.Triple2<bool, string, global::App.Forms2.ShipmentInfo>(global::AmaCore.AppConfig.k().ShowBookmarks, context.OwnerLink().D, global::Reports2.O.A(context, date.Value));
        }

        public static object CreateScheduleRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // As in CreateAmountRequest, a null date throws InvalidOperationException at
            // date.Value.
            return new global::BankCards.Wrapper<global::App.Forms2.AttachmentBatch>(global::Reports2.SummaryReportBuilder.BuildReportFromConnection(context, date.Value));
        }

        public static object CreateOwnerRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // A null date throws here as well, at date.Value.
            return new global::BankCards.Box2<global::App.Forms2.ScheduleSet>(global::Reports2.ReportBuilder2.BuildReportFromRequest(context, date.Value));
        }

        /// <summary>
        /// Takes no date, so the debtor summary depends on the context alone.
        /// </summary>
        public static object CreateRootRequest(PersonalPropertyContext context)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Identity(global::Reports2.DebtorSummaryBuilder.BuildFromCase(context));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Identity(global::Reports2.DebtorSummaryBuilder.BuildFromCase(context));
                agreement.A(details);
            }
            else if (context.IsLeasehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                binding.Identity(global::Reports2.DebtorSummaryBuilder.BuildFromCase(context));
                agreement.A(binding);
            }
            return wrapper;
        }

        public static object CreateContactRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Cycle(global::Reports2.ScheduleBuilder2.BuildSchedule(context, date));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Cycle(global::Reports2.ScheduleBuilder2.BuildSchedule(context, date));
                agreement.A(details);
            }
            else if (context.IsLeasehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Value();
                global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
                binding.Cycle(global::Reports2.ScheduleBuilder2.BuildSchedule(context, date));
                agreement.A(binding);
            }
            return wrapper;
        }

        public static object CreateTypeRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Pair2<string, global::App.Forms2.Agreement> wrapper = new global::BankCards.Pair2<string, global::App.Forms2.Agreement>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Entries(global::Reports2.DebtorFundsHistory.GetFundsByCase(context, date));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Entries(global::Reports2.DebtorFundsHistory.GetFundsByCase(context, date));
                agreement.A(details);
            }
            return wrapper;
        }

        public static object CreateCodeRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Pair2<string, global::App.Forms2.Agreement> wrapper = new global::BankCards.Pair2<string, global::App.Forms2.Agreement>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Archive(global::Reports2.CashboxHistory.GetCashboxByCase(context, date));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Archive(global::Reports2.CashboxHistory.GetCashboxByCase(context, date));
                agreement.A(details);
            }
            return wrapper;
        }

        public static object CreateRegionRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Couple<string, global::App.Forms2.ClaimBatch>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), global::Reports2.StatementBuilder3.BuildStatementFromRecord(context, date));
        }

        public static object CreateTimelineRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // A null date becomes the local time of the call, so two calls without a date can
            // produce different results.
            System.DateTime value = date ?? System.DateTime.Now;
            return new global::BankCards.Cell3<global::App.Forms2.Address2[]>(global::Reports2.Exporter.GetEntriesFrom(context, value));
        }

        public static object CreateStateRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return new global::BankCards.Slot2<global::App.Forms2.ItemGroups>(global::Reports2.ProtocolBuilder.BuildReport(context, date));
        }

        public static object CreateTerminalRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            System.DateTime value = date ?? System.DateTime.Now;
            return new global::BankCards.Holder<global::BankCards.ReportRoot>(global::Reports2.DebtScheduleBuilder.BuildScheduleFromCase(context, value));
        }

        public static object CreateLabelRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // OwnerLink().u is used unless bj() is true, in which case the payload holds an empty
            // string.
            return new global::BankCards.Ticket<string>((!context.OwnerLink().bj()) ? context.OwnerLink().u : string.Empty);
        }

        public static object CreateMeterRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // Same fallback to DateTime.Now as in CreateTimelineRequest.
            System.DateTime value = date ?? System.DateTime.Now;
            return new global::BankCards.Token2<global::App.Forms2.PlanSection[]>(global::Reports2.EntryService.A(context, value));
        }

        public static object CreateReferenceRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            // Both Targets and Groups are set in each of the two branches; a Leasehold context
            // gets only the label and an empty Agreement.
            global::BankCards.Pair2<string, global::App.Forms2.Agreement> wrapper = new global::BankCards.Pair2<string, global::App.Forms2.Agreement>(global::Reports2.ProcedureHelper.LabelFor(context.IsRestrictedOccupancy()), new global::App.Forms2.Agreement());
            if (context.IsFreehold())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanDetails details = new global::App.Forms2.PlanDetails();
                details.Targets(global::Reports2.RecordExporter.ExportBySource(context, date));
                details.Groups(global::Reports2.DebtorFamilyReader.BuildFamilyMembers(context, date));
                agreement.A(details);
            }
            else if (context.IsTenanted())
            {
                global::App.Forms2.Agreement agreement = wrapper.Second();
                global::App.Forms2.PlanExtendedDetails details = new global::App.Forms2.PlanExtendedDetails();
                details.Targets(global::Reports2.RecordExporter.ExportBySource(context, date));
                details.Groups(global::Reports2.DebtorFamilyReader.BuildFamilyMembers(context, date));
                agreement.A(details);
            }
            return wrapper;
        }

        /// <summary>
        /// Combines two payloads into one ExpandoObject. The Status payload is the base and the
        /// Lookup payload is merged over it, so a name found in both takes the Lookup value, unless
        /// both values are nested objects, which are merged key by key.
        /// </summary>
        public static object CreateMergedRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            return ObjectMerger.Merge(CreateStatusRequest(context, date), CreateLookupRequest(context, date));
        }

        /// <summary>
        /// Always uses ReportBinding, whatever the tenure. A null date becomes DateTime.Now before
        /// the restructuring report is built.
        /// </summary>
        public static object CreateRoleRequest(PersonalPropertyContext context, System.DateTime? date = null)
        {
            global::BankCards.Cell2<global::App.Forms2.Agreement> wrapper = new global::BankCards.Cell2<global::App.Forms2.Agreement>(new global::App.Forms2.Agreement());
            global::App.Forms2.Agreement agreement = wrapper.Value();
            global::App.Forms2.ReportBinding binding = new global::App.Forms2.ReportBinding();
            System.DateTime value = date ?? System.DateTime.Now;
            binding.Settings(global::Reports2.RestructuringReportMapper.CreateRestructuringReport(context, value));
            agreement.A(binding);
            return wrapper;
        }
    }

    internal static class ObjectMerger
    {
        /// <summary>
        /// Converts source to an ExpandoObject, then converts each non-null item and merges it in,
        /// in order, so later items win on conflicts. The visited set is cleared for each item
        /// because it tracks only the path of the conversion in progress. If source already is an
        /// ExpandoObject, that same object is returned and changed in place.
        /// </summary>
        public static object Merge(this object source, params object[] items)
        {
            HashSet<object> visited = new HashSet<object>();
            ExpandoObject result = ToExpando(source, visited);
            object[] array = items;
            foreach (object obj in array)
            {
                if (obj != null)
                {
                    visited.Clear();
                    ExpandoObject other = ToExpando(obj, visited);
                    MergeInto((IDictionary<string, object>)result, (IDictionary<string, object>)other);
                }
            }
            return result;
        }

        /// <summary>
        /// For each source key: a key missing from target is copied, two nested dictionaries are
        /// merged recursively, and any other pair is overwritten by the source value. For example,
        /// target {A:{x:1,y:2}, B:3} merged with source {A:{y:5}, B:{z:1}} gives {A:{x:1,y:5},
        /// B:{z:1}}. Copied values are the source's own objects, not copies.
        /// </summary>
        private static void MergeInto(IDictionary<string, object> target, IDictionary<string, object> source)
        {
            foreach (KeyValuePair<string, object> kv in source)
            {
                if (target.ContainsKey(kv.Key))
                {
                    object existing = target[kv.Key];
                    IDictionary<string, object> targetChild;
                    if ((targetChild = existing as IDictionary<string, object>) != null)
                    {
                        object value = kv.Value;
                        IDictionary<string, object> sourceChild;
                        if ((sourceChild = value as IDictionary<string, object>) != null)
                        {
                            MergeInto(targetChild, sourceChild);
                        }
                        else
                        {
                            target[kv.Key] = kv.Value;
                        }
                    }
                    else
                    {
                        target[kv.Key] = kv.Value;
                    }
                }
                else
                {
                    target[kv.Key] = kv.Value;
                }
            }
        }

        /// <summary>
        /// Recursively turns an object into a tree of ExpandoObjects keyed by property name. Simple
        /// values are kept as they are. An existing ExpandoObject is returned unchanged.
        /// </summary>
        private static ExpandoObject ToExpando(object source, HashSet<object> visited)
        {
            if (source == null)
            {
                return null;
            }
            ExpandoObject expando = source as ExpandoObject;
            if (expando != null)
            {
                return expando;
            }
            // An object already on the current path is a reference cycle, and that branch becomes
            // null instead of recursing forever.
            if (visited.Contains(source))
            {
                return null;
            }
            // Simple types and collections other than string-keyed dictionaries return null, so a
            // property holding an array or list comes out as null in the tree.
            Type type = source.GetType();
            // The first check has to be the simple and enumerable test. A string-keyed dictionary
            // is itself IEnumerable, so it is excluded here and reaches the dictionary branch
            // below.
            if (IsSimpleType(type) || (typeof(global::System.Collections.IEnumerable).IsAssignableFrom(type) && !(source is IDictionary<string, object>)))
            {
                return null;
            }
            // The object is added before its members are visited and removed afterwards, so the
            // set holds only the ancestors of the current node. An object reached twice through
            // separate branches is converted twice, and only a true cycle yields null.
            visited.Add(source);
            ExpandoObject result = new ExpandoObject();
            IDictionary<string, object> resultMap = result;
            IDictionary<string, object> sourceMap = source as IDictionary<string, object>;
            if (sourceMap != null)
            {
                foreach (KeyValuePair<string, object> kv in sourceMap)
                {
                    // Dictionary values are tested by their runtime type; null and simple values
                    // are copied, and anything else is converted recursively.
                    resultMap[kv.Key] = ((kv.Value == null || IsSimpleType(kv.Value.GetType())) ? kv.Value : ToExpando(kv.Value, visited));
                }
                visited.Remove(source);
                return result;
            }
            // TypeDescriptor reports properties, not fields, so public fields of the source do not
            // appear in the result.
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(source);
            foreach (PropertyDescriptor property in properties)
            {
                try
                {
                    object value = property.GetValue(source);
                    // Here the declared property type, not the runtime type of the value, decides
                    // whether the value is copied or converted.
                    if (value == null || IsSimpleType(property.PropertyType))
                    {
                        resultMap[property.Name] = value;
                    }
                    else
                    {
                        resultMap[property.Name] = ToExpando(value, visited);
                    }
                }
                catch
                {
                    resultMap[property.Name] = null;
                }
            }
            visited.Remove(source);
            return result;
        }

        /// <summary>
        /// A null type counts as simple. So do all value types, including enums and DateTime,
        /// strings, and any type whose namespace starts with either of the two StringTable
        /// prefixes, which keeps those types as leaves. A type with no namespace is tested through
        /// the StringTable.ao() fallback.
        /// </summary>
        private static bool IsSimpleType(Type type)
        {
            if (type == null)
            {
                return true;
            }
            if (type.IsValueType || type == typeof(string) || type == typeof(DateTime))
            {
                return true;
            }
            string text = type.Namespace ?? global::App.Resources.StringTable.ao();
            if (text.StartsWith(global::App.Resources.StringTable.biD()) || text.StartsWith(global::App.Resources.StringTable.bid()))
            {
                return true;
            }
            return false;
        }
    }

    public class ValidationReportService
    {
        /// <summary>
        /// Shows the form modally and returns its report when the result is OK, or null otherwise.
        /// The using block disposes the form after GetReport has been read; the returned report is
        /// a plain object and stays usable.
        /// </summary>
        public static ValidationReport ShowValidationReport(ValidationReport report, ValidationReportForm.ReportOptions options = null, IWin32Window owner = null)
        {
            using (ValidationReportForm form = new ValidationReportForm(report, options))
            {
                if (form.ShowDialog(owner) == System.Windows.Forms.DialogResult.OK)
                {
                    return form.GetReport();
                }
                return null;
            }
        }

        /// <summary>
        /// The null-conditional calls leave DebtorName and DebtorShortName null when
        /// procedureReport or its AssetsInfo is null. RememberChoice and ValidationReportAction
        /// keep their default values.
        /// </summary>
        public static ValidationReport BuildValidationReport(global::BankCards.ProcedureReport procedureReport, global::BankCards.ReportSettings settings)
        {
            return new ValidationReport
            {
                DebtorName = procedureReport?.AssetsInfo()?.get_FirstName(),
                DebtorShortName = procedureReport?.AssetsInfo()?.get_LastName(),
                ProcedureShortName = GetProcedureShortName(procedureReport),
                UnverifiedData = ValidationRules.BuildAllIssues(procedureReport, settings)
            };
        }

        /// <summary>
        /// Kind three is tested before kind two and the first match wins; any other report gets
        /// LocalText596.
        /// </summary>
        private static string GetProcedureShortName(global::BankCards.ProcedureReport procedureReport)
        {
            if (ValidationExtensions.IsKindThree(procedureReport))
            {
                return global::App.Resources.StringTable.LocalText594();
            }
            if (ValidationExtensions.IsKindTwo(procedureReport))
            {
                return global::App.Resources.StringTable.CachedString832();
            }
            return global::App.Resources.StringTable.LocalText596();
        }
    }
}
