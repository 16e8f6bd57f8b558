/*
 * Declares core contracts whose members mostly take and return plain strings, plus the ReportMode
 * enum. They cover validation, report reading, caching, text transformation, workflow steps,
 * record transfer, repositories, configuration, cursors, codecs and addresses. No interface here
 * fixes how values are encoded; each only names operations, so the meaning of a returned string
 * rests with the implementing class. Many of them follow the same shape of get, set, clear and
 * reset operations over string fields.
 */
namespace App.Core {
    /// <summary>
    /// A single pass-or-fail predicate over one string.
    /// </summary>
    public interface IValidator {
        bool IsValid(string value);
    }

    public interface IReportSource {
        string ReadValue();
        void Reset();
        string ReadValueFor(string key);
        void Clear();
        string ReadSummary();
        string ReadDetails();
    }

    public interface INotifier {
        void Send(string taskId);
    }

    public interface ICache {
        string FetchEntry();
        void Store(string value);
        void Remove(string key);
    }

    public interface ITransformer {
        string Encode(string value);
        string Decode(string value);
        /// <summary>
        /// IsSupported answers for a value without transforming it. Nothing in the interface
        /// requires calling it before Encode or Decode.
        /// </summary>
        bool IsSupported(string value);
        string Normalize(string value);
    }

    public interface IWorkflowStep {
        string ReadStatus();
        void Finish();
        string ReadLabel();
        string Prepare(string value);
        /// <summary>
        /// CanAdvance takes no argument, while Advance takes the value to advance with.
        /// </summary>
        bool CanAdvance();
        void Advance(string value);
        void Reset();
    }

    public interface IRecordTransfer {
        string ExportAll();
        /// <summary>
        /// The only member here with an int parameter: the index, passed alongside the key and
        /// value.
        /// </summary>
        string ImportRecord(int index, string key, string value);
        string MergeFields(string first, string second);
        string ConvertCode(string code);
        string DescribeRecord(string key);
        string DeleteRecord(string key);
        string ExportRecord(string key);
        /// <summary>
        /// LockRecord and UnlockRecord return nothing, unlike most members here, which return
        /// strings.
        /// </summary>
        void LockRecord(string key);
        string FormatRecord(string key);
        string BindRecord(string key, string value);
        string ArchiveRecord(string key, string first, string second);
        void UnlockRecord(string key);
    }

    public interface IRefreshable {
        string PullLatest();
        void Push(string value);
    }

    public interface IBatchWriter {
        void WriteBatch(string first, string second, string third);
    }

    public interface IJobRunner {
        string GetJobId();
        string FindJob(string key);
        string LookupJob(string key);
        void CancelJob(string key);
        void ScheduleJob(string first, string second, string third, string fourth);
        void StartJobs();
    }

    public interface IGenericRepository<T> {
        string GetAll();
        string GetLabel();
        string GetTitle();
        string GetById(string id);
        void Load();
        void Save();
        void Flush();
        void Recalculate();
        string GetSummary();
        void Archive();
        string GetDescription();
        void Commit();
        void Rollback();
        string Find(string key);
        bool Exists(string key);
        string GetKey();
    }

    /// <summary>
    /// Unset is 0, so an unassigned ReportMode reads as Unset rather than as an unnamed value.
    /// </summary>
    public enum ReportMode {
        Unset = 0,
        Basic = 1,
        Extended = 2,
        Custom = 3,
    }

    public interface IConfigurable {
        bool IsEnabled();
        /// <summary>
        /// The mode is exchanged as a string here, not as a ReportMode.
        /// </summary>
        string GetMode();
        string GetLabel();
        string Combine(string first, string second);
        string GetSuffix();
        void SetLabel(string value);
        void SetMode(string value);
        string Join(string first, string second);
        void Toggle();
        string GetPrefix();
        /// <summary>
        /// The only member of this interface that returns an int.
        /// </summary>
        int Count();
    }

    public interface INoteHolder {
        string GetNote();
        void SetNote(string value);
        void ClearNote();
    }

    public interface ICursorReader {
        string GetTitle();
        void SetTitle(string value);
        void SetTitleAt(string value, int index);
        void SetSubtitle(string value);
        void ClearSubtitle();
        void Reset();
        void Rewind();
        /// <summary>
        /// Seek and SetCursor both take an int position.
        /// </summary>
        void Seek(int position);
        void Close();
        void SetCursor(int position);
        bool IsOpen();
        string GetFooter();
    }

    public interface ITextCodec {
        string GetName();
        string GetCode();
        void SetName(string value);
        void SetCode(string value);
        void SetDescription(string value);
        void SetNotes(string value);
        string Translate(string value);
        string Normalize(string value);
        string Escape(string value);
        string Unescape(string value);
        void Clear();
        bool IsValidKey(string key);
        bool IsEmpty();
        void Sort();
        void Trim();
    }

    public interface IAliasHolder {
        string GetAlias();
        string GetKind();
        string GetOwner();
        void SetAlias(string value);
        void Lock();
        void Unlock();
    }

    public interface IHeaderFooter {
        string GetHeader();
        string GetTrailer();
        void Open();
        bool IsReady();
        void SetHeader(string value);
        void SetTrailer(string value);
        void Close();
        void Flush();
    }

    public interface IAddressResolver {
        string GetRegion();
        string GetCountry();
        string GetCity();
        /// <summary>
        /// Unlike setters elsewhere in these contracts, SetRegion and SetCountry return a string.
        /// </summary>
        string SetRegion(string value);
        string SetCountry(string value);
        /// <summary>
        /// Arguments run from region to city to street.
        /// </summary>
        string FormatAddress(string region, string city, string street);
        string LookupCity(string value);
        string FormatPair(string first, string second);
        string ResolveCode(string code);
        string ParseCode(string code);
        string NormalizeCode(string code);
        void Reset();
        bool IsKnownCode(string code);
        void Clear();
    }

    public interface INamedValue {
        void SetName(string value);
        string GetName();
        void Reset();
        string GetLabel();
    }

    public interface IValueProvider {
        string GetValue();
    }

    public interface IStagedItem<T> {
        string GetItem();
        void Advance();
        void Begin();
        void Prepare();
        void Commit();
        void SetItem(string value);
        string GetSnapshot();
        string GetStatus();
    }

    public interface IDocumentBody<T> {
        string GetHeadline();
        string GetBody();
        string GetFooter();
        string GetNotes();
        string GetSummary();
        void SetHeadline(string value);
        void Clear();
        string GetSignature();
        string GetReference();
        void SetBody(string value);
        string FormatHeadline(string value);
        string FormatNotes(string value);
        string FormatSummary(string value);
    }

    public interface IOrderedFields<T> {
        string GetFirst();
        string GetSecond();
        string GetThird();
        string GetFourth();
        void Reset();
        void SetFirst(string value);
        string GetFifth();
        string GetSixth();
    }
}
