/*
 * Declares the contracts, constants and interop types that the rest of the program codes against;
 * none of it has an implementation or holds state. Most of it is interfaces over records,
 * documents, reports, archives, batches, dialogs, scans, payments and worksheets, whose methods
 * pass strings, Guids, forms and database transactions rather than shared objects. ClaimQueries2
 * holds SQL text that callers paste into queries over tables aliased CC and CR. Reporting2
 * declares embedded COM types for Word automation, where IWordApplication exposes an
 * IDocumentCollection whose Item and Open return RoleDataSet objects. The enums are fixed integer
 * codes, some of them flag sets and some with no zero member.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using OBVEVO.Domain.DocumentScans;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.MassPayment;

namespace App.Contracts {
    /// <summary>
    /// Exposes a record through 24 pairs of GetX and GetXValue methods, Code through Rate, so a
    /// caller reads each field's two strings separately. Every member takes no argument and returns
    /// string, so a field can only be reported as absent through the string itself, such as null or
    /// empty.
    /// </summary>
    public interface IRecordFields
    {
        string GetCode();
        string GetCodeValue();
        string GetName();
        string GetNameValue();
        string GetTitle();
        string GetTitleValue();
        string GetNumber();
        string GetNumberValue();
        string GetDate();
        string GetDateValue();
        string GetStatus();
        string GetStatusValue();
        string GetOwner();
        string GetOwnerValue();
        string GetReference();
        string GetReferenceValue();
        string GetCategory();
        string GetCategoryValue();
        string GetComment();
        string GetCommentValue();
        string GetAddress();
        string GetAddressValue();
        string GetRegion();
        string GetRegionValue();
        string GetAmount();
        string GetAmountValue();
        string GetReason();
        string GetReasonValue();
        string GetNotes();
        string GetNotesValue();
        string GetSource();
        string GetSourceValue();
        string GetTarget();
        string GetTargetValue();
        string GetLabel();
        string GetLabelValue();
        string GetGroup();
        string GetGroupValue();
        string GetPriority();
        string GetPriorityValue();
        string GetKind();
        string GetKindValue();
        string GetLevel();
        string GetLevelValue();
        string GetPeriod();
        string GetPeriodValue();
        string GetRate();
        string GetRateValue();
        /// <summary>
        /// GetSum is the only member here without a matching Value method, so code that walks the
        /// pairs generically must handle Sum on its own.
        /// </summary>
        string GetSum();
    }

    public interface IHeaderAccess
    {
        string GetHeader();
        string GetHeaderValue();
        /// <summary>
        /// IDocumentEditor declares the same GetHeader() and SetFooter(string) signatures, so a
        /// class implementing both interfaces meets both with one public method unless it
        /// implements one of them explicitly.
        /// </summary>
        void SetFooter(string footer);
        void StartJobs();
    }

    /// <summary>
    /// Offers three ways to report a message: with a detail string, plainly, or quietly. How each
    /// one is shown is left to the implementation.
    /// </summary>
    public interface INotifier
    {
        void NotifyWithDetail(string message, string detail);
        void Notify(string message);
        void NotifyQuietly(string message);
    }

    public interface IMessageChannel
    {
        void Flush();
        /// <summary>
        /// With no extra arguments the params array arrives empty, not null; an explicit null
        /// argument arrives as a null array.
        /// </summary>
        void Send(string message, params object[] paramsList);
        string GetInbox();
        string GetInboxValue();
        string GetOutbox();
        string GetOutboxValue();
    }

    public interface IPrompt
    {
        void Show();
        string GetPromptText();
    }

    /// <summary>
    /// Of the Format methods only FormatValue returns a result; the rest act through side effects,
    /// with GetPattern and GetSeparator reading the current settings.
    /// </summary>
    public interface IFormatter
    {
        string GetPattern();
        void Apply();
        void FormatWith(string first, string second);
        void FormatAlt(string first, string second);
        void FormatPair(string first, string second);
        string GetSeparator();
        void FormatText(string text);
        string FormatValue(string value);
        void FormatSuffix(string suffix);
        void FormatSuffixPair(string first, string second);
        void FormatIndex(int index);
    }

    /// <summary>
    /// Edits a document held as string parts: body, title, subtitle, header, footer and named
    /// sections, with reads by start and end index. SetBody, AppendBody, InsertBody and ClearBody
    /// all change the body, and IsDirty and Save sit beside them.
    /// </summary>
    public interface IDocumentEditor
    {
        string GetBody();
        /// <summary>
        /// Both bounds are plain ints, and nothing in the contract keeps end at or above start.
        /// </summary>
        string GetRange(int start, int end);
        string GetSection(string name);
        void SetBody(string body);
        string GetRangeText(int start, int end);
        void AppendBody(string text);
        string GetTitle();
        void SetTitle(string title);
        void ClearBody();
        string GetFooter();
        void SetFooter(string footer);
        /// <summary>
        /// IsLocked, Lock and Unlock form a state toggle that the contract does not tie to the
        /// setters, so whether edits are refused while locked is up to the implementation.
        /// </summary>
        bool IsLocked();
        void Lock();
        string GetSectionText(string name);
        string GetHeader();
        void SetHeader(string header);
        void InsertBody(string text);
        void SetAlignment(string alignment);
        void SetStyle(string style);
        void SetFont(string font);
        string GetSubtitle();
        string GetAlignment();
        string GetStyle();
        bool IsVisible();
        void Unlock();
        void Refresh();
        void GetStamp();
        void Save();
        void GetVersion();
        bool IsDirty();
        void SetStamp(string stamp);
    }

    /// <summary>
    /// Follows one review through StartReview, CompleteReview and Reopen. SetReviewer and
    /// AssignReviewer both take a reviewer name, and only IsReviewed and IsApproved return bool.
    /// </summary>
    public interface IDocumentReviewer
    {
        string GetReviewer();
        void ClearReviewer();
        void StartReview();
        void SetReviewer(string reviewer);
        bool IsReviewed();
        string GetReviewDate();
        void CompleteReview();
        void AssignReviewer(string reviewer);
        /// <summary>
        /// IAccountRecord declares the same parameterless void Reopen, so one public method serves
        /// both interfaces on a class that implements both.
        /// </summary>
        void Reopen();
        string GetReviewNote();
        string GetReviewStatus();
        string GetReviewId();
        bool IsApproved();
    }

    /// <summary>
    /// Balance, dates and currency all cross this contract as strings, so any conversion to numbers
    /// or dates happens in the implementation or its callers.
    /// </summary>
    public interface IAccountRecord
    {
        string GetAccountId();
        string GetAccountName();
        string GetBalance();
        string GetBalanceText();
        string GetOpenDate();
        string FindAccount(string account);
        string GetCloseDate();
        string GetCurrency();
        bool IsAccountKnown(string account);
        bool IsAccountActive();
        void Close();
        void SetBalance(string balance);
        void ReloadAccount();
        string GetAccountNote();
        bool HasBalance(string account);
        string GetAccountBy(string key);
        bool IsAccountOpen(string account);
        string GetAccountOwner();
        void Reopen();
        void SetCurrency(string currency);
        bool IsClosed();
        string GetAccountFor(string key);
        void Audit();
        string GetAuditTrail();
        string GetAuditDate();
        bool IsAudited();
        bool IsFrozen();
        string GetFrozenReason();
    }

    /// <summary>
    /// Archive, AddToArchive, Extract and RemoveFromArchive change contents by path or entry name;
    /// Seal, Unseal and IsSealed guard the archive, and Verify and Compress act on it as a whole.
    /// </summary>
    public interface IArchive
    {
        void Archive(string path);
        string GetArchiveName();
        string GetArchivePath();
        string GetArchiveDate();
        string GetArchiveOwner();
        string GetArchiveSize();
        void Extract(string path);
        void AddToArchive(string path);
        string FindInArchive(string name);
        /// <summary>
        /// The default of -1 is compiled into every call site that omits level, so changing it here
        /// reaches callers only when they are rebuilt.
        /// </summary>
        void ArchiveWithLevel(string path, int level = -1);
        string GetArchiveEntry(string name);
        string IsInArchive(string name);
        /// <summary>
        /// ArchiveFull and ArchiveBasic take the same file name, source, target and first three
        /// flags in the same order; ArchiveFull adds a fourth flag. Named arguments keep the
        /// positional bools from being swapped.
        /// </summary>
        void ArchiveFull(string fileName, string source, string target, bool flag1, bool flag2, bool flag3, bool flag4);
        void ArchiveBasic(string fileName, string source, string target, bool flag1, bool flag2, bool flag3);
        bool IsArchived(string path);
        string GetArchiveState();
        void RemoveFromArchive(string name);
        bool IsExtracted(string path);
        string GetArchiveNote();
        string GetArchiveEntryNote(string name);
        string GetArchiveFile(string name);
        string GetArchiveDigest();
        string FindArchiveFile(string name);
        void Seal();
        void Unseal();
        bool IsSealed();
        void Verify(string path);
        void Compress();
    }

    /// <summary>
    /// Builds, exports, schedules, publishes and sends reports by name, with owner, label, audit
    /// and note accessors. FindReport and IsReportReady return bool, while BuildReport,
    /// PublishReport and SendReport return strings.
    /// </summary>
    public interface IReportBuilder
    {
        string BuildReport(string name);
        string GetReportTitle();
        /// <summary>
        /// target defaults to an empty string, not null, so an implementation sees "" when a caller
        /// omits it.
        /// </summary>
        bool ExportReport(string name, string target = "");
        bool FindReport(string name);
        /// <summary>
        /// ScheduleReport and ConfigureReport both end with a title and a folder; ScheduleReport
        /// also takes a file name, a filter and a details flag ahead of them.
        /// </summary>
        void ScheduleReport(string fileName, string filter, bool withDetails, string title, string folder);
        string GetReportSection(string name);
        void RemoveReport(string name);
        string GetReportFooter(string name);
        bool IsReportReady(string name);
        string GetReportName();
        void ConfigureReport(bool first, bool second, string title, string folder);
        bool IsReportLocked();
        string GetReportOwner();
        string GetReportLabel(string name);
        void SetReportLabel(string label);
        string GetReportDate();
        bool IsReportPublished();
        string GetReportStatus(string name);
        void RenameReport(string oldName, string newName);
        string GetReportNote();
        string GetReportVersion();
        void AddReportNote(string note);
        string GetReportAudit(string name);
        string GetReportAuditDate();
        bool IsReportAudited(string name);
        void ResetReport();
        void SetReportOwner(string owner);
        bool IsReportOwned(string owner);
        string GetReportState();
        string GetReportRef(string name);
        string PublishReport();
        string GetReportRecipient();
        string GetReportChannel();
        string SendReport(string recipient);
    }

    /// <summary>
    /// Reads, sets and clears named application state, with every value passed as a string.
    /// </summary>
    public interface IApplicationState
    {
        string GetStateName();
        string FindState(string name);
        string SetState(string state);
        string GetStateValue(string name);
        void ClearState();
        string GetStateDetail();
        string IsStateValid(string name);
        string GetStateKey();
    }

    /// <summary>
    /// Handles a request string in two variants, each returning a string, with Cancel and Complete
    /// to end processing.
    /// </summary>
    public interface IRequestHandler
    {
        string HandleRequest(string request);
        string HandleRequestAlt(string request);
        string SetRequestFlag(bool flag);
        void Cancel();
        void Complete();
    }

    /// <summary>
    /// Loads and unloads documents by path and adds sections, appendices, headers and footers; only
    /// LoadDocument returns a result.
    /// </summary>
    public interface IDocumentLoader
    {
        string GetLoaderName();
        string LoadDocument(string path);
        void UnloadDocument(string path);
        void ResetLoader();
        void LoadSection(string name);
        void LoadAppendix(string name);
        void LoadFooter(string footer);
        void LoadHeader(string header);
    }

    /// <summary>
    /// Controls one view's data, visibility and enabled state and answers per-name queries about
    /// views. SetViewData takes object, so only the implementation fixes which data type it
    /// expects.
    /// </summary>
    public interface IViewHost
    {
        string GetViewName();

        void SetViewData(object data);

        string GetViewTitle();

        void SetViewVisible(bool visible);

        string FindView(string name);

        void SetViewEnabled(bool enabled);

        void ShowView();

        string GetViewPath(string name);

        void HideView();

        string GetViewLabel(string name);

        void CloseView();

        string GetViewNote(string name);

        string GetViewOwner(string name);

        bool IsViewOpen(string name);

        bool IsViewLocked(string name);

        bool IsViewReady(string name);
    }

    /// <summary>
    /// SavePreference takes three strings and LoadPreference two; SavePreferences and
    /// LoadPreferences act on the whole set.
    /// </summary>
    public interface IUserPreferences
    {
        string GetPreferenceName();
        string GetPreferenceValue();
        string GetPreferenceScope();
        string FindPreference(string name);
        string SetPreference(string name);
        string SavePreference(string first, string second, string third);
        string LoadPreference(string first, string second);
        string ResetPreference(string name);
        string GetPreferenceKey();
        /// <summary>
        /// SetPreferenceFlag(name) is the same call as SetPreferenceFlag(name, false).
        /// </summary>
        void SetPreferenceFlag(string name, bool flag = false);
        void SavePreferences();
        void LoadPreferences();
        string GetPreferenceNote();
        bool IsPreferenceSet();
        bool IsPreferenceDefault();
    }

    public interface IRecordQuery
    {
        string QueryRecords(string text, bool flag);
        void GetQueryText();
        void QueryByText(string text);
        string GetQueryName();
    }

    /// <summary>
    /// Loads settings from the default place or from a given path, in two variants each;
    /// HasSettings checks a name.
    /// </summary>
    public interface ISettingsSource
    {
        void LoadSettings();
        void ReloadSettings();
        void LoadSettingsFrom(string path);
        void LoadSettingsFromAlt(string path);
        string GetSettingsName();
        string GetSettingsPath();
        bool HasSettings(string name);
    }

    /// <summary>
    /// Entries are found by name or by a pair of strings. SetEntryData takes object, as
    /// IViewHost.SetViewData does.
    /// </summary>
    public interface IEntryStore
    {
        string GetEntryName();
        void SetEntryData(object data);
        string FindEntry(string name);
        void ClearEntries();
        bool IsEntryOpen();
        bool IsEntryLocked();
        string GetEntryValue(string name);
        string GetEntryLabel(string name);
        string GetEntryNote(string name);
        string FindEntryPair(string first, string second);
        string GetEntryOwner(string name);
        string IsEntryOwned(string name);
        string GetEntryDate();
        string IsEntryValid();
        string GetEntryKey();
        string GetEntryRef();
        string SetEntryKey(string key);
        string SetEntryRef(string reference);
        string GetEntryState(string name);
    }

    /// <summary>
    /// Moves a batch through start, pause, resume, stop, cancel, retry and release, with status,
    /// step, owner, note and ref accessors. GetBatchCount returns an int, and IsBatchRunning,
    /// IsBatchDone, IsBatchSuccess and IsBatchEmpty return bool.
    /// </summary>
    public interface IBatchProcessor
    {
        bool GetBatchName();
        string FindBatch(string name);
        void StartBatch();
        void PauseBatch();
        void ResumeBatch();
        string GetBatchStatus();
        string QueueBatch(string name);
        int GetBatchCount();
        string GetBatchNote();
        void SetBatchOwner(string owner);
        void SetBatchNote(string note);
        void SetBatchLabel(string label);
        void StopBatch();
        bool IsBatchDone();
        void ClearBatch();
        void GetBatchError();
        void RetryBatch();
        string GetBatchDate();
        void SetBatchCount(string count);
        string GetBatchOwner();
        string GetBatchRef();
        void SetBatchRef(string reference);
        string GetBatchState();
        void SetBatchState(string state);
        string GetBatchKey();
        bool IsBatchRunning();
        string GetBatchStep(string name);
        bool IsBatchStep(string name);
        void CancelBatch();
        void ReleaseBatch();
        void SetBatchStep(string step);
        void GetBatchLog();
        bool IsBatchLogged();
        void ExportBatch();
        void ImportBatch();
        void GetBatchResult();
        bool IsBatchSuccess();
        bool IsBatchEmpty();
    }

    /// <summary>
    /// Sets and reads report formatting such as font, style, color, title, header and footer, with
    /// per-name getters for layout, margin and parts. FormatReportPair returns a string, while
    /// FormatReportTriple returns nothing.
    /// </summary>
    public interface IReportFormatter
    {
        string FormatReportPair(string first, string second);
        string GetFormatKey(string name);
        string GetFormatLabel(string name);
        string GetFormatLayout(string name);
        string GetFormatMargin(string name);
        string GetFormatMarginValue(string name);
        void SetFormatFont(string font);
        void FormatReportTriple(string first, string second, string third);
        void SetFormatStyle(string style);
        void ResetFormat();
        string GetFormatColor(string name);
        string GetFormatName();
        string GetFormatNote();
        void SetFormatColor(string color);
        bool IsFormatValid(string name);
        void SetFormatTitle(string title);
        void ClearFormat();
        void SetFormatFooter(string footer);
        string GetFormatFooter(string name);
        void SetFormatHeader(string header);
        void GetFormatVersion();
        string GetFormatTitle();
        string GetFormatSection();
        string GetFormatPart(string name);
        string GetFormatRef(string name);
        void GetFormatKind();
        void GetFormatDate();
        void GetFormatOwner();
    }

}

namespace App.ClaimQueries {
    /// <summary>
    /// ClaimColumns and DefaultClaimFilter refer to the alias CC, and every other filter here
    /// refers to CR, so a query that embeds them must give its tables exactly those aliases. Each
    /// value is const and so is copied into calling code at build time.
    /// </summary>
    public static class ClaimQueries2
    {
        /// <summary>
        /// условие включения в протокол с проверкой на архив записей по залогодержкам
        /// </summary>
        public const string DefaultClaimFilter = "CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL";

        /// <summary>
        /// запрос расчетов по залогодержкам для загрузки в таблицу протоколов caseCalcInfo 
        /// </summary>
        public const string ClaimColumns = "CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property";

        /// <summary>
        /// условие включения в Приказ-1 (добавления в dgvWorksheetView)
        /// </summary>
        public const string BuildingQueueFilter = "CR.building_id IS NULL AND CR.queue = 3 AND (CR.part = 1 OR CR.part = 2)";//выбираются требования, принятые к обеспеченному кредитору, не привязанные к индексированию

        /// <summary>
        /// условие включения во вкладку "Вопросы учредителю управления" и в ОП
        /// </summary>
        public const string ReviewQueueRange = "CR.queue IN (41, 42, 43, 44)";//без условия CR.building_id IS NULL, чтобы в ВУУ попали индексируемы округления

        /// <summary>
        /// условие включения во вкладку "Учредитель" 
        /// </summary>
        public const string Queue50Filter = "CR.queue = 50";

        /// <summary>
        /// условие включения во вкладку "Предварительный реестр"
        /// </summary>
        public const string ActiveReviewFilter = "(CR.queue = 100 OR ((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2)))";

        /// <summary>
        /// условие включения во вкладку "К принятию"
        /// </summary>
        public const string ReviewPartFilter = "((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2))";

        /// <summary>
        /// условие включения во вкладку "Принятые"
        /// </summary>
        public const string Queue100Filter = "CR.queue = 100";
    }
}

namespace Reporting2 {
    /// <summary>
    /// ComImport with TypeIdentifier marks an embedded interop type that the runtime matches to the
    /// COM type by this Guid, so the Guid must stay as declared. Enumerating through IEnumerable
    /// walks the underlying COM collection.
    /// </summary>
    [Guid("0002096C-0000-0000-C000-000000000046")]
    [ComVisible(true)]
    [TypeIdentifier]
    [ComImport]
    public interface IDocumentCollection : IEnumerable
    {
        /// <summary>
        /// DispId 0 makes Item the default member. The index is passed by reference as a VARIANT,
        /// so it travels as object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        global::App.WebHost.RoleDataSet Item([In][MarshalAs(UnmanagedType.Struct)] ref object index);

        /// <summary>
        /// The fifteen option parameters after fileName are optional ref VARIANTs, so a caller can
        /// pass only the file name. DispId 19 is the id that late-bound dispatch uses to find the
        /// method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        [return: MarshalAs(UnmanagedType.Interface)]
        global::App.WebHost.RoleDataSet Open(
            [In][MarshalAs(UnmanagedType.Struct)] ref object fileName,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option1,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option2,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option3,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option4,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option5,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option6,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option7,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option8,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option9,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option10,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option11,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option12,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option13,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option14,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option15);
    }
    /// <summary>
    /// Declares only Name, Documents, Visible and Quit of the Word application object.
    /// DefaultMember makes Name the member that reflection treats as the default.
    /// </summary>
    [Guid("00020970-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    [DefaultMember("Name")]
    [ComVisible(true)]
    [ComImport]
    public interface IWordApplication
    {
        [DispId(0)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(6)]
        IDocumentCollection Documents
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(6)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Both accessors use DispId 23, so reading and writing go through one dispatch id.
        /// </summary>
        [DispId(23)]
        bool Visible
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(23)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(23)]
            [param: In]
            set;
        }

        /// <summary>
        /// DispId 1105 is also used by IWordDocument.Close; dispatch ids are scoped to each
        /// interface, so the two do not clash.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1105)]
        void Quit(
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option1,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option2,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option3);
    }

    /// <summary>
    /// Mirrors the Word save-format enum named in TypeIdentifier. Several names share a value:
    /// Document and DocumentAlias are both 0, TemplateAlias and Template are both 1, and PlainAlias
    /// and Encoded are both 7. Converting 7 back to a name may give either one, and a switch cannot
    /// have case labels for both.
    /// </summary>
    [Guid("6AEEBC10-0420-3FB1-8A04-5F2053C4DAE9")]
    [TypeIdentifier("00020905-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Word.WdSaveFormat")]
    [ComVisible(true)]
    public enum SaveFormat
    {
        Document = 0,
        DocumentAlias = 0,
        Template = 1,
        TemplateAlias = 1,
        Text = 2,
        TextAlias = 3,
        RichText = 4,
        RichTextAlias = 5,
        Plain = 6,
        PlainAlias = 7,
        /// <summary>
        /// Encoded reuses 7, and EncodedAlias continues at 8.
        /// </summary>
        Encoded = 7,
        EncodedAlias = 8,
        Web = 9,
        WebAlias = 10,
        Xml = 11,
        XmlAlias = 12,
        Pdf = 13,
        PdfAlias = 14,
        Markup = 15,
        MarkupAlias = 16,
        Outline = 17,
        OutlineAlias = 18,
        Legacy = 19,
        LegacyAlias = 20,
        Package = 21,
        PackageAlias = 22,
        Fixed = 23,
        FixedAlias = 24,
    }

    /// <summary>
    /// Declares only Name, Close and SaveAs2 of a Word document; Name is the default member, as on
    /// IWordApplication.
    /// </summary>
    [Guid("0002096B-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    [DefaultMember("Name")]
    [ComVisible(true)]
    [ComImport]
    public interface IWordDocument
    {
        [DispId(0)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1105)]
        void Close(
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option1,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option2,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option3);

        /// <summary>
        /// Every parameter, fileName included, is an optional ref VARIANT, and sixteen options
        /// follow the file name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(568)]
        void SaveAs2(
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object fileName,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option1,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option2,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option3,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option4,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option5,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option6,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option7,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option8,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option9,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option10,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option11,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option12,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option13,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option14,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option15,
            [Optional][In][MarshalAs(UnmanagedType.Struct)] ref object option16);
    }
}

namespace App.DocumentScanning {
    /// <summary>
    /// Reads and writes a DocumentScanList per owner Guid through GetScanList and SaveScanList, and
    /// resolves one scan's path from the owner and scan Guids.
    /// </summary>
    public interface IDocumentScanRepository
    {
        string GetScanPath(Guid ownerId, Guid scanId);

        DocumentScanList GetScanList(Guid ownerId);

        void SaveScanList(Guid ownerId, DocumentScanList scanList);

        string GetScanName();

        void ClearScans();
        void LoadScans();
        void ReloadScans();
    }

    /// <summary>
    /// Mirrors the repository's owner-keyed read and store of DocumentScanList and adds a per-owner
    /// URL plus open, close and reset calls.
    /// </summary>
    public interface IDocumentScanService
    {
        string GetScanUrl(Guid ownerId);

        /// <summary>
        /// The declared return is DocumentScanList itself, not a Task, so callers get the list
        /// directly and cannot await it.
        /// </summary>
        DocumentScanList GetScanListAsync(Guid ownerId);

        void StoreScanList(Guid ownerId, DocumentScanList scanList);

        string GetServiceName();
        void ResetService();
        void OpenService();
        void CloseService();
    }

    /// <summary>
    /// The model returned by GetFinishModel for a procedure Guid has the type that FinishProcedure,
    /// FinishProcedureWithOwner and PostFinish take; each of them also takes a bool flag.
    /// </summary>
    public interface IManagerProcedureFinisher
    {
        ManagerProcedureFinishModel GetFinishModel(Guid procedureId, bool flag);

        string FinishProcedure(ManagerProcedureFinishModel model, bool flag);

        /// <summary>
        /// Takes an IWin32Window in addition to FinishProcedure's arguments, so any window the
        /// implementation shows can be parented to the caller's form.
        /// </summary>
        string FinishProcedureWithOwner(ManagerProcedureFinishModel model, bool flag, IWin32Window owner);

        void PostFinish(ManagerProcedureFinishModel model, bool flag);

        void SetFinishStep(int step);
    }

    public interface IProcedureDialog
    {
        string GetDialogTitle();
        string GetDialogMessage();
        string GetDialogField(string name);
        string GetDialogFieldAlt(string name);

        void ShowDialog();

        void SetDialogField(string name, bool value);

        void SetDialogStep(int step);
    }

    /// <summary>
    /// Reads the total, claims and records for a mass-payment setting Guid and applies a repayment
    /// to it. The total is a decimal rather than a floating-point type.
    /// </summary>
    public interface IMassPaymentService
    {
        decimal GetPaymentTotal(Guid settingId);

        IEnumerable<MassPaymentClaimInfo> GetPaymentClaims(Guid settingId);

        /// <summary>
        /// transaction has no default here, so every caller must pass one, even if it is null.
        /// </summary>
        IEnumerable<global::App.Dialogs2.Totals> GetPaymentRecords(Guid settingId, IDbTransaction transaction);

        void ApplyRepayment(MassRepaymentInfo repaymentInfo, Guid settingId);

        /// <summary>
        /// transaction defaults to null, so this check can be called without an open transaction.
        /// </summary>
        bool IsPaymentApplied(Guid settingId, IDbTransaction transaction = null);
    }

    /// <summary>
    /// Owner and SetOwner read and write a parent Form; Owner is a method, not a property.
    /// </summary>
    public interface IFormHost
    {
        Form Owner();
        void SetOwner(Form owner);
        string GetHostField(string name);
        void SetHostField(string name);
        void ResetHost();
    }

    /// <summary>
    /// PrintScans takes only an owner window and returns a string, while PrintScan handles one
    /// DocumentScan and returns a DocumentScanList, with owner defaulting to null.
    /// </summary>
    public interface IScanPrinter
    {
        string Sku();
        string PrintScans(IWin32Window owner);
        DocumentScanList PrintScan(DocumentScan scan, IWin32Window owner = null);
    }

    /// <summary>
    /// Confirm returns a bool answer and ShowMessage returns nothing; both take the window that
    /// parents the dialog.
    /// </summary>
    public interface IConfirmDialog
    {
        bool Confirm(IWin32Window owner, string message);

        void ShowMessage(IWin32Window owner, string message);
    }

    public interface IProcedureFinishDialog
    {
        string GetFinishMessage(ManagerProcedureFinishModel model, bool flag, IWin32Window owner);

        void ShowFinish(ManagerProcedureFinishModel model, bool flag);

        void SetFinishId(Guid procedureId);

        string GetFinishStatus(Guid procedureId, ProcedureFinishStatus status, bool flag);

        void SetFinishLevel(int level);
    }

    /// <summary>
    /// Finds, saves and removes a ManagerProcedureFinishModel by procedure Guid. SaveFinishModel
    /// takes only the model, so whatever identifies it must be held inside the model.
    /// </summary>
    public interface IProcedureFinishRepository
    {
        ManagerProcedureFinishModel FindFinishModel(Guid procedureId);
        void SaveFinishModel(ManagerProcedureFinishModel model);
        void RemoveFinishModel(Guid procedureId);
    }
}

namespace App.Dialogs2 {
    /// <summary>
    /// Holds a WinForms DialogResult through a getter and a setter. The style is returned as the
    /// base Enum type, so any enum value can be passed back.
    /// </summary>
    public interface IDialogResultHost
    {
        Enum GetDialogStyle();
        int GetDialogCount();
        string GetDialogKey();
        string GetDialogName();
        DialogResult GetDialogResult();
        void SetDialogResult(DialogResult result);
    }

    /// <summary>
    /// Powers of two under Flags, so values combine with | and are tested with &amp; or HasFlag.
    /// Visible | Enabled | Locked is 11 and prints as "Visible, Enabled, Locked". HasFlag(None) is
    /// true for every value, because None is 0.
    /// </summary>
    [Flags]
    public enum ViewFlags
    {
        None = 0,
        Visible = 1,
        Enabled = 2,
        ReadOnly = 4,
        Locked = 8,
        Hidden = 16, // 0x00000010
        Selected = 32, // 0x00000020
        Focused = 64, // 0x00000040
        Expanded = 128, // 0x00000080
        Collapsed = 256, // 0x00000100
        Pinned = 512, // 0x00000200
        Docked = 1024, // 0x00000400
        Highlighted = 2048, // 0x00000800
    }

    /// <summary>
    /// GetHandler takes any Delegate and returns object; ShowFormat takes a format string with
    /// params arguments.
    /// </summary>
    public interface IDialogHostForm
    {
        DialogResult GetResult();
        void SetResult(DialogResult result);
        object GetHandler(Delegate method);
        void ShowFormat(string format, params object[] args);
    }

    /// <summary>
    /// The active view is an IDialogHostForm that is read and replaced through GetActiveView and
    /// SetActiveView; FormatTitle takes four string parts.
    /// </summary>
    public interface IMainWindow
    {
        IDialogHostForm GetActiveView();
        void SetActiveView(IDialogHostForm view);
        string GetWindowTitle();
        string FormatTitle(string first, string second, string third, string fourth);
        void ShowWindow();
        void HideWindow();
        void CloseWindow();
        void SetWindowTitle(string title);
        void SetWindowStatus(string status);
        void RefreshWindow();
        bool IsWindowBusy();
        string GetWindowStatus();
        void ResetWindow();
        void ShowWindowMessage(string message);
    }

    /// <summary>
    /// When arguments are omitted, format is null and separator is ", ", the same separator
    /// Enum.ToString uses between combined flags.
    /// </summary>
    public interface IEnumFormatter
    {
        string FormatEnum(Enum value, string format = null, string separator = ", ");
    }

    /// <summary>
    /// Uses the same power-of-two layout as ViewFlags, so Option1 | Option3 is 5. The numbers line
    /// up with ViewFlags, but the two are separate types and need a cast to convert.
    /// </summary>
    [Flags]
    public enum IEnumOptions
    {
        NoneOption = 0,
        Option1 = 1,
        Option2 = 2,
        Option3 = 4,
        Option4 = 8,
        Option5 = 16, // 0x00000010
        Option6 = 32, // 0x00000020
        Option7 = 64, // 0x00000040
        Option8 = 128, // 0x00000080
        Option9 = 256, // 0x00000100
        Option10 = 512, // 0x00000200
        Option11 = 1024, // 0x00000400
        Option12 = 2048, // 0x00000800
    }

    /// <summary>
    /// FormatDateRange takes two strings and a start and end DateTime; nothing here makes start
    /// come before end, and IsRangeValid is a separate call.
    /// </summary>
    public interface IDateRangeFormatter
    {
        string FormatDateRange(string first, string second, DateTime start, DateTime end);
        string GetRangeLabel();
        bool IsRangeValid();
        string GetRangeNote();
        void ResetRange();
        void SetRangeLabel(string label);
    }

    /// <summary>
    /// Holds one Form and its name. The Format methods each take one to three strings and return a
    /// string.
    /// </summary>
    public interface IFormHolder
    {
        Form GetHeldForm();
        void SetHeldForm(Form form);
        string GetHeldName();
        void ShowHeldForm();
        void SetHeldName(string name);
        string GetHeldStatus();
        string FormatHeldName(string name);
        string FormatHeldStatus(string status);
        string FormatHeldTitle(string first, string second, string third);
        string FormatHeldPair(string first, string second);
    }
}

namespace Accounting {
    /// <summary>
    /// ShowMessage takes a composite format string plus params arguments, Invoke takes any Delegate
    /// and returns object, and GetOwner gives a window for parenting dialogs.
    /// </summary>
    public interface IShellHost
    {
        void ShowMessage(string format, params object[] args);

        IWin32Window GetOwner();

        object Invoke(Delegate method);
    }

    /// <summary>
    /// Starts at 1 with no zero member, so default(ShellLevel) is 0, matches no name and prints as
    /// "0". Being internal, it is visible only inside this assembly.
    /// </summary>
    internal enum ShellLevel
    {
        Low = 1,
        Medium = 2,
        High = 3,
        Critical = 4,
        Urgent = 5,
    }

    /// <summary>
    /// Internal contract that pairs an enabled switch with handler registration through Add and
    /// Remove methods; ApplyShellState takes a Transaction2.
    /// </summary>
    internal interface IShellState
    {
        bool IsShellEnabled();

        void SetShellEnabled(bool enabled);

        void AddShellHandler(EventHandler<EventArgs> handler);

        void RemoveShellHandler(EventHandler<EventArgs> handler);

        void ApplyShellState(Transaction2 transaction);
    }

    /// <summary>
    /// Implicit members continue from the previous value: Unknown is 0, Pending 2, Closed 4 and
    /// Deleted 6, so the values run from 0 to 6 without gaps.
    /// </summary>
    public enum ItemKind
    {
        Unknown,
        Draft = 1,
        Pending,
        Active = 3,
        Closed,
        Archived = 5,
        Deleted,
    }

    /// <summary>
    /// owner defaults to null, so OpenShellWindow(id) opens with no parent form passed.
    /// </summary>
    public interface IShellWindow
    {
        void OpenShellWindow(Guid id, Form owner = null);

        Guid GetWindowId();

        bool IsWindowOpen();
    }

    /// <summary>
    /// Codes run from 1 to 10 with no zero, so default(StatusCode) is an unnamed 0; Unknown is 10,
    /// not 0.
    /// </summary>
    internal enum StatusCode
    {
        Ok = 1,
        Warning = 2,
        Error = 3,
        Fatal = 4,
        Timeout = 5,
        Cancelled = 6,
        Retry = 7,
        Skipped = 8,
        Pending = 9,
        Unknown = 10, // 0x0000000A
    }

    /// <summary>
    /// Runs from Lowest at 1 to Highest at 5, so p &gt;= Priority.High selects High and Highest.
    /// </summary>
    internal enum Priority
    {
        Lowest = 1,
        Low = 2,
        Normal = 3,
        High = 4,
        Highest = 5,
    }

    /// <summary>
    /// North is 0, South 1, East 2, West 3 and Central 4.
    /// </summary>
    public enum Region
    {
        North,
        South = 1,
        East,
        West = 3,
        Central,
    }

    /// <summary>
    /// Only 1 and 2 are named, so default(Phase) is 0, which is neither Start nor Finish.
    /// </summary>
    public enum Phase
    {
        Start = 1,
        Finish = 2,
    }
}

namespace App.Data5 {
    /// <summary>
    /// Three named integers, 2, 3 and 15, read by casting, so (int)Row2.RowLimit gives 15.
    /// </summary>
    public enum Row2
    {
        RowOffset = 2,
        RowStep = 3,
        RowLimit = 15, // 0x0000000F
    }

    /// <summary>
    /// First is 0, Second 1, Third2 2 and Fourth 3.
    /// </summary>
    public enum Column2
    {
        First,
        Second = 1,
        Third2,
        Fourth = 3,
    }

    /// <summary>
    /// GetSheetTable maps string keys to PageImage; with the default comparer of Dictionary, those
    /// keys are case-sensitive.
    /// </summary>
    public interface IWorksheetMap
    {
        string GetSheetName();
        string GetSheetTitle();
        IFormulaResolver GetSheetColumn();
        Dictionary<string, PageImage> GetSheetTable();
    }

    public interface IRowData
    {
        object[] FirstName();
    }

    /// <summary>
    /// Extends IDisposable, so holders should dispose it, for example with using. Items go in as T
    /// through SetDataItem but come back as a read-only list of object, so callers must cast.
    /// </summary>
    public interface IDataSet<T> : IDisposable
    {
        IReadOnlyList<object> GetDataItems();

        void SetDataItem(T item);
        void ClearDataSet();
        void LoadDataSet();
    }

    /// <summary>
    /// Internal generic writer that reads a target by Guid, returns a log, runs a query with named
    /// parameters and writes or updates single items, each with a transaction that defaults to
    /// null.
    /// </summary>
    internal interface IDataWriter<T>
    {
        T GetWriteTarget(Guid id);
        IEnumerable<T> GetWriteLog();
        /// <summary>
        /// limit is int? with a default of null, so leaving it out and passing null are the same
        /// call.
        /// </summary>
        IEnumerable<T> WriteRecords(string query, Dictionary<string, object> parameters, int? limit = null);
        T WriteItem(T item, IDbTransaction transaction = null);
        T UpdateItem(T item, IDbTransaction transaction = null);
        /// <summary>
        /// This overload takes a Guid instead of an item and returns nothing; the compiler picks
        /// between the two WriteItem forms by the type of the first argument.
        /// </summary>
        void WriteItem(Guid id, IDbTransaction transaction = null);
    }

    /// <summary>
    /// Idle is 0, the default value of the type, followed by Loading 1, Saving 2, Saved 3 and
    /// Failed 4.
    /// </summary>
    public enum ExcelStatus
    {
        Idle,
        Loading = 1,
        Saving,
        Saved = 3,
        Failed,
    }

    public interface IFormulaResolver
    {
        string ResolveFormula(string formula);
        string ResolveReference(string reference);
    }

    public interface IWorkbookSession
    {
        string GetSessionName();
        void OpenSession(string path);
        void CloseSession();
    }

    /// <summary>
    /// Rows come back as strings and columns as doubles. The sheets to export are a sequence of
    /// IRowData that is set and read through SetExportSheets and GetExportSheets.
    /// </summary>
    public interface IWorksheetExporter
    {
        string GetExportName();
        string GetExportPath();
        string[] GetExportRows();
        double[] GetExportColumns();
        IEnumerable<IRowData> GetExportSheets();
        void SetExportSheets(IEnumerable<IRowData> sheets);

        void ExportWorksheets();
        void ExportSheet(Excel.Worksheet worksheet);
        bool ExportRange(Excel.Range range, object value);
        /// <summary>
        /// The callback is an Action&lt;string, int&gt;, so it cannot return anything to steer the
        /// export; the bool result is the only feedback to the caller.
        /// </summary>
        bool ExportWithCallback(Action<string, int> callback, Excel.Worksheet worksheet);
    }

    /// <summary>
    /// The flag and the change list are set through separate methods, so nothing in the contract
    /// keeps HasChanges true while GetChanges returns items.
    /// </summary>
    public interface IChangeTracker<T>
    {
        bool HasChanges();
        void SetHasChanges(bool hasChanges);
        IEnumerable<T> GetChanges();
        void SetChanges(IEnumerable<T> changes);
    }
}
