/*
 * Declares client contracts for the bankruptcy core: documents and signatures, forms, bulk
 * sending, cases, requests, lookups, state, validation, routing, scheduling, resolution and
 * filtering. Nearly every member takes or returns plain strings, so payload formats are left to
 * implementations. ICaseClient is the largest. It groups case lookup, paging, locking, journaling,
 * migration and marking. Several interfaces share member names such as GetName, GetLabel and
 * Reset.
 */
namespace Bankruptcy.Core {
    public interface IDocumentClient {
        string ReadSignature();
        void WriteSignature(string value);
        void ClearSignature();
        string ReadTimestamp();
        string Describe(string first, string second);
        string ReadText();
    }

    public interface IFormClient {
        string ReadVersion();
        string Configure(bool value);
        string ReadVersionInfo();
        void WriteText(string value);
        string ReadUnit(string value);
        bool IsUnit(string value);
        void SetVersion(string value);
    }

    public interface IBulkSender {
        void SendOne(string value);
        /// <summary>
        /// Takes exactly five strings, while SendOne takes one.
        /// </summary>
        void SendBatch(string first, string second, string third, string fourth, string fifth);
    }

    public interface ICaseClient {
        string GetCase(string id);
        void Refresh();
        string Close();
        string Open(string id);
        string FindCase(string id);
        string SearchCase(string id);
        string DeleteCase(string id);
        string Reload();
        string LoadCase(string id);
        bool HasCase(string id);
        /// <summary>
        /// Returns the count as a string, not a number.
        /// </summary>
        string GetCount();
        string Snapshot();
        string CreateCase(string id);
        string ListCases();
        string GetDetails();
        string ResetAll();
        string GetState();
        string SetState(string value);
        void MarkDirty(string id);
        /// <summary>
        /// Lock and Unlock act on one id, while IsLocked and ClearLocks take no id.
        /// </summary>
        void Lock(string id);
        void Unlock(string id);
        string GetTag(string id);
        string GetVersion();
        string GetLabel();
        string GetCaseByPair(string first, string second);
        string FindCaseByPair(string first, string second);
        string FindCaseWithin(string first, string second);
        string LoadCaseWithin(string first, string second);
        string GetGroup(string id);
        string GetCaseFiltered(string id, bool flag);
        string Flush();
        string GetAll();
        string GetGroups();
        void LinkCases(string first, string second);
        string GetHistory(string id);
        string GetHistoryAll();
        string GetHash(string id);
        string GetIdentifier(string id);
        void Rebuild();
        /// <summary>
        /// Paging takes a page number and a page size, both ints.
        /// </summary>
        string GetCasePage(int page, int size);
        void AddNote(string note);
        void SetActive(bool value);
        string GetIndex();
        string GetInfo();
        string GetJournal();
        void SetJournal(string value);
        void ApplyJournal(string value);
        string GetJournalEntry();
        string GetKey(string id);
        string GetKeyFor(string id);
        string GetKeys();
        bool HasKeys();
        bool IsLocked();
        string GetLink(string id);
        void ClearLocks();
        void Migrate();
        bool IsMigrated();
        string GetLabelFor(string id);
        void Mark(string id);
        bool CanMark(string id);
        bool HasName(string name);
        void Notify();
        void Normalize();
        bool IsNormalized(string id);
        void ConfigureCase(bool flag, string value);
        void CopyCase(string first, string second);
        void ObserveCase(string id);
    }

    public interface IItemClient {
        string GetName();
        string GetDescription();
    }

    public interface IRequestClient {
        string Send(string value);
        string Connect();
        string Post(string value);
        /// <summary>
        /// Connect and Disconnect return strings, while Ping returns nothing.
        /// </summary>
        string Disconnect();
        void Ping();
    }

    public interface IPayloadClient {
        string GetBody();
        string GetFooter();
        void WriteRecord(string first, string second, string third);
        void UpdateRecord(string first, string second, string third);
    }

    public interface ILookupClient {
        string Lookup(string key);
        bool Exists(string key);
        void Register(string key);
        string Resolve(string key);
    }

    public interface IStateClient {
        string GetStatus();
        string GetMode();
        void SetStatus(string value);
        void Reset();
    }

    public interface IValidatingClient {
        bool Validate(string value);
        string GetCode();
        string GetDisplayName();
        string GetSummary();
        string GetLabel();
        string GetTitle();
        string GetOrigin();
        bool IsReady();
        bool IsComplete();
    }

    /// <summary>
    /// Internal, so visible only inside this assembly. Unset is 0 and is the default.
    /// </summary>
    internal enum ClientMode {
        Unset = 0,
        Active = 1,
        Paused = 2,
    }

    public interface IRoutingClient {
        string GetRoute();
        string GetUrl();
        void SetRoute(string value);
    }

    public interface IScheduleClient {
        void Schedule(string value);
        string GetSchedule();
        string GetCalendar();
        string GetPeriod();
        /// <summary>
        /// Accepts any object, unlike the string-based Schedule.
        /// </summary>
        void ScheduleObject(object value);
        void ScheduleRange(string from, string to);
        void Remove(string value);
        void Reschedule(string value);
        void Cancel();
        void Unschedule(string value);
        /// <summary>
        /// A nullable bool, so null is a third answer besides true and false.
        /// </summary>
        bool? GetDeadlineFlag();
        bool IsActive();
    }

    public interface IClientInfo {
        string GetName();
        string GetLabel();
    }

    public interface IResolver {
        void Resolve(string value, bool flag);
        void SetFlag(bool value);
        bool IsResolved();
        void Acknowledge(string value);
        void Discard(string value);
        void Link(string first, string second);
        void Reset();
        void Track(string value, bool flag);
        string GetTarget();
        /// <summary>
        /// Same arguments as Resolve plus one extra string.
        /// </summary>
        void ResolveWith(string value, bool flag, string extra);
        void SetPair(bool first, bool second);
        string Describe(string value);
    }

    public interface INameProvider {
        /// <summary>
        /// INameProvider, INamedClient and IClientInfo each declare GetName. One public GetName
        /// method on a class satisfies all three unless they are implemented explicitly.
        /// </summary>
        string GetName();
    }

    public interface INamedClient {
        string GetName();
        string GetTitle();
    }

    public interface IFilterClient {
        string FilterBy(string value);
        string SortBy(string value);
        string Exclude(string value);
        string Include(string value);
        string Transform(string value);
        string GetFilter();
        void Apply(string value);
        bool Matches(string value);
        string DescribeFilter(string value);
        string FilterPair(string first, string second);
        string ClearFilter();
        /// <summary>
        /// Pairs a value with a bool, as Resolve and Track do in IResolver.
        /// </summary>
        string FilterFlag(string value, bool flag);
        bool IsEmpty();
        string Encode(string value);
        string GetDefault();
        string Decode(string value);
        void ClearAll();
    }
}
