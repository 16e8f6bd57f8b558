/*
 * Declares the service contracts a host uses to drive reports, archives, documents, queues, mail,
 * printing, templates, scheduling and dialogs. Almost every value passes as a string. Several
 * pairs move one text payload in each direction, such as SerializeModel with LoadModel and
 * SerializeHeir with ApplyHeirJson. Two interfaces are exposed to COM, and ILogSink is internal to
 * the assembly.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Core;

namespace App.Contracts
{
    public interface IReportWriter
    {
        string GetText1();
        string GetText2();
        void Run1();
        string GetText3();
        bool Check1(string value);
        void Run2();
        void SetText1(string value);
        void SetText2(string value);
        void Run3();
    }

    public interface IGenericReport<T>
    {
        string GetText1();
        string GetText2();
        void Run1();
        string GetText3();
        string Query1(string value);
        bool Check1(string value);
        string Query2(string value);
        void Run2();
    }

    public interface IFileArchive
    {
        void ArchiveFile(string value);
        void SetText1(string value);
        string GetText1();
        string GetText2();
        bool Check1(string first, string second, bool flag);
        void Run1();
        void Run2();
        void Run3();
        void SetText2(string value);
    }

    public interface IDocumentStore
    {
        bool Check1(string value);
        string GetDocumentName();
        void SetText1(string value);
        string GetText1();
        bool Check2();
        void Run1();
        void SetText2(string value);
        string GetText2();
        /// <summary>
        /// Query1's only argument is a bool, so any other input to it comes from state the
        /// implementation already holds.
        /// </summary>
        string Query1(bool flag);
        void SetNumber1(int value);
    }

    public interface IQueueWorker
    {
        void Run1();
        void Run2();
        /// <summary>
        /// RunQueue, like the Run members around it, takes and returns nothing. Through this
        /// interface, its effect can be observed only via Check1, Check2 and the GetText members.
        /// </summary>
        void RunQueue();
        void Run3();
        void Run4();
        bool Check1();
        bool Check2();
        string GetText1();
        string GetText2();
    }

    public interface IUserProfile
    {
        string GetText1();
        string Query1(string value);
        string Query2(string value);
        string Query3(int value);
        string Query4(string first, string second);
    }

    /// <summary>
    /// Internal, so only code in this assembly, or in assemblies granted access to its internals,
    /// can name or implement ILogSink.
    /// </summary>
    internal interface ILogSink
    {
        string GetText1();
        string SerializeOptions();
        void LoadAddress(string value);
        void StartJobs();
    }

    public interface IAuditTrail
    {
        void SetText1(string value);
        void SetText2(string value);
        bool Check1(string value);
        void Apply1(string first, string second);
    }

    /// <summary>
    /// COM-visible with the default interface type. Reordering or inserting members shifts the
    /// slots that early-bound COM clients compiled against, so add new members only at the end.
    /// </summary>
    [ComVisible(true)]
    public interface IComReport
    {
        string GetText1();
        bool Check1();
        string GetText2();
        void SetText1(string value);
        string GetText3();
        string GetText4();
        string GetText5();
        string GetText6();
    }

    public interface IRequestBroker
    {
        string GetText1();
        string RequestSession(string value);
        void SetText1(string value);
        void Run1();
        void SetText2(string value);
        string Query1(string first, string second);
        string Query2(string value);
        string Query3(string first, string second, string third);
        string GetText2();
        string GetText3();
        void SetText3(string value);
        string GetText4();
        string Query4(string first, string second);
        string Query5(string first, string second, string third);
        void Run2();
        bool Check1(string value);
        void SetText4(string value);
        bool Check2();
        void Run3();
        void SetText5(string value);
        string GetText5();
        string GetText6();
        bool Check3(string value);
        bool Check4(string value);
        bool Check5(string value);
        bool Check6(string value);
        bool Check7();
        string GetText7();
    }

    public interface ISessionToken
    {
        /// <summary>
        /// GetTokenValue returns nothing, so a caller cannot receive a value from this call itself.
        /// GetText1 is the only string-returning member of this interface.
        /// </summary>
        void GetTokenValue();
        string GetText1();
    }

    public interface IAddressBook
    {
        string GetText1();
        string GetText2();
        void SetText1(string value);
        string GetText3();
        string GetText4();
        void Run1();
        bool Check1(string value, bool flag);
        bool Check2(string value, bool flag, string extra);
        /// <summary>
        /// Omitting index passes -1. Because the default is baked into each caller at compile time,
        /// changing it requires rebuilding the callers.
        /// </summary>
        void SetText2(string value, int index = -1);
        /// <summary>
        /// Check3 is Check4 with a trailing extra string. In both, the two bool flags come after
        /// both strings rather than after each one.
        /// </summary>
        bool Check3(string first, string second, bool firstFlag, bool secondFlag, string extra);
        bool Check4(string first, string second, bool firstFlag, bool secondFlag);
        void SetText3(string value);
        void SetText4(string value);
        string Query1(string value);
        string GetText5();
        void Run2();
        void Run3();
        string Query2(string value);
        bool Check5();
    }

    public interface ISchedule
    {
        string Query1(string value);
        bool Check1();
        void Run1();
        void Run2();
        void Run3();
        void Run4();
        string GetText1();
        void SetText1(string value);
        string GetText2();
        string GetText3();
        void Run5();
        void Run6();
        string Query2(string value);
        void Run7();
    }

    public interface ITemplateEngine
    {
        void SetText1(string value);
        string GetText1();
        string GetText2();
        string GetText3();
        string GetText4();
        void SetText2(string value);
        void Apply1(string first, string second);
        void SetText3(string value);
        void SetText4(string value);
        void SetText5(string value);
        string Query1(string value);
        /// <summary>
        /// SetText6 has the same optional index, defaulting to -1, as IAddressBook.SetText2.
        /// </summary>
        void SetText6(string value, int index = -1);
        string Query2(string value);
        void SetText7(string value);
        void Run1();
        string Query3(string value);
        string Query4(string value);
        string GetText5();
        string Query5(string value);
        string GetText6();
        /// <summary>
        /// When omitted, Query6's flag is false.
        /// </summary>
        string Query6(string value, bool flag = false);
        string Query7(string value);
        string GetText7();
        string Query8(string value);
        /// <summary>
        /// Apply2 takes three strings, then two flags, then an extra string that defaults to an
        /// empty string rather than null.
        /// </summary>
        void Apply2(string first, string second, string third, bool firstFlag, bool secondFlag, string extra = "");
        bool Check1(string value);
        string GetText8();
        void SetText8(string value);
        bool Check2(string value);
        void Run2();
        void Run3();
        void Run4();
        void SetText9(string value);
        string Query9(string value);
        string Query10(string first, string second);
        string Query11(string value);
        bool Check3();
    }

    /// <summary>
    /// SerializeModel produces a string and LoadModel consumes one. A round trip works only if
    /// LoadModel reads back the format that SerializeModel writes.
    /// </summary>
    public interface IReminderService
    {
        string SerializeModel();
        void LoadModel(string value);
    }

    public interface IConfigReader
    {
        /// <summary>
        /// second is optional and null when omitted, so implementations must handle a call with a
        /// single argument.
        /// </summary>
        string ReadConfig(string first, string second = null);
        string SerializeSearchSettings();
    }

    public interface IMailer
    {
        string SendMail(int first, int second);
        string Query1(string value);
        string Query2(bool flag);
        void Run1();
        void Run2();
    }

    public interface ICacheIndex
    {
        string GetText1();
        string Query1(string value);
        void Run1();
    }

    /// <summary>
    /// InterfaceIsDual exposes these members in two ways: through IDispatch for late-bound clients,
    /// such as scripts that call by name, and through a vtable for early-bound clients that call by
    /// slot.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IExportHandler
    {
        string GetText1();
        void Apply1(string first, string second);
        void SetText1(string value);
    }

    public interface IPrinterSetup
    {
        string GetText1();
        string GetText2();
        string Query1(string value);
        string Query2(string value);
        void Run1();
        string Query3(string value);
        string GetText3();
        /// <summary>
        /// Apply1 takes two ints. Apply2 and Apply3 take the same two ints plus a text, so those
        /// two differ only by name.
        /// </summary>
        void Apply1(int first, int second);
        void Apply2(int first, int second, string text);
        void Apply3(int first, int second, string text);
    }

    public interface IAttachmentStore
    {
        string GetText1();
        void SetText1(string value);
        void Run1();
        string GetText2();
        string GetText3();
        bool Check1();
        void Apply1(string first, string second);
        string GetText4();
        void Run2();
    }

    public interface IClientRegistry
    {
        /// <summary>
        /// SerializeHeir hands a string out and ApplyHeirJson takes JSON in. They work as an
        /// export/import pair only if SerializeHeir emits JSON that ApplyHeirJson accepts.
        /// </summary>
        string SerializeHeir();
        void ApplyHeirJson(string json);
        string EditAddress(string value);
    }

    /// <summary>
    /// Nine of the thirteen members begin with Start. SaveSpouseAndClose, CancelAndClose and
    /// StartActionRun return nothing, and every other member returns a string.
    /// </summary>
    public interface IPayloadReader
    {
        string ReadPayload();
        void SaveSpouseAndClose(string value);
        string StartAddressEdit(string value);
        void CancelAndClose();
        string StartValidation(string value);
        string StartMessageBox(string value);
        string StartCardRead();
        /// <summary>
        /// StartDecodedCheck, StartDecodedText and StartConditionalCheck share one shape, two
        /// strings in and a string out, so the compiler cannot detect a swap between them.
        /// </summary>
        string StartDecodedCheck(string first, string second);
        string StartDecodedText(string first, string second);
        string StartConditionalCheck(string first, string second);
        string StartCheck(string value);
        void StartActionRun(string value);
        string SerializeEmptyResult();
    }

    public interface ITaskScheduler
    {
        string GetText1();
        string Query1(string value);
        string Query2(string value, bool flag);
        string Query3(string value);
        string Query4(string value);
        string Query5(string value);
        string Query6(string value);
        string Query7(string value);
        string GetText2();
        string GetText3();
        string Query8(string value);
        string Query9(string value, bool flag);
        void SetText1(string value);
        string GetText4();
    }

    /// <summary>
    /// LookupDirectory is the only member that takes arguments; the other three take nothing and
    /// return a string.
    /// </summary>
    public interface IDirectoryLookup
    {
        string Export();
        string GetTitle();
        string SerializeEntries();
        string LookupDirectory(string first, string second);
    }

    public interface IDialogHost
    {
        void SetText1(string value);
        void Show(DocumentMeta document);
        void Run1();
        void Run2();
        void SetText2(string value);
        /// <summary>
        /// GetOwnerWindow returns an IWin32Window, the type that WinForms accepts as an owner in
        /// Form.ShowDialog and MessageBox.Show, so dialogs can be parented to the host window.
        /// </summary>
        IWin32Window GetOwnerWindow();
    }

    public interface IChangeNotifier
    {
        void NotifyChanged(string value);
    }

    public interface IStateMachine
    {
        /// <summary>
        /// GetState returns the state as a string, so checks against it are string comparisons with
        /// no compile-time list of valid states.
        /// </summary>
        string GetState();
        string GetText1();
        string Query1(string value);
        string GetText2();
        string GetText3();
        void Run1();
        void SetText1(string value);
        string Query2(string value);
    }
}
