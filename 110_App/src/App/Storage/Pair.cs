using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.MyServices.Internal;
using AmaCore;
using App.Commit;
using App.Core2;
using App.Data4;
using App.Efrsb.Messages;
using App.Lists;
using App.Resources;
using AppointmentSync;
using Contracts;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Storage
{
    [DebuggerDisplay("result={result}, cancelled={cancelled}")]
    internal sealed class Pair<T0, T1> : IEquatable<Pair<T0, T1>>
    {
        private readonly T0 result;
        private readonly T1 cancelled;

        public T0 GetFirst()
        {
            return result;
        }

        public T1 GetSecond()
        {
            return cancelled;
        }

        public Pair(T0 first, T1 second)
        {
            result = first;
            cancelled = second;
        }

        public override string ToString()
        {
            return string.Format(null, StringTable.BBo(), new object[] { result, cancelled });
        }

        public override int GetHashCode()
        {
            int seed = unchecked(1744993383 * -1521134295);
            int firstHash;
            if (result != null)
            {
                T0 first = result;
                firstHash = first.GetHashCode();
            }
            else
            {
                firstHash = 0;
            }

            int combined = (seed + firstHash) * -1521134295;
            int secondHash;
            if (cancelled != null)
            {
                T1 second = cancelled;
                secondHash = second.GetHashCode();
            }
            else
            {
                secondHash = 0;
            }

            return combined + secondHash;
        }

        public bool Equals(Pair<T0, T1> other)
        {
            if (other != null)
            {
                object mine = result;
                object theirs = other.result;
                if (mine != null && theirs != null ? mine.Equals(RuntimeHelpers.GetObjectValue(theirs)) : mine == theirs)
                {
                    mine = cancelled;
                    theirs = other.cancelled;
                    if (mine == null || theirs == null)
                    {
                        return mine == theirs;
                    }

                    return mine.Equals(RuntimeHelpers.GetObjectValue(theirs));
                }

                return false;
            }

            return false;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as Pair<T0, T1>);
        }
    }

    [DebuggerDisplay("result={result}, downloadedEvents={downloadedEvents}, erroredEvents={erroredEvents}")]
    internal sealed class Triple<T0, T1, T2> : IEquatable<Triple<T0, T1, T2>>
    {
        private readonly T0 result;
        private T1 downloadedEvents;
        private T2 erroredEvents;

        public T0 GetFirst()
        {
            return result;
        }

        public T1 GetSecond()
        {
            return downloadedEvents;
        }

        public void SetSecond(T1 value)
        {
            downloadedEvents = value;
        }

        public T2 GetThird()
        {
            return erroredEvents;
        }

        public void SetThird(T2 value)
        {
            erroredEvents = value;
        }

        public Triple(T0 first, T1 second, T2 third)
        {
            result = first;
            downloadedEvents = second;
            erroredEvents = third;
        }

        public override string ToString()
        {
            return string.Format(null, StringTable.BBP(), new object[] { result, downloadedEvents, erroredEvents });
        }

        public override int GetHashCode()
        {
            int seed = unchecked(148354033 * -1521134295);
            int firstHash;
            if (result != null)
            {
                T0 first = result;
                firstHash = first.GetHashCode();
            }
            else
            {
                firstHash = 0;
            }

            return seed + firstHash;
        }

        public bool Equals(Triple<T0, T1, T2> other)
        {
            if (other != null)
            {
                object mine = result;
                object theirs = other.result;
                if (mine == null || theirs == null)
                {
                    return mine == theirs;
                }

                return mine.Equals(RuntimeHelpers.GetObjectValue(theirs));
            }

            return false;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as Triple<T0, T1, T2>);
        }
    }

    [DebuggerDisplay("result={result}, error={error}")]
    internal sealed class Outcome<T0, T1> : IEquatable<Outcome<T0, T1>>
    {
        private readonly T0 result;
        private readonly T1 error;

        public T0 GetResult()
        {
            return result;
        }

        public T1 GetError()
        {
            return error;
        }

        public Outcome(T0 value, T1 failure)
        {
            result = value;
            error = failure;
        }

        public override string ToString()
        {
            return string.Format(null, StringTable.BBp(), new object[] { result, error });
        }

        public override int GetHashCode()
        {
            int seed = unchecked(1887884864 * -1521134295);
            int resultHash;
            if (result != null)
            {
                T0 value = result;
                resultHash = value.GetHashCode();
            }
            else
            {
                resultHash = 0;
            }

            int combined = (seed + resultHash) * -1521134295;
            int errorHash;
            if (error != null)
            {
                T1 failure = error;
                errorHash = failure.GetHashCode();
            }
            else
            {
                errorHash = 0;
            }

            return combined + errorHash;
        }

        public bool Equals(Outcome<T0, T1> other)
        {
            if (other != null)
            {
                object mine = result;
                object theirs = other.result;
                if (mine != null && theirs != null ? mine.Equals(RuntimeHelpers.GetObjectValue(theirs)) : mine == theirs)
                {
                    mine = error;
                    theirs = other.error;
                    if (mine == null || theirs == null)
                    {
                        return mine == theirs;
                    }

                    return mine.Equals(RuntimeHelpers.GetObjectValue(theirs));
                }

                return false;
            }

            return false;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as Outcome<T0, T1>);
        }
    }

    [GeneratedCode("MyTemplate", "11.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {
        public MyApplication()
        {
        }
    }

    [GeneratedCode("MyTemplate", "11.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal class MyComputer : global::Microsoft.VisualBasic.Devices.Computer
    {
        [DebuggerHidden]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public MyComputer()
        {
        }
    }

    [StandardModule]
    [HideModuleName]
    [GeneratedCode("MyTemplate", "11.0.0.0")]
    internal sealed class MyServices2
    {
        private static readonly ContextualProvider<MyComputer> computerProvider = new ContextualProvider<MyComputer>();
        private static readonly ContextualProvider<MyApplication> applicationProvider = new ContextualProvider<MyApplication>();
        private static readonly ContextualProvider<global::Microsoft.VisualBasic.ApplicationServices.User> userProvider =
            new ContextualProvider<global::Microsoft.VisualBasic.ApplicationServices.User>();
        private static readonly ContextualProvider<WebServicesGroup> webServicesProvider = new ContextualProvider<WebServicesGroup>();
        [HelpKeyword("My.Computer")]
        internal static MyComputer Computer
        {
            [DebuggerHidden]
            get
            {
                return computerProvider.GetValue();
            }
        }

        [HelpKeyword("My.Application")]
        internal static MyApplication Application
        {
            [DebuggerHidden]
            get
            {
                return applicationProvider.GetValue();
            }
        }

        [HelpKeyword("My.User")]
        internal static global::Microsoft.VisualBasic.ApplicationServices.User User
        {
            [DebuggerHidden]
            get
            {
                return userProvider.GetValue();
            }
        }

        [HelpKeyword("My.WebServices")]
        internal static WebServicesGroup WebServices
        {
            [DebuggerHidden]
            get
            {
                return webServicesProvider.GetValue();
            }
        }

        [MyGroupCollection("System.Web.Services.Protocols.SoapHttpClientProtocol", "Create__Instance__",
            "Dispose__Instance__", "")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class WebServicesGroup
        {
            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            public override bool Equals(object obj)
            {
                return base.Equals(RuntimeHelpers.GetObjectValue(obj));
            }

            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            public override int GetHashCode()
            {
                return base.GetHashCode();
            }

            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            internal Type GetOwnerType()
            {
                return typeof(WebServicesGroup);
            }

            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            public override string ToString()
            {
                return base.ToString();
            }

            [DebuggerHidden]
            private static T Create__Instance__<T>(T instance) where T : new()
            {
                T created;
                if (instance == null)
                {
                    created = (T)Activator.CreateInstance(typeof(T));
                }
                else
                {
                    created = instance;
                }

                return created;
            }

            [DebuggerHidden]
            private void Dispose__Instance__<T>(ref T instance)
            {
                instance = default(T);
            }

            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            public WebServicesGroup()
            {
            }
        }

        [ComVisible(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class ContextualProvider<T0> where T0 : new()
        {
            private readonly ContextValue<T0> context;
            [DebuggerHidden]
            [SpecialName]
            internal T0 GetValue()
            {
                T0 value = context.Value;
                if (value == null)
                {
                    value = (T0)Activator.CreateInstance(typeof(T0));
                    context.Value = value;
                }

                return value;
            }

            [DebuggerHidden]
            [EditorBrowsable(EditorBrowsableState.Never)]
            public ContextualProvider()
            {
                context = new ContextValue<T0>();
            }
        }
    }
}

namespace App.Controls2
{
    [ComVisible(true)]
    public class DocumentImporter : ReportWorker
    {
        private IRangeSource comSession;
        private IChartSettings documents;
        private Guid accountOwnerId;
        private Guid entryOwnerId;
        private AccountDataSet transactions;
        private InternalDataSet postedRows;
        private AccountSet accounts;
        private ITextSettings lookupRange;
        private ILog log;
        private DateTime startDate;
        private DateTime endDate;
        private long documentKind;
        private Guid accountId;
        private Guid referenceId;
        private LogFileWriter logWriter;
        private const string CashAccountCode = "50.1";
        private const string BankAccountCode = "51";
        private const string AdvanceAccountCode = "71.1";
        private const string IncomingOrderType = "ПриходныйОрдер";
        private const string OutgoingOrderType = "РасходныйОрдер";
        private const string StatementType = "Выписка";
        private const string ExpenseReportType = "АвансовыйОтчет";
        [SpecialName]
        public string Finish()
        {
            return logWriter.GetLogFilePath();
        }

        public DocumentImporter(Guid accountOwnerId, Guid entryOwnerId)
        {
            log = LogManager.GetLogger(typeof(DocumentImporter));
            referenceId = Guid.Empty;
            logWriter = new LogFileWriter();
            this.accountOwnerId = accountOwnerId;
            this.entryOwnerId = entryOwnerId;
        }

        private bool OpenSession()
        {
            bool opened = default;
            try
            {
                comSession = new ComApplication();
                opened = comSession.Visible(false);
                if (!opened)
                {
                    log.Info(StringTable.BuK());
                    logWriter.AppendLine(StringTable.BuK());
                    comSession.Dispose();
                }
            }
            catch (Exception ex)
            {
                logWriter.AppendLine((ex.InnerException ?? ex).Message);
            }

            return opened;
        }

        public new void GetProcessedCount()
        {
            if (comSession != null)
            {
                Thread releaseThread = new Thread(DisposeSession);
                releaseThread.Start();
                releaseThread.Join();
            }
        }

        private void DisposeSession()
        {
            try
            {
                comSession.Dispose();
                comSession = null;
            }
            catch (Exception ex)
            {
                log.Error(ex.Message, ex);
            }
        }

        public void Run(Form owner, DateTime periodStart, DateTime periodEnd, long kind,
            Guid ownerAccountId, Guid reference)
        {
            startDate = periodStart;
            endDate = periodEnd;
            documentKind = kind;
            accountId = ownerAccountId;
            referenceId = reference;
            logWriter.AppendLine(StringTable.deX());
            logWriter.AppendLine(StringTable.ao());
            try
            {
                if (!OpenSession())
                {
                    return;
                }

                ProgressDialog dialog = new ProgressDialog(StringTable.dex(), this);
                WorkThread = new Thread(ImportDocuments);
                base.ReadLastSequence();
                dialog.ShowDialog(owner);
                logWriter.AppendLine(StringTable.ao());
                if (Progress.c() == Priority.Level1)
                {
                    logWriter.AppendLine(base.GetProcessedCount().Message);
                    logWriter.AppendLine(StringTable.deY());
                    return;
                }

                logWriter.AppendLine(StringTable.dey());
            }
            finally
            {
                GetProcessedCount();
            }
        }

        private void ImportDocuments()
        {
            try
            {
                Progress.jbf = false;
                documents = comSession.Hyperlinks();
                logWriter.AppendLine(StringTable.ao());
                Progress.jbg = true;
                Progress.jbh = true;
                Progress.a(20);
                Progress.A(0);
                postedRows = AccountRepository2.LoadPostedRows(accountOwnerId, Guid.Empty, true, null);
                accounts = EntryRepository.LoadById(entryOwnerId, null);
                transactions = new AccountDataSet();
                switch (documentKind)
                {
                    case 0:
                        ImportRange(startDate, endDate, StringTable.deZ(), accountId, referenceId);
                        break;
                    case 1:
                        ImportRange(startDate, endDate, StringTable.aXV(), accountId, referenceId);
                        break;
                    case 2:
                        ImportRange(startDate, endDate, StringTable.dez(), accountId, referenceId);
                        break;
                }

                AccountRepository2.SaveChanges(transactions);
            }
            catch (Exception ex)
            {
                logWriter.AppendLine(StringTable.dFA());
                base.Fail(ex);
                log.Error(ex);
            }
            finally
            {
                transactions?.Dispose();
                accounts?.Dispose();
                postedRows?.Dispose();
                Progress.A(Priority.Level4);
            }
        }

        private void ImportRange(DateTime periodStart, DateTime periodEnd, string documentType,
            Guid ownerAccountId, Guid reference)
        {
            documents.Evaluate(new object[] { periodStart.Date, periodEnd.Date, documentType });
            accounts.A.Select();
            while (documents.IsLocked())
            {
                if (IsNewDocument(documents, documentType))
                {
                    AccountDataSet.TransactionRow row = AccountRepository2.NewEntry(transactions);
                    row.AccountId = ownerAccountId;
                    if (!(reference == Guid.Empty))
                    {
                        row.Reference = reference;
                    }

                    if (Operators.CompareString(documents.Style().Table().A(), documentType, false) == 0)
                    {
                        FillTransaction(row, documents.Style2(), documents.Style(),
                            RecordHelper.ReportSection.a);
                    }
                    else if (Operators.CompareString(documents.Style2().Table().A(), documentType, false) == 0)
                    {
                        FillTransaction(row, documents.Style(), documents.Style2(),
                            RecordHelper.ReportSection.B);
                    }

                    row.H = documents.Layout().V();
                    row.Date = documents.Layout().t();
                    row.G = documents.Layout().T();
                    row.I = documents.LastModified();
                    row.g = documents.Layout().t();
                    LogTransaction(row);
                    transactions.Transactions.A(row);
                }
            }
        }

        private bool IsNewDocument(IChartSettings document, string documentType)
        {
            if (Operators.CompareString(documentType, StringTable.dez(), false) == 0)
            {
                if (Operators.CompareString(documents.Style().Table().A(),
                        StringTable.Tk(), false) == 0 |
                    Operators.CompareString(documents.Style2().Table().A(),
                        StringTable.Tk(), false) == 0)
                {
                    return false;
                }

                if (documents.Style().Table().A().StartsWith(StringTable.aXt()) |
                    documents.Style2().Table().A().StartsWith(StringTable.aXt()))
                {
                    return false;
                }
            }

            string number = document.Layout().T();
            string code = document.Layout().V();
            string date = string.Format(CultureInfo.InvariantCulture,
                StringTable.CachedString784(),
                document.Layout().t());
            string filter = string.Format(StringTable.dFa(), number, date, code);
            log.DebugFormat(StringTable.dFB(), filter);
            if (postedRows.D.Select(filter).Length > 0)
            {
                string message = StringTable.dFb() + code + StringTable.BnU() + number + StringTable.Vi() +
                                 date + StringTable.dFC();
                logWriter.AppendLine(message);
                Progress.A(message);
                return false;
            }

            return true;
        }

        private void FillTransaction(AccountDataSet.TransactionRow row,
            ITableSource counterpart, ITableSource source, RecordHelper.ReportSection section)
        {
            row.Amount = (int)section;
            row.Fee = new decimal(documents.Height());
            if (section == RecordHelper.ReportSection.B)
            {
                row.Fee = decimal.Multiply(row.Fee, decimal.MinusOne);
            }

            try
            {
                string sourceType = source.Table().A();
                if (Operators.CompareString(sourceType, StringTable.deZ(), false) == 0 ||
                    Operators.CompareString(sourceType, StringTable.aXV(), false) == 0)
                {
                    row.h = counterpart.Row(1).Br();
                }
                else if (Operators.CompareString(sourceType, StringTable.dez(), false) == 0)
                {
                    string counterpartKind = counterpart.Table().A(1).A();
                    if (Operators.CompareString(counterpartKind, StringTable.aWD(), false) == 0 ||
                        Operators.CompareString(counterpartKind, StringTable.awH(), false) == 0 ||
                        Operators.CompareString(counterpartKind, StringTable.aGm(), false) == 0 ||
                        Operators.CompareString(counterpartKind, StringTable.aWK(), false) == 0)
                    {
                        row.h = StringTable.dFc();
                    }
                    else
                    {
                        row.h = counterpart.Row(1).Br();
                    }
                }
            }
            catch (Exception ex)
            {
                log.Debug(ex.Message, ex);
                row.h = string.Empty;
            }

            row.c = GetCounterparty(counterpart, source);
            if (Operators.CompareString(source.Table().A(), StringTable.aXV(), false) == 0)
            {
                if (lookupRange == null)
                {
                    lookupRange = comSession.Range(StringTable.dFD());
                }

                if (lookupRange.Truncate(source.Row(1).BS(), 0))
                {
                    string filter = string.Format(StringTable.dFd(), Conversions.ToString(lookupRange.Label(StringTable.BiM())));
                    DataRow[] found = accounts.A.Select(filter);
                    if (found.Length > 0)
                    {
                        row.Reference = ((AccountSet.AccountEntry)found[0]).A;
                    }
                }
            }

            if (row.c.Length == 0)
            {
                row.c = StringTable.dFE();
            }

            EntryRepository.LoadById(entryOwnerId, null);
            row.i = BuildDescription(counterpart);
            row.d = GetSubcontoText(counterpart);
        }

        private string GetCounterparty(ITableSource counterpart, ITableSource source)
        {
            string sourceType = source.Table().A();
            if (Operators.CompareString(sourceType, StringTable.deZ(), false) == 0)
            {
                return source.Row(1).Br();
            }

            if (Operators.CompareString(sourceType, StringTable.aXV(), false) == 0)
            {
                return source.Row(2).Br();
            }

            if (Operators.CompareString(sourceType, StringTable.dez(), false) != 0)
            {
                return null;
            }

            string counterpartKind = counterpart.Table().A(1).A();
            if (Operators.CompareString(counterpartKind, StringTable.aWD(), false) == 0 ||
                Operators.CompareString(counterpartKind, StringTable.awH(), false) == 0)
            {
                return counterpart.Row(1).Br();
            }

            if (Operators.CompareString(counterpartKind, StringTable.aWK(), false) == 0)
            {
                return StringTable.dFe();
            }

            if (Operators.CompareString(counterpartKind, StringTable.axx(), false) == 0 ||
                Operators.CompareString(counterpartKind, StringTable.aGm(), false) == 0 ||
                Operators.CompareString(counterpartKind, StringTable.axi(), false) == 0)
            {
                return counterpart.Table().a();
            }

            return source.Row(1).Br();
        }

        private string GetSubcontoText(ITableSource item)
        {
            string itemKind = item.Table().A(1).A();
            string text;
            if (Operators.CompareString(itemKind, StringTable.axi(), false) == 0 ||
                Operators.CompareString(itemKind, StringTable.axl(), false) == 0 ||
                Operators.CompareString(itemKind, StringTable.aYH(), false) == 0 ||
                Operators.CompareString(itemKind, StringTable.aWD(), false) == 0 ||
                Operators.CompareString(itemKind, StringTable.aWK(), false) == 0)
            {
                text = item.Table().a() + StringTable.bDy() + item.Row(1).Br();
            }
            else
            {
                text = string.Empty;
            }

            return text;
        }

        private void LogTransaction(AccountDataSet.TransactionRow row)
        {
            string message = string.Format(StringTable.dFF(),
                GetDirectionName((RecordHelper.ReportSection)row.Amount), Math.Abs(row.Fee),
                row.Date.ToShortDateString(), row.d);
            logWriter.AppendLine(message);
            Progress.A(message);
        }

        private string GetDirectionName(RecordHelper.ReportSection section)
        {
            string name;
            if (section == RecordHelper.ReportSection.a)
            {
                name = StringTable.ur();
            }
            else
            {
                name = StringTable.uS();
            }

            return name;
        }

        private string BuildDescription(ITableSource item)
        {
            string description = null;
            string layoutKind = documents.Layout().u();
            if (Operators.CompareString(layoutKind, StringTable.dFf(), false) == 0 ||
                Operators.CompareString(layoutKind, StringTable.dFG(), false) == 0)
            {
                description = Conversions.ToString(documents.Layout().f(StringTable.dFh()))
                    .Trim();
            }
            else if (Operators.CompareString(layoutKind, StringTable.dFg(), false) == 0)
            {
                description = Conversions.ToString(documents.Lookup(StringTable.dFI())).Trim();
            }
            else if (Operators.CompareString(layoutKind, StringTable.dFH(), false) == 0)
            {
                description = string.Format(StringTable.bI(),
                    Conversions.ToString(documents.Lookup(StringTable.dFI()))
                        .Trim(),
                    RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(documents.Lookup(StringTable.dFi()), null,
                        StringTable.Bie(), new object[0], null, null, null)));
            }

            try
            {
                if (item.Table().h() >= 2 &&
                    Operators.CompareString(item.Table().a(new object[] { 2 }).BU(), StringTable.dFJ(), false) == 0)
                {
                    string comment = item.Row(2).Br();
                    if (comment.Length == 0)
                    {
                        comment = StringTable.dFj();
                    }

                    if (!string.IsNullOrEmpty(description))
                    {
                        description += string.Format(StringTable.BIU(), comment);
                    }
                    else
                    {
                        description = comment;
                    }
                }
            }
            catch (Exception ex)
            {
                log.Debug(ex.Message, ex);
            }

            return description;
        }
    }
}

namespace App.Storage
{
    [StandardModule]
    [ComVisible(true)]
    public sealed class HelpLauncher
    {
        private static BrowserController browserController = new BrowserController(StringTable.BBQ());
        private static ILog log =
            LogManager.GetLogger(typeof(HelpLauncher));
        public static void StoreDocumentFields(ManagerDataSet.ManagerRow manager)
        {
            if (!manager.IsColumn45Null())
            {
                SessionValues.CreateSession().Set(StringTable.BBq(), manager.Column45);
            }

            if (!manager.IsColumn46Null())
            {
                string value = manager.Column46;
                if (!string.IsNullOrEmpty(value))
                {
                    value = CommonHelpers.DecryptText(value);
                }

                SessionValues.CreateSession().Set(StringTable.BBR(), value);
            }
        }

        private static void ShowBrowser(string page)
        {
            WebBrowser probe = new WebBrowser();
            if (probe.Version.Major <= 9)
            {
                MessageBox.Show(StringTable.BBr(), StringTable.NJ(),
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }

            if (browserController.browser == null)
            {
                browserController.OpenBrowser(page);
                return;
            }

            if (browserController.browser.IsDisposed)
            {
                browserController.OpenBrowser(page);
                return;
            }

            browserController.browser.Show();
        }

        public static void ShowDocument(Guid procedureId, IStartable starter)
        {
            ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
            BankContactCollection.ContactRow contact =
                AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0];
            SessionValues.CreateSession().Clear();
            ManagerDataSet.ManagerRow manager = DebtorRepository2.B(procedure.A).A[0];
            StoreDocumentFields(manager);
            starter.Start();
            SessionValues.CreateSession().Set(StringTable.BBS(), contact.b);
            SessionValues.CreateSession().Set(StringTable.BBs(),
                TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03));
            ShowBrowser(StringTable.BBT());
        }

        public static void OpenDocumentFile(string fileName)
        {
            StringBuilder pathBuilder = new StringBuilder();
            pathBuilder.Append(AppConfig.k().FolderPath);
            pathBuilder.Append(StringTable.BBt());
            pathBuilder.Append(fileName);
            string path = pathBuilder.ToString();
            try
            {
                ShellHelper.OpenWithShell(path);
            }
            catch (Exception ex)
            {
                log.Error(Convert.ToString(StringTable.BBU()) + path, ex);
                Process.Start(StringTable.bR(), "\"" + path + "\"");
            }
        }

        public static void OpenFolder()
        {
            StringBuilder pathBuilder = new StringBuilder();
            pathBuilder.Append(AppConfig.k().FolderPath);
            try
            {
                ShellHelper.OpenWithShell(pathBuilder.ToString());
            }
            catch (Exception ex)
            {
                log.Error(Convert.ToString(StringTable.BBu()) + pathBuilder.ToString(), ex);
                Process.Start(StringTable.bR(), "\"" + pathBuilder.ToString() + "\"");
            }
        }
    }
}
