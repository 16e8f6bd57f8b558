/*
 * Declares service contracts for code catalogs, record and item searches, background task control,
 * main-window views and property-exposure uploads. IMainView, IAsyncReporter and IItemSet form a
 * cycle: a view is shown with a reporter, a form and an item set, and the item set in turn holds
 * views. Several methods declare default values, so callers may omit limits, pages, filters and
 * references.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using gartaro.datamart;

namespace App.Bridge {
    public interface ICodeCatalog {
        /// <summary>
        /// A caller that omits limit passes 0; FindCodesByParent has the same default.
        /// </summary>
        global::Addresses.DetailedRecord[] FindCodes(string code, int limit = 0);
        global::Addresses.DetailedRecord[] ReadLastSequence();
        global::Addresses.DetailedRecord[] FindCodesByParent(string code, string parentType, int limit = 0);
        Dictionary<string, global::App.Calendar.Refresh.RecordWithOwner> MapByKeys(string[] keys);
        /// <summary>
        /// Five strings are required; rank and extra default to null when omitted.
        /// </summary>
        bool Validate(string first, string second, string third, string fourth, string fifth, string rank = null, string extra = null);
        ContactResult Lookup(string first, string second, string third, string fourth);
    }

    public interface IBackgroundRunner {
        void Start();
        void Stop();
        void Execute(global::OBVEVO.Domain.BackgroundTasks.BackgroundTasksInfo info);
    }

    public interface IFqsResolver {
        global::App.Calendar.Refresh.StatusResult LoadRecord(string id);
        global::App.Calendar.Refresh.SubmissionResult ResolveRecord(string id, SubmissionDetails details, string reference = null);

        global::App.Browser.ValidatedClientBase.ApiResult FindFqs(string id, SubmissionDetails details);
        global::App.Browser.ValidatedClientBase.ApiResult FindFqsByName(string id, string name);
        global::App.Browser.ValidatedClientBase.ApiResult LoadFqs(string id, string name);
    }

    public interface IRecordSearch {
        global::App.Browser.StringMapEnvelope Search(int page = 0, string filter = null);
    }

    public interface IPagedQuery {
        /// <summary>
        /// Calling GetPage() with no arguments passes offset 0 and count 200.
        /// </summary>
        UserProfile[] GetPage(int offset = 0, int count = 200);
    }

    public interface IItemSearch {
        List<LookupResult> SearchItems(string query);
    }

    public interface IObjectLookup {
        /// <summary>
        /// Returns an IEnumerator rather than an IEnumerable, so callers step through it with
        /// MoveNext instead of foreach.
        /// </summary>
        IEnumerator<ОбъектКМ_для_экспозиции_digest> EnumerateObjects(Процедура_над_должником procedure);
        ОбъектКМ_для_экспозиции FindObject(Процедура_над_должником procedure, string id);
    }

    /// <summary>
    /// ComVisible(true) exposes this interface to COM clients as well as to .NET code.
    /// </summary>
    [ComVisible(true)]
    public interface IMainView {
        Form Window { get; }
        IAsyncReporter Presenter { get; }
        IItemSet ItemSet { get; }
        string Title { get; }
        string Subtitle { get; }
        string Key { get; }
        string Label { get; }
        Uri Link { get; }
        IEnumerable<Uri> Links { get; }

        /// <summary>
        /// The mgr, form and task passed here have the same types as the Presenter, Window and
        /// ItemSet properties.
        /// </summary>
        void Show(IAsyncReporter mgr, Form form, IItemSet task);

        void Refresh();
    }

    public interface IAsyncReporter {
        void Notify(string dbRootUrl);
        Task<string> RequestAsync(string dbRootUrl);
        void Report(Task task, string dbRootUrl);
        void Track(Task task, string dbRootUrl);
    }

    public interface IItemSet {
        Guid Id { get; }
        /// <summary>
        /// Items can be assigned directly, while LoadItems also produces a sequence of views.
        /// </summary>
        IEnumerable<IMainView> Items { get; set; }

        IEnumerable<IMainView> LoadItems();
    }

    public interface IExposureDataSink {
        void Save(Данные_вкладки_экспозиция_объекта_КМ data);
        void SaveBatch(Данные_вкладки_экспозиция_объекта_КМ data);
    }

    public interface IExposureService {
        List<ExposureRecipientPro> GetExposureRecipients();
        /// <summary>
        /// Omitting the trailing arguments passes a null filter and a limit of 100.
        /// </summary>
        Имущество_для_экспозиции_digest GetPropertyDigest(Процедура_над_должником procedure, string filter = null, int limit = 100);
        global::gartaro.datamart.Client.BaseResponse UploadProperty(string procedureId, Имущество_для_экспозиции property);
        void UploadDocument(string procedureId, Документ_для_экспозиции_на_загрузку document);
        void AttachFiles(string procedureId, string propertyId, List<string> files);
    }
}
