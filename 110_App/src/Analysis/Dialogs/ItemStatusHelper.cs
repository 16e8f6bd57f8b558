/*
 * Wraps one creditor-meeting record: the first row of a MeetingDataSet, whose MeetingJson and
 * AbsenteeJson columns are deserialized into _meeting and _absenteeMeetingResult. Getters read
 * those objects or the row. Date setters write the row, copy the value into _meeting and
 * re-serialize it into MeetingJson, so the row and the JSON stay in step. AllParticipants resets
 * and accumulates four claim totals, and AddParticipantToList and AddGroupClaimToTree then divide
 * by them for vote shares, so the totals must be computed before the lists are built. Text
 * builders assemble notice and result messages from StringTable fragments, and the save methods
 * pass the dataset and procedure references to the data services.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using GARTARO.EFRSB.DB.Datasets;
using Newtonsoft.Json;
using log4net;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.Declension;
using App.DocumentScanning;
using App.Resources;
using App.Data4;
using App.Messages;
using App.Shared;
using App.Core2;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Efrsb.Messages;
using AmaCore;
using PersonalPropertyReports;
using CreditorMeetingRow = DataSync.MeetingDataSet.CreditorMeetingRow;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using ManagerRow = CreditorRegistry.ManagerDataSet.ManagerRow;
using DebtorRow = DataSync.DebtorTable.DebtorRow;
using OwnershipType2 = App.Data4.RecordHelper.OwnershipType2;
using VoteResult2 = App.Data4.RecordHelper.VoteResult2;
using BulletinDraft = AppointmentSync.BulletinRepository.BulletinDraft;
using CreditorListRow = CreditorRegistry.CreditorListDataSet.CreditorListRow;
using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;

namespace Analysis.Dialogs
{
    /// <summary>
    /// BuildTable gives the TableSource base the live Meetings table. Every accessor in the class
    /// works on that table's first row through MeetingRow, so a dataset that holds several rows is
    /// only ever read and edited at index zero.
    /// </summary>
    public class ItemStatusHelper : TableSource
    {
        /// <summary>
        /// Настройки сериализации/десериализации
        /// </summary>
        public static JsonSerializerSettings SerializerSettings = new JsonSerializerSettings
        {
            DateFormatString = StringTable.JsonDateFormat(),
            Culture = System.Globalization.CultureInfo.InvariantCulture
        };
        /// <summary>
        /// Assigned only in the parameterless constructor. Every other constructor reaches it,
        /// either directly or through the MeetingDataSet constructor, so the logger is set on any
        /// instance.
        /// </summary>
        protected ILog log;
        /* Таблица для временного хранения данных о собрании кредиторов               */
        private readonly MeetingDataSet meetings;
        /********************************************/
        /* Свойства для десериализации из реестра. */
        /********************************************/
        private Meeting _meeting;
        /// <summary>
        /// Parsed absentee (written) voting result. AbsenteeDate, AbsenteeBegin, AbsenteeEnd and
        /// AbsenteeAddress read it through null-conditional access, so a missing result gives a
        /// default date or an empty address rather than an exception.
        /// </summary>
        private AbsenteeMeetingResult _absenteeMeetingResult;
        /// <summary>
        /// Demand dataset cache filled lazily by GetDemandRow. While it is non-null, no further
        /// lookup happens, even if the meeting type or id changes afterwards. SetDemandData can
        /// replace it or clear it with null to force a reload.
        /// </summary>
        private EfrsbDemandDS managerEfrsbDemandDS;
        /// <summary>
        /// Second demand cache, filled by GetAlternateDemandRow with the alternate message type,
        /// which MapMeetingStatus receives as true. It is kept separately, so the two lookups never
        /// overwrite each other.
        /// </summary>
        private EfrsbDemandDS creditorEfrsbDemandDS;

        /***************************/
        /* Конструкторы */
        /***************************/
        public ItemStatusHelper(Guid id) : this()
        {
            // Replaces the one-row dataset that this() built with the stored meeting for this id.
            // When nothing is found, the table is empty and _meeting keeps whatever the
            // parameterless constructor parsed, so accessors that dereference MeetingRow must not
            // be used then.
            meetings = BulletinRepository.FetchByMeeting(id);
            if (meetings.Meetings.Count > 0)
            {
                // Both JSON columns are parsed, so the getters that read _meeting and
                // _absenteeMeetingResult reflect the loaded row rather than the placeholder row.
                DeserializeMeeting(MeetingRow.MeetingJson);
                DeserializeAbsenteeResult(MeetingRow.AbsenteeJson);
            }
        }

        /// <summary>
        /// Looks up the meeting through its first agenda entry for the given id and meeting type,
        /// then defers to the MeetingDataSet constructor. A call with only a Guid binds to the
        /// single-parameter overload instead, because that overload is the exact match.
        /// </summary>
        public ItemStatusHelper(Guid id, ProcedureStage meetingType = ProcedureStage.Stage0) : this(BulletinRepository.FetchByFirstAgenda(id, meetingType))
        {
        }

        /// <summary>
        /// Same flow as the Guid overload, but the lookup key is the procedure row. Stage0 is the
        /// default meeting type.
        /// </summary>
        public ItemStatusHelper(ManagerProcedureRow procedure, ProcedureStage meetingType = ProcedureStage.Stage0) : this(BulletinRepository.FetchByAgendaItem(procedure, meetingType))
        {
        }

        /// <summary>
        /// Adopts the caller's dataset itself rather than a copy, so edits made here are visible to
        /// the caller and are saved by SaveDataSet.
        /// </summary>
        public ItemStatusHelper(MeetingDataSet meetings) : this()
        {
            // A null dataset keeps the default one-row dataset from this(). Only MeetingJson is
            // re-parsed here, so _absenteeMeetingResult stays as parsed from the default row until
            // AbsenteeDate or SetSerializedAbsentee refreshes it.
            if (meetings != null)
            {
                this.meetings = meetings;
                DeserializeMeeting(MeetingRow.MeetingJson);
            }
        }
        /* Конструктор */
        public ItemStatusHelper(CreditorMeetingRow meetingsRow) : this()
        {
            /* Заполнить поля класса данными из строки */
            meetings = new MeetingDataSet();
            // ImportRow copies the row into a fresh table, so changes made through this helper do
            // not reach the table that meetingsRow belongs to until the dataset is saved.
            meetings.Meetings.ImportRow(meetingsRow);
            // The absentee JSON of the imported row is not parsed here. AbsenteeDate re-parses it
            // on demand when the absentee result column is set and the meeting is flagged
            // absentee.
            DeserializeMeeting(MeetingRow.MeetingJson);
        }
        /* Конструктор */
        public ItemStatusHelper()
        {
            // Every constructor chains here, so each instance starts with a dataset that holds
            // exactly one new row before any other constructor replaces it.
            log = LogManager.GetLogger(typeof(ItemStatusHelper));
            meetings = new MeetingDataSet();
            meetings.Meetings.AddMeetingsRow(BulletinRepository.NewBulletinRow(meetings));
            // A new meeting starts as not completed, incomplete and not archived. LoadMeeting
            // later overwrites the first two from the JSON status.
            MeetingRow.IsCompleted = false;
            MeetingRow.IsIncomplete = true;
            MeetingRow.IsArchived = false;

            // Clearing the date columns marks them unset. MeetingDate() checks IsMeetingDateNull
            // and returns default(DateTime) in that case, while the other date getters read their
            // typed columns with no such check.
            MeetingRow.SetMeetingDateNull();
            MeetingRow.SetBeginAcquaintanceNull();
            MeetingRow.SetEndAcquaintanceNull();
            MeetingRow.SetBeginRegistrationNull();
            MeetingRow.SetEndRegistrationNull();
            MeetingRow.SetPublicationDateNull();
            MeetingRow.SetResultsDateNull();
            // Parses whatever JSON the new row starts with. The resulting _meeting depends on what
            // NewBulletinRow puts into MeetingJson and AbsenteeJson.
            DeserializeMeeting(MeetingRow.MeetingJson);
            DeserializeAbsenteeResult(MeetingRow.AbsenteeJson);
        }
        /******************/
        /* Функции доступа */
        /******************/

        /* Строка собрания кредиторов */
        private CreditorMeetingRow MeetingRow
        {
            // Every accessor goes through this property, so all reads and writes hit the same
            // first row. Callers must make sure a row exists before they use accessors that
            // dereference it without a check.
            get
            {
                // Null only when the dataset itself is null. An empty Meetings table also yields
                // null, because FirstOrDefault returns the default for an empty sequence.
                if (meetings == null) return null;
                return meetings.Meetings.FirstOrDefault();
            }
        }

        /// <summary>
        /// Returns the live row, not a copy. Edits made through it are picked up by the next
        /// SaveDataSet or SaveMeeting.
        /// </summary>
        public CreditorMeetingRow CurrentRow()
        {
            return MeetingRow;
        }

        /// <summary>
        /// Returns the cached primary demand dataset, which may be null until GetDemandRow or
        /// SetDemandData fills it.
        /// </summary>
        public EfrsbDemandDS DemandData()
        {
            return managerEfrsbDemandDS;
        }

        public void SetDemandData(EfrsbDemandDS ds)
        {
            managerEfrsbDemandDS = ds;
        }

        /// <summary>
        /// Counterpart of DemandData for the alternate message type. It is null until
        /// GetAlternateDemandRow or SetAlternateDemandData fills it.
        /// </summary>
        public EfrsbDemandDS AlternateDemandData()
        {
            return creditorEfrsbDemandDS;
        }

        public void SetAlternateDemandData(EfrsbDemandDS ds)
        {
            creditorEfrsbDemandDS = ds;
        }

        /* ID собрания кредиторов */
        public Guid MeetingId()
        {
            // Requires a row. The value is also the key that SaveMeeting and UpdateLinkedId use to
            // find demands, appointment links and procedure references.
            return MeetingRow.Id;
        }

        public bool IsCompleted()
        {
            return MeetingRow.IsCompleted;
        }

        public bool IsIncomplete()
        {
            return MeetingRow.IsIncomplete;
        }

        public bool IsFirstMeeting()
        {
            return MeetingRow.IsFirstMeeting;
        }

        public bool IsRepeatedMeeting()
        {
            return MeetingRow.IsRepeatedMeeting;
        }

        /* Инициаторы собрания */
        public string Notes()
        {
            // The Initiators column holds a JSON array of MeetingInitiator. GetInitiatorsLine and
            // GetInitiatorsNames deserialize it, and a DBNull column comes back as null here so
            // those methods skip initiator text.
            if (MeetingRow.IsInitiatorsNull()) return null;
            return MeetingRow.Initiators;
        }

        public void SetNotes(string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                MeetingRow.SetInitiatorsNull();
            }
            MeetingRow.Initiators = value;
        }
        /* Свойства собрания */
        public string SerializedMeeting()
        {
            // Returns null instead of touching the row when the table is empty or the column is
            // DBNull, so callers can test for a stored meeting.
            if (meetings.Meetings.Count == 0 || MeetingRow.IsMeetingJsonNull()) return null;
            return MeetingRow.MeetingJson;
        }

        /// <summary>
        /// Applies an incoming meeting JSON. The value is parsed into _meeting, the dates and flags
        /// are pushed into the row through the setters, and then the original string is stored.
        /// _meeting must parse to a non-null object, because its fields are read straight away.
        /// </summary>
        public void LoadMeeting(string value)
        {
            DeserializeMeeting(value);
            /* Заполнение свойств класса полученными данными */
            SetMeetingDate(_meeting.MeetingDate);
            // Stage3 meetings skip the acquaintance period. Their row keeps whatever acquaintance
            // values it already held.
            if (MeetingType() != ProcedureStage.Stage3)
            {
                SetBeginAcquaintance(_meeting.BeginAcquaintance);
                SetEndAcquaintance(_meeting.EndAcquaintance);
            }
            SetBeginRegistration(_meeting.BeginRegistration);
            SetEndRegistration(_meeting.EndRegistration);
            // Status flags go straight into the row and are not re-serialized. MeetingJson is
            // overwritten with the caller's text a few steps later anyway.
            MeetingRow.IsCompleted = _meeting.Status.IsCompleted;
            MeetingRow.IsIncomplete = _meeting.Status.IsIncomplited;
            MeetingRow.IsFirstMeeting = _meeting.FirstMeeting;
            MeetingRow.IsRepeatedMeeting = _meeting.IsRepeatedMeeting;
            // The absentee result is re-parsed from the row only when its column holds data and
            // the meeting is flagged absentee. Otherwise the previously parsed result is kept.
            if (!MeetingRow.IsAbsenteeResultNull() && IsAbsenteeRegistered())
                DeserializeAbsenteeResult(MeetingRow.AbsenteeJson);
            /* Уникальный идентификатор собрания */
            Guid id = _meeting.Id;
            // The row id follows the id inside the JSON. It is assigned only when the two differ.
            if (MeetingRow.Id != id) MeetingRow.Id = id;
            // Each setter above has already re-serialized _meeting into MeetingJson. This final
            // assignment replaces that text with the caller's exact string, so the stored JSON is
            // the input, not a re-serialization.
            MeetingRow.MeetingJson = value;
        }
        /* Результаты заочного собрания */
        public string SerializedAbsentee()
        {
            // Like SerializedMeeting, this returns null for an empty table or a DBNull column
            // instead of reading the row.
            if (meetings.Meetings.Count == 0 || MeetingRow.IsAbsenteeJsonNull()) return null;
            return MeetingRow.AbsenteeJson;
        }

        public void SetSerializedAbsentee(string value)
        {
            // Parsing comes first. If JsonConvert throws on malformed text, the column keeps its
            // previous value, because the assignment below never runs.
            DeserializeAbsenteeResult(value);
            MeetingRow.AbsenteeJson = value;
        }
        /* Номер сообщения EFRSB о результатах */
        public string ResultsNumberMessage()
        {
            // Unlike NumberMessage, this dereferences _meeting directly, so it requires parsed
            // meeting data.
            return _meeting.ResultsNumberMessageEFRSB;
        }
        /* Дата сообщения EFRSB о результатах */
        public string ResultsPublicationDate()
        {
            // A missing date gives null. A present one is formatted as a date only, in the current
            // culture's short date pattern.
            DateTime? changeDate = _meeting.ResultsPublicationDateEFRSB;
            if (!changeDate.HasValue) return null;
            return changeDate.GetValueOrDefault().ToShortDateString();
        }
        /* Дата сообщения о собрании EFRSB */
        public string PublicationDate()
        {
            DateTime? changeDate = _meeting.PublicationDateEFRSB;
            if (!changeDate.HasValue) return null;
            return changeDate.GetValueOrDefault().ToShortDateString();
        }
        /* Данные была опубликовано в : номер газеты*/
        public string NewspaperNumber()
        {
            // Returns the stored text as is, possibly null.
            return _meeting.NewspaperNumber;
        }
        /* Данные была опубликовано в : номер объявления*/
        public string NewspaperAdNumber()
        {
            return _meeting.NewspaperAdNumber;
        }
        /* Данные было опубликовано в */
        public string CommersantPublicDate()
        {
            // Same formatting as PublicationDate: null when no date is stored, otherwise the short
            // date in the current culture.
            DateTime? changeDate = _meeting.CommersantPublicDate;
            if (!changeDate.HasValue) return null;
            return changeDate.GetValueOrDefault().ToShortDateString();
        }
        /* Номер сообщения EFRSB о собрании*/
        public string NumberMessage()
        {
            // The null-conditional access returns null when no meeting JSON has been parsed,
            // instead of throwing.
            return _meeting?.NumberMessageEFRSB;
        }
        /* Дата собрания */
        public DateTime MeetingDate()
        {
            // Falls back to default(DateTime), which is midnight on 1 January of year 1, when
            // there is no row or the column is null. The message builders then print that date and
            // the time 0:00.
            if (meetings.Meetings.Count != 0 && MeetingRow != null && !MeetingRow.IsMeetingDateNull()) return MeetingRow.MeetingDate;
            return new DateTime();
        }

        /// <summary>
        /// The row gets the value first, then _meeting copies it back from the row, then
        /// MeetingJson is rewritten with the shared SerializerSettings (invariant culture and the
        /// StringTable date format). After each call, the row column, the object and the JSON
        /// agree. Requires a non-null _meeting.
        /// </summary>
        public void SetMeetingDate(DateTime value)
        {
            MeetingRow.MeetingDate = value;
            _meeting.MeetingDate = MeetingRow.MeetingDate;
            MeetingRow.MeetingJson = JsonConvert.SerializeObject(_meeting, SerializerSettings);
        }
        /* Начало ознакомления */
        public DateTime BeginAcquaintance()
        {
            // Reads the typed column directly, with no null check. Unlike MeetingDate(), this
            // getter does not fall back to a default.
            return MeetingRow.BeginAcquaintance;
        }

        /// <summary>
        /// Same three-step write as SetMeetingDate: row, then _meeting, then a re-serialized
        /// MeetingJson.
        /// </summary>
        public void SetBeginAcquaintance(DateTime value)
        {
            MeetingRow.BeginAcquaintance = value;
            _meeting.BeginAcquaintance = MeetingRow.BeginAcquaintance;
            MeetingRow.MeetingJson = JsonConvert.SerializeObject(_meeting, SerializerSettings);
        }
        /* Конец ознакомления */
        public DateTime EndAcquaintance()
        {
            return MeetingRow.EndAcquaintance;
        }

        /// <summary>
        /// Like the other date setters, this keeps the row column, _meeting and MeetingJson equal
        /// after each call.
        /// </summary>
        public void SetEndAcquaintance(DateTime value)
        {
            MeetingRow.EndAcquaintance = value;
            _meeting.EndAcquaintance = MeetingRow.EndAcquaintance;
            MeetingRow.MeetingJson = JsonConvert.SerializeObject(_meeting, SerializerSettings);
        }
        /* Начало регистрации */
        public DateTime BeginRegistration()
        {
            return MeetingRow.BeginRegistration;
        }

        /// <summary>
        /// The value passes through the row before reaching _meeting, so any conversion the column
        /// applies is also what gets serialized.
        /// </summary>
        public void SetBeginRegistration(DateTime value)
        {
            MeetingRow.BeginRegistration = value;
            _meeting.BeginRegistration = MeetingRow.BeginRegistration;
            MeetingRow.MeetingJson = JsonConvert.SerializeObject(_meeting, SerializerSettings);
        }
        /* Окончание регистрации */
        public DateTime EndRegistration()
        {
            return MeetingRow.EndRegistration;
        }

        /// <summary>
        /// Serializes the whole _meeting object each time, so any other unsaved change to _meeting,
        /// such as list numbers written by GetQuestions, also lands in MeetingJson.
        /// </summary>
        public void SetEndRegistration(DateTime value)
        {
            MeetingRow.EndRegistration = value;
            _meeting.EndRegistration = MeetingRow.EndRegistration;
            MeetingRow.MeetingJson = JsonConvert.SerializeObject(_meeting, SerializerSettings);
        }
        /* Дата заочного собрания*/
        public DateTime AbsenteeDate()
        {
            // Re-parses the absentee JSON on every call when the flags allow. A row edited after
            // construction is therefore reflected; otherwise the cached object is used.
            if (!MeetingRow.IsAbsenteeResultNull() && IsAbsenteeRegistered())
                DeserializeAbsenteeResult(MeetingRow.AbsenteeJson);
            // Gives default(DateTime) when there is no absentee result, so the absent-meeting
            // texts print that date rather than fail.
            return _absenteeMeetingResult?.Date ?? new DateTime();
        }
        /* Начало заочного собрания*/
        public DateTime AbsenteeBegin()
        {
            // GetValueOrDefault turns a missing result or a missing Begin into default(DateTime).
            // The message builders then print hour 0 and minute 00.
            DateTime? changeDate = _absenteeMeetingResult?.Begin;
            return changeDate.GetValueOrDefault();
        }
        /* Окончание заочного собрания*/
        public DateTime AbsenteeEnd()
        {
            // Same fallback as AbsenteeBegin: a missing result or a missing End gives
            // default(DateTime).
            DateTime? changeDate = _absenteeMeetingResult?.End;
            return changeDate.GetValueOrDefault();
        }

        /* ID процедуры, к которой относится собрание */
        public Guid ManagerId()
        {
            // Returns the row's ManProcId. Every participant and creditor row built in this class
            // stores this value, and it is the key for the demand lookups and UpdateLinkedId.
            return MeetingRow.ManProcId;
        }

        public void SetManagerId(Guid value)
        {
            MeetingRow.ManProcId = value;
        }
        /* Вид собрания */
        public ProcedureStage MeetingType()
        {
            // The stored int is cast without validation. Any value round-trips, including one with
            // no named ProcedureStage member, and such a value matches no case in UpdateLinkedId.
            return (ProcedureStage)MeetingRow.MeetingType;
        }

        public void SetMeetingType(ProcedureStage value)
        {
            MeetingRow.MeetingType = (int)value;
        }
        /* Признак заочного собрания */
        public bool IsAbsenteeRegistered()
        {
            // This flag gates absentee-result parsing in LoadMeeting and AbsenteeDate. It also
            // picks the absent-voting wording in BuildCredClaimResult.
            return MeetingRow.IsAbsenteeRegistered;
        }

        public void SetAbsenteeRegistered(bool value)
        {
            MeetingRow.IsAbsenteeRegistered = value;
        }

        public bool IsDecisionMade()
        {
            return MeetingRow.IsDecisionMade;
        }

        public void SetDecisionMade(bool value)
        {
            MeetingRow.IsDecisionMade = value;
        }

        /* Адрес проведения собрания */
        public MemberAddress MeetingAddress()
        {
            // Returns the stored address object as is, possibly null. Unlike AbsenteeAddress,
            // there is no empty fallback, and the message builders read AddressString from it.
            return _meeting.MeetingAddress;
        }
        /* Адрес проведения заочного собрания */
        public MemberAddress AbsenteeAddress()
        {
            // A missing absentee result gives a new empty MemberAddress, so callers can read
            // AddressString without a null check on the address.
            return _absenteeMeetingResult?.Address ?? new MemberAddress();
        }
        /* Количество работников */
        public int WorkersCount()
        {
            // When the stored count is null, the StringTable fallback text is converted instead.
            // Text that is not a whole number makes Convert.ToInt32 throw FormatException.
            return Convert.ToInt32(_meeting.WorkersCount ?? StringTable.LocalText511());
        }

        /* Количество зарегистрированных кредиторов */
        public int MemberCount()
        {
            // Counts registered entries in Members.Creditors only. Representatives, SRO, Rosreestr
            // and AnyMembers are not included, and a missing member list gives 0.
            SortedMembers members = _meeting.Members;
            if (members == null)
                return 0;

            return members.Creditors.Count(m => m.IsRegistred);
        }

        /* Количество голосующих участников */
        public int ParticipantCount()
        {
            // Chooses a counting path by the lock flag of the first bulletin. That is the first
            // main question when one exists, because BuildBulletins adds main questions first.
            // With no bulletins, the null check or the false from FirstOrDefault selects the
            // second path.
            int count = 0;

            BulletinDraft[] bulletins = BuildBulletins();
            if (bulletins != null && bulletins.Select(b => b.IsLocked).FirstOrDefault())
            {
                // Locked path: counts voting rows among all registered members built by
                // RegisteredCreditors, whether or not they have a claim sum.
                count = RegisteredCreditors().Creditors.Count(r => r.CanVote);
            }
            else
            {
                // Other path: AllParticipants recomputes the four claim totals as a side effect,
                // and its ClaimSum holds only the unsecured part. Example: voting creditor A with
                // unsecured 100 and voting creditor B with only 50 secured give a count of 1,
                // because B's ClaimSum is 0.
                count = AllParticipants().Count(m => m.CanVote && m.ClaimSum > 0);
            }

            return count;
        }

        /* Текст уведомления */
        public string NotificationText()
        {
            // Returns an empty string rather than null, so the text can be concatenated without a
            // check.
            return _meeting.NotificationText ?? string.Empty;
        }
        /* Количество членов комитета кредиторов */
        public int CommCreditorCount()
        {
            // A missing committee array counts as 0 members.
            return _meeting.CommCreditorMembers?.Length ?? 0;
        }
        /* Код статуса собрания */
        public int StatusCode()
        {
            // The checks run in a fixed order and the first true flag wins. A status flagged both
            // incomplete and completed reports 3, not 4. If no flag is set, the method returns -1.
            // Status must be non-null.
            MeetingStatus status = _meeting.Status;

            if (status.IsIncomplited)
                return 3;
            if (status.IsCompleted)
                return 4;
            if (status.IsScheduled)
                return 1;
            if (status.IsNotScheduled)
                return 0;
            if (status.IsNotifySended)
                return 2;

            return -1;
        }
        /* Адрес ознакомления */
        public MemberAddress AcquaintanceAddress()
        {
            // Returns the stored address object as is, possibly null. BuildAgendaMessage passes
            // its AddressString through CleanAddress.
            return _meeting.AcquaintanceAddress;
        }
        /* Основные вопросы */
        public List<AgendaItem> MainQuestionItems()
        {
            // A thin filter over GetQuestions. It returns null when no meeting JSON has been
            // parsed, and callers such as BuildAgendaList iterate the result without a null check.
            return GetQuestions(AgendaItemType.MainQuestion);
        }
        /* Дополнительные вопросы */
        public List<AgendaItem> AdditionalQuestionItems()
        {
            // Fetching additional questions also renumbers their ListNumber inside _meeting from 1
            // upward, through AddNumberToQuestions.
            return GetQuestions(AgendaItemType.AdditionalQuestions);
        }
        /* Вопросы по заявкам */
        public List<AgendaItem> RequestQuestionItems()
        {
            // Request questions come from the Suggestions array and are renumbered from 1 in the
            // same way as additional questions.
            return GetQuestions(AgendaItemType.RequestQuestion);
        }
        /* Полный набор вопросов */
        public List<AgendaItem> UnknownQuestionItems()
        {
            // Returns main, additional and request questions together, in that order. It is not a
            // filter for questions whose type is unknown.
            return GetQuestions(AgendaItemType.Unknown);
        }

        /* Зарегистрированные участники */
        public CreditorListDataSet RegisteredCreditors()
        {
            // Builds rows for registered members in this order: creditors, representatives, SRO,
            // Rosreestr, then AnyMembers. AddCreditorToGroup adds a row only when no row is found
            // under the same Id, so a member that appears in several groups gives one row, and the
            // first group wins.
            SortedMembers members = _meeting.Members;
            CreditorListDataSet group = new CreditorListDataSet();
            foreach (CreditorMember creditor in members.Creditors)
            {
                if (creditor.IsRegistred)
                {
                    AddCreditorToGroup(ManagerId(), creditor, group);
                }
            }

            foreach (CreditorMember representative in members.Representatives)
            {
                if (representative.IsRegistred)
                {
                    AddCreditorToGroup(ManagerId(), representative, group);
                }
            }

            // Members.SRO is dereferenced without a null check, so it must be present. It is added
            // only with a non-empty Id and registration.
            CreditorMember cm = members.SRO;
            if (cm.Id.HasValue && cm.Id != Guid.Empty && cm.IsRegistred)
            {
                AddCreditorToGroup(ManagerId(), cm, group);
            }

            // Rosreestr gets the same Id and registration test as SRO, and it may also be null.
            var member = members.Rosreestr;
            if (member != null && member.Id.HasValue && member.Id != Guid.Empty && member.IsRegistred)
            {
                AddCreditorToGroup(ManagerId(), member, group);
            }

            //добавляем любых пользователей
            if (!string.IsNullOrEmpty(_meeting.MeetingKind) && !_meeting.MeetingKind.Equals(StringTable.ExcludedMeetingKind()))
            {
                // AnyMembers are added only when MeetingKind is set and differs from the kind
                // StringTable.ExcludedMeetingKind returns. MemberParticipants applies no such
                // condition.
                foreach (CreditorMember anyMember in members.AnyMembers)
                {
                    if (anyMember.IsRegistred)
                    {
                        AddCreditorToGroup(ManagerId(), anyMember, group);
                    }
                }
            }

            return group;
        }

        /* Участники голосования */
        public List<AssemblyParticipant> VoteParticipants()
        {
            // Reads members from the database, not from _meeting: one query for this meeting's
            // procedure, date and type, keeping only CreditorMember results. Full names are used,
            // and the vote shares come from whatever the claim totals last held.
            try
            {
                var list = new List<AssemblyParticipant>();
                // The stored meeting type int is cast to ResultCode here, a different enum from
                // the ProcedureStage that MeetingType() returns.
                MeetingQueryFactory factory = new MeetingQueryFactory(DbConnectionManager.Connection, ManagerId(), MeetingRow.MeetingDate);
                foreach (CreditorMember member in factory.CreateQuery((ResultCode)MeetingRow.MeetingType).SelectMembers(MeetingRow.Id, null).Where(r => r is CreditorMember))
                {
                    AddParticipantToList(ManagerId(), member, list, false);
                }

                return list;
            }
            catch (Exception e)
            {
                // Any failure, including one from the database query, is rethrown with a
                // StringTable message and the original exception as the inner exception.
                throw new Exception(StringTable.VoteParticipantsError(), e);
            }
        }
        /* Все участники собрания */
        public List<AssemblyParticipant> AllParticipants()
        {
            try
            {
                // The totals restart at zero on each call, so repeated calls do not add the same
                // claims twice. The percentages set in AddParticipantToList divide by these
                // totals, so they must be filled before any row is built.
                SetTotalClaimSum(0);
                SetPresentClaimSum(0);
                SetUnsecuredSum(0);
                SetPresentUnsecuredSum(0);

                SortedMembers members = _meeting.Members;

                // Every voting creditor with claim data adds to the overall totals, registered or
                // not. Only registered ones add to the present totals.
                CalculateCreditorMembersVoteCalculation(members.Creditors);

                //проверяем кредиторов по требованиям
                if (_meeting.ClaimGroup != null && _meeting.ClaimGroup.Any())
                {
                    // Claim groups add to the same four totals, so a creditor's share is measured
                    // against creditors and groups together.
                    CalculateVoteClaimGroups(_meeting.ClaimGroup);
                }

                List<AssemblyParticipant> list = new List<AssemblyParticipant>();

                //кредиторы
                foreach (CreditorMember member in members.Creditors.Where(r => r.IsRegistred))
                {
                    // Only registered creditors become rows. Passing true makes them use ShortName
                    // when one exists; every other group uses FullName.
                    AddParticipantToList(ManagerId(), member, list, true);
                }

                foreach (CreditorMember representative in members.Representatives.Where(r => r.IsRegistred))
                {
                    // Representatives, SRO, Rosreestr and AnyMembers are listed but never added to
                    // the totals, so their own claims do not change anyone's share.
                    AddParticipantToList(ManagerId(), representative, list, false);
                }

                //сро и росреестр
                if (members.SRO != null && members.SRO.IsRegistred)
                {
                    // Unlike RegisteredCreditors, the SRO is checked for null and needs no
                    // non-empty Id.
                    AddParticipantToList(ManagerId(), members.SRO, list, false);
                }

                if (members.Rosreestr != null && members.Rosreestr.IsRegistred)
                {
                    AddParticipantToList(ManagerId(), members.Rosreestr, list, false);
                }

                //любые пользователи
                foreach (CreditorMember anyMember in members.AnyMembers.Where(r => r.IsRegistred))
                {
                    // AnyMembers are added here whatever the meeting kind, unlike in
                    // RegisteredCreditors.
                    AddParticipantToList(ManagerId(), anyMember, list, false);
                }

                // Numbers voters and non-voters separately, in list order.
                list = AfterLoadList(list);
                return list;
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.ParticipantsError(), e);
            }
        }

        /* Кредиторы, входящие в группы по требованиям */
        public List<AssemblyParticipant> ClaimGroupParticipants()
        {
            try
            {
                SortedMembers members = _meeting.Members;
                // AssemblyGroupClaims keeps only registered groups, so ids come only from those.
                // Their vote shares use the current totals, which this method does not reset.
                List<AssemblyGroupClaim> groupClaims = AssemblyGroupClaims();

                List<Guid> creditorsId = new List<Guid>();
                foreach (AssemblyGroupClaim groupClaim in groupClaims)
                {
                    // CreditorsIdArray must be non-null for every registered group, or the foreach
                    // throws.
                    foreach (Guid creditorId in groupClaim.CreditorsIdArray)
                    {
                        // The duplicate check only keeps the id list short. Each creditor can
                        // appear at most once anyway, because the loop below runs over
                        // Members.Creditors, not over the group ids.
                        if (!creditorsId.Contains(creditorId))
                            creditorsId.Add(creditorId);
                    }
                }

                var list = new List<AssemblyParticipant>();
                foreach (CreditorMember m in members.Creditors)
                {
                    // A creditor is listed when its Id belongs to any registered group, whatever
                    // its own registration flag. Creditors without an Id are skipped.
                    if (m.Id.HasValue && creditorsId.Contains(m.Id.Value))
                    {
                        AddParticipantToList(ManagerId(), m, list, false);
                    }
                }

                list = AfterLoadList(list);
                return list;
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.ParticipantsError(), e);
            }
        }
        /* Зарегистрированные члены комитета кредиторов */
        public List<AssemblyParticipant> CommParticipants()
        {
            try
            {
                // Two sources are merged: registered committee members, then registered committee
                // creditors without a vote. Either array may be missing and is then treated as
                // empty.
                CommCreditorMember[] commMembers = _meeting.CommCreditorMembers;
                CreditorMember[] withoutVote = _meeting.Members?.CommCreditorsWithoutVote;
                var list = new List<AssemblyParticipant>();
                foreach (CommCreditorMember commMember in commMembers ?? new CommCreditorMember[0])
                {
                    if (commMember.IsRegistred)
                    {
                        // AddMemberToList copies no claim sums and no vote shares, so this list
                        // carries identity, registration, voting and passport data only.
                        AddMemberToList(ManagerId(), commMember, list);
                    }
                }

                foreach (CreditorMember member in withoutVote ?? new CreditorMember[0])
                {
                    if (member.IsRegistred)
                    {
                        AddMemberToList(ManagerId(), member, list);
                    }
                }

                // The numbering follows CanVote, so committee members and creditors without a vote
                // are counted in separate sequences.
                list = AfterLoadList(list);
                return list;
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.ParticipantsError(), e);
            }
        }
        /* Все кредиторы, зарегистрировавшиеся*/
        public List<AssemblyParticipant> MemberParticipants()
        {
            try
            {
                // Only creditors and AnyMembers are included, and AnyMembers are not filtered by
                // meeting kind here. Representatives, SRO and Rosreestr are left out.
                SortedMembers members = _meeting.Members;
                var list = new List<AssemblyParticipant>();
                //кредиторы
                foreach (CreditorMember creditor in members.Creditors)
                {
                    if (creditor.IsRegistred)
                    {
                        AddMemberToList(ManagerId(), creditor, list);
                    }
                }

                //пользователи
                foreach (CreditorMember any in members.AnyMembers)
                {
                    if (any.IsRegistred)
                    {
                        AddMemberToList(ManagerId(), any, list);
                    }
                }

                list = AfterLoadList(list);
                return list;
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.MemberParticipantsError(), e);
            }
        }

        /* Все группы кредиторов, зарегистрировавшиеся*/
        public List<AssemblyGroupClaim> AssemblyGroupClaims()
        {
            // Builds one row per registered claim group. _meeting.ClaimGroup must be non-null, or
            // the foreach throws before any row is added.
            try
            {
                var list = new List<AssemblyGroupClaim>();
                foreach (ClaimGroup crr in _meeting.ClaimGroup)
                {
                    if (crr.IsRegistred)
                    {
                        // Vote shares are computed against the current totals. Call
                        // AllParticipants first if fresh shares are needed.
                        AddGroupClaimToTree(ManagerId(), crr, list);
                    }
                }

                return list;
            }
            catch (Exception e)
            {
                // Failures are rethrown with a StringTable message, and the original exception is
                // kept as the inner exception.
                throw new Exception(StringTable.GroupClaimsError(), e);
            }
        }

        #region ###ПОДСЧЕТ ГОЛОСОВ В ВОПРОСЕ##############

        /// <summary>
        /// Sum of secured and unsecured claims of every voting creditor and group, registered or
        /// not. AllParticipants resets it and fills it through AddClaimToSum; CalculateVoteSum adds
        /// to it without resetting.
        /// </summary>
        private decimal totalClaimSum;

        /// <summary>
        /// Like the total, but only registered entries contribute. It is the divisor for
        /// PresentVotePercent.
        /// </summary>
        private decimal presentClaimSum;

        /// <summary>
        /// Only the unsecured part (NotDeposit) of voting claims. It is the divisor for
        /// VoteUnsecuredPercent, and CalculateVoteSum leaves it untouched.
        /// </summary>
        private decimal unsecuredSum;

        /// <summary>
        /// The unsecured part for registered voters only. It is the divisor for
        /// PresentVoteUnsecuredPercent.
        /// </summary>
        private decimal presentUnsecuredSum;

        /* Сумма всех голосующих требований */
        public decimal TotalClaimSum()
        {
            return totalClaimSum;
        }

        public void SetTotalClaimSum(decimal value)
        {
            // Replaces the total outright. AllParticipants uses this to zero it before
            // accumulating.
            totalClaimSum = value;
        }

        /* Сумма требований присутствующих */
        public decimal PresentClaimSum()
        {
            return presentClaimSum;
        }

        public void SetPresentClaimSum(decimal value)
        {
            presentClaimSum = value;
        }

        /* Сумма всех необеспеченных требований */
        public decimal UnsecuredSum()
        {
            return unsecuredSum;
        }

        public void SetUnsecuredSum(decimal value)
        {
            unsecuredSum = value;
        }

        /* Сумма необеспеченных требований присутствующих */
        public decimal PresentUnsecuredSum()
        {
            return presentUnsecuredSum;
        }

        public void SetPresentUnsecuredSum(decimal value)
        {
            presentUnsecuredSum = value;
        }

        #endregion

        /// <summary>
        /// Получение объекта EfrsbDemandRow по собранию кредиторов
        /// </summary>
        public EfrsbDemandDS.EfrsbDemandRow GetDemandRow()
        {
            // Loads once, on demand. The message type comes from MapMeetingStatus(MeetingType(),
            // false), and a later change of meeting type keeps the cached result.
            if (DemandData() == null)
            {
                SetDemandData(DemandService.SelectByProcedureItemAndMessageType(ManagerId(), MeetingId(),
                    (short)MessageBuilder.MapMeetingStatus(MeetingType(), false), DbConnectionManager.Connection, null, null));
            }

            // Returns null when the lookup found no demand row.
            return DemandData().EfrsbDemand.FirstOrDefault();
        }
        /// <summary>
        /// Получение объекта EfrsbDemandRow по собранию кредиторов
        /// </summary>
        public EfrsbDemandDS.EfrsbDemandRow GetAlternateDemandRow()
        {
            // Same lazy load as GetDemandRow, with the alternate message type (the true argument
            // to MapMeetingStatus) and its own cache.
            if (AlternateDemandData() == null)
            {
                SetAlternateDemandData(DemandService.SelectByProcedureItemAndMessageType(ManagerId(), MeetingId(),
                    (short)MessageBuilder.MapMeetingStatus(MeetingType(), true), DbConnectionManager.Connection, null, null));
            }

            return AlternateDemandData().EfrsbDemand.FirstOrDefault();
        }
        /// <summary>
        /// Подсчёт сумм требований кредиторов
        /// </summary>
        /// <param name="creditorMembers"></param>
        private void CalculateCreditorMembersVoteCalculation(CreditorMember[] creditorMembers)
        {
            // creditorMembers must be non-null. The first failing member stops the loop with a
            // wrapped exception, and the totals keep whatever was already added.
            foreach (CreditorMember member in creditorMembers)
            {
                try
                {
                    // Creditors that cannot vote, or that have no claim data, do not affect any
                    // total.
                    if (member.CanVote && member.ClaimSum != null)
                    {
                        AddClaimToSum(member.ClaimSum, member.IsRegistred);
                    }
                }
                catch (Exception e)
                {
                    throw new Exception(StringTable.VoteCalculationError(), e);
                }
            }
        }

        /// <summary>
        /// Подсчёт сумм требований групп
        /// </summary>
        /// <param name="claimGroups"></param>
        private void CalculateVoteClaimGroups(ClaimGroup[] claimGroups)
        {
            // Claim groups feed the same totals as creditors. A failure stops the loop and leaves
            // the partial sums in place.
            foreach (ClaimGroup claimGroup in claimGroups)
            {
                try
                {
                    if (claimGroup.CanVote && claimGroup.ClaimSum != null)
                    {
                        AddClaimToSum(claimGroup.ClaimSum, claimGroup.IsRegistred);
                    }
                }
                catch (Exception e)
                {
                    throw new Exception(StringTable.VoteCalculationError(), e);
                }
            }
        }

        /// <summary>
        /// Добавление требования к суммам
        /// </summary>
        /// <param name="claimSum"></param>
        /// <param name="isRegistred"></param>
        private void AddClaimToSum(ClaimSum claimSum, bool isRegistred)
        {
            // The unsecured part feeds total and unsecured; the secured part feeds total only. The
            // present counterparts grow only for registered entries. Example: unsecured 300,
            // secured 200, registered gives total +500, unsecured +300, present +500, present
            // unsecured +300. If not registered, only total +500 and unsecured +300.
            if (claimSum.NotDeposit.HasValue)
            {
                decimal value = claimSum.NotDeposit.Value;

                SetTotalClaimSum(TotalClaimSum() + value);
                SetUnsecuredSum(UnsecuredSum() + value);

                if (isRegistred)
                {
                    SetPresentClaimSum(PresentClaimSum() + value);
                    SetPresentUnsecuredSum(PresentUnsecuredSum() + value);
                }
            }

            if (claimSum.Deposit.HasValue)
            {
                decimal value = claimSum.Deposit.Value;

                SetTotalClaimSum(TotalClaimSum() + value);

                if (isRegistred)
                {
                    SetPresentClaimSum(PresentClaimSum() + value);
                }
            }
        }

        /// <summary>
        /// Returns the claim sum of registered voters, plus the Mortgage amounts they are owed
        /// through their vote suggestions on this question. It also adds to totalClaimSum and
        /// presentClaimSum without resetting them first.
        /// </summary>
        public decimal CalculateVoteSum(Guid questionId)
        {
            decimal count = 0;
            SortedMembers members = _meeting.Members;
            DateTime dateMeeting = _meeting.MeetingDate;

            CreditorRegistryDataSet bundle = new CreditorRegistryDataSet();
            // Loads the task questions for questionId, filtered by the two byte codes. The same
            // codes are passed to LoadByKeysAndTypes for each creditor below.
            AmountQueries.FillFiltered(questionId, (byte)3, (byte)4, bundle, false, (QueryBuilder)null);

            foreach (CreditorMember creditor in members.Creditors)
            {
                try
                {
                    if (creditor.CanVote && creditor.ClaimSum != null)
                    {
                        // The unsecured part adds to total and present, and to the result when
                        // registered.
                        if (creditor.ClaimSum.NotDeposit.HasValue)
                        {
                            decimal value = creditor.ClaimSum.NotDeposit.Value;

                            SetTotalClaimSum(TotalClaimSum() + value);
                            if (creditor.IsRegistred)
                            {
                                SetPresentClaimSum(PresentClaimSum() + value);
                                count = count + value;
                            }
                        }

                        // The secured part adds to the total and, when registered, to the result,
                        // but not to the present total. AddClaimToSum, by contrast, adds it to the
                        // present total.
                        if (creditor.ClaimSum.Deposit.HasValue)
                        {
                            decimal value = creditor.ClaimSum.Deposit.Value;

                            SetTotalClaimSum(TotalClaimSum() + value);

                            if (creditor.IsRegistred)
                            {
                                count = count + value;
                            }
                        }

                        // Suggestion-based amounts apply only to registered creditors with a
                        // non-zero claim and no JointClaimId. Creditors in joint claims are
                        // handled through the claim-group loop below.
                        if (creditor.IsRegistred && (creditor.ClaimSum.NotDeposit ?? 0) + (creditor.ClaimSum.Deposit ?? 0) != 0 && creditor.JointClaimId == null)
                        {
                            if (creditor.Id.HasValue)
                            {
                                CreditorRegistryDataSet bundleCreditorSuggestions =
                                    DataSetLoader2.LoadByKeysAndTypes(questionId, creditor.Id.Value, (byte)3, (byte)4);
                                // For each desired-voting row of the creditor, every task question
                                // with the same SuggestionQuestionId adds its Mortgage. Example:
                                // two rows matching questions with Mortgage 50 and 70 raise the
                                // result by 120. Two task questions sharing one id both add.
                                for (int i = 0; i < bundleCreditorSuggestions.DesiredVotingNature.Count; i++)
                                {
                                    for (int j = 0; j < bundle.TaskQuestions.Count; j++)
                                    {
                                        // A non-additional question counts only when
                                        // IncludeInSuggestions is set. An additional one counts
                                        // only when its suggestion was added after the meeting
                                        // date.
                                        if ((bundle.TaskQuestions[j].IncludeInSuggestions &&
                                             !bundle.TaskQuestions[j].IsAdditionalQuestion) ||
                                            (bundle.TaskQuestions[j].IsAdditionalQuestion &&
                                             bundle.TaskQuestions[j].DateSuggestionAdded > dateMeeting))
                                        {
                                            if (bundle.TaskQuestions[j].SuggestionQuestionId.Equals(
                                                bundleCreditorSuggestions.DesiredVotingNature[i].SuggestionQuestionId))
                                            {
                                                count = count + bundle.TaskQuestions[j].Mortgage;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    throw new Exception(StringTable.VoteCalculationError(), e);
                }
            }

            // _meeting.ClaimGroup must be non-null, and every voting group must carry ClaimSum,
            // which is read here without a null check.
            foreach (ClaimGroup claimGroup in _meeting.ClaimGroup)
            {
                try
                {
                    if (claimGroup.CanVote)
                    {
                        if (claimGroup.ClaimSum.NotDeposit.HasValue)
                        {
                            decimal value = claimGroup.ClaimSum.NotDeposit.Value;

                            SetTotalClaimSum(TotalClaimSum() + value);
                            if (claimGroup.IsRegistred)
                            {
                                SetPresentClaimSum(PresentClaimSum() + value);
                                count = count + value;
                            }
                        }

                        if (claimGroup.ClaimSum.Deposit.HasValue)
                        {
                            decimal value = claimGroup.ClaimSum.Deposit.Value;

                            // As with creditors, the secured part of a group raises the total and
                            // the result but not the present total.
                            SetTotalClaimSum(TotalClaimSum() + value);

                            if (claimGroup.IsRegistred)
                            {
                                count = count + value;
                            }
                        }

                        //получаем голоса заявки
                        if (claimGroup.IsRegistred && claimGroup.CoCreditorIds != null && claimGroup.CoCreditorIds.Any())
                        {
                            // Only the first co-creditor's suggestions are looked up for the whole
                            // group.
                            Guid creditorId = claimGroup.CoCreditorIds.First();

                            CreditorRegistryDataSet bundleCreditorSuggestions =
                                DataSetLoader2.LoadByKeysAndTypes(questionId, creditorId, (byte)3, (byte)4);
                            for (int i = 0; i < bundleCreditorSuggestions.DesiredVotingNature.Count; i++)
                            {
                                for (int j = 0; j < bundle.TaskQuestions.Count; j++)
                                {
                                    // Unlike the creditor loop, IncludeInSuggestions is not
                                    // checked: every non-additional question counts, and
                                    // additional ones count only when added after the meeting
                                    // date.
                                    if (!bundle.TaskQuestions[j].IsAdditionalQuestion ||
                                        bundle.TaskQuestions[j].IsAdditionalQuestion &&
                                        bundle.TaskQuestions[j].DateSuggestionAdded > dateMeeting)
                                    {
                                        if (bundle.TaskQuestions[j].SuggestionQuestionId.Equals(
                                            bundleCreditorSuggestions.DesiredVotingNature[i].SuggestionQuestionId))
                                        {
                                            count = count + bundle.TaskQuestions[j].Mortgage;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    throw new Exception(StringTable.VoteCalculationError(), e);
                }
            }

            return count;
        }

        public decimal CalculateTotalVote(Guid questionId)
        {
            // Uses none of this helper's state. A fresh builder computes the total from questionId
            // and two fixed true flags.
            return ((IReportBuilder)new MeetingReportBuilder()).CalculateTotal(questionId, true, true);
        }

        public string FormatMeetingText(Guid questionId, Guid questionServiceId, Guid memberId, Guid managerId)
        {
            // Delegates to a new MeetingReportBuilder through the IReportBuilder interface. The
            // ids passed are the only input.
            return ((IReportBuilder)new MeetingReportBuilder()).Build(questionId, questionServiceId, memberId, managerId, true);
        }

        /// <summary>
        /// Adds secured and unsecured sums of voting rows. Example: A votes with 100 unsecured and
        /// 20 secured, B cannot vote with 50; the result is 120, and SumNonVotingClaims gives 50
        /// for the same list.
        /// </summary>
        public decimal SumVotingClaims(List<AssemblyParticipant> list)
        {
            decimal sum = 0.00m;
            foreach (AssemblyParticipant item in list)
            {
                if (item.CanVote)
                {
                    sum += item.ClaimPawnSum;
                    sum += item.ClaimSum;
                }
            }

            return sum;
        }
        /// <summary>
        /// Mirror of SumVotingClaims. Together the two cover every row exactly once, split by
        /// CanVote.
        /// </summary>
        public decimal SumNonVotingClaims(List<AssemblyParticipant> list)
        {
            decimal sum = 0.00m;
            foreach (AssemblyParticipant item in list)
            {
                if (!item.CanVote)
                {
                    sum += item.ClaimPawnSum;
                    sum += item.ClaimSum;
                }
            }

            return sum;
        }
        /// <summary>
        /// Установка одного участника собрания
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="member"></param>
        /// <param name="list"></param>
        /// <param name="isPageOne"></param>
        private void AddParticipantToList(Guid manProcID, CreditorMember member,
            List<AssemblyParticipant> list, bool isPageOne = false)
        {
            try
            {
                AssemblyParticipant item = new AssemblyParticipant();
                // A member without an Id gets Guid.Empty, so several such rows share the same ID.
                item.ID = member.Id ?? Guid.Empty;

                // The short name is used only for the creditor page (isPageOne) and only when one
                // exists. Every other case uses FullName.
                item.Name = isPageOne && !string.IsNullOrEmpty(member.ShortName) ? member.ShortName : member.FullName;

                item.Registred = member.IsRegistred;
                item.RepresentativeName = member.RepresentativeName ?? String.Empty;

                item.Document = member.Document ?? String.Empty;
                item.CanVote = member.CanVote;
                item.RegistrationTime = member.RegistrationTime ?? String.Empty;

                // Both sums start at zero, so a member without claim data shows 0 and gets 0 for
                // every share.
                item.ClaimSum = 0;
                item.ClaimPawnSum = 0;

                decimal sumClaimArray = 0;
                item.VoteNotAllClaims = false;

                if (member.ClaimSum != null)
                {
                    if (member.ClaimSum.NotDeposit.HasValue)
                    {
                        item.ClaimSum = member.ClaimSum.NotDeposit.Value;
                    }

                    if (member.ClaimSum.Deposit.HasValue)
                    {
                        item.ClaimPawnSum = member.ClaimSum.Deposit.Value;
                    }

                    // NotAllVote is copied only when claim data exists; otherwise the false set
                    // above stays.
                    item.VoteNotAllClaims = member.ClaimSum.NotAllVote;

                    sumClaimArray = item.ClaimSum + item.ClaimPawnSum;
                }

                // Shares are fractions, not percentages, and a zero divisor gives 0. Example: with
                // totals 1000, present 600, unsecured 900 and present unsecured 600, a registered
                // creditor with 600 unsecured gets 0.6, 1.0, about 0.667 and 1.0.
                item.VotePercent = TotalClaimSum() > 0 ? (sumClaimArray / TotalClaimSum()) : 0;
                item.PresentVotePercent =
                    PresentClaimSum() > 0 ? (sumClaimArray / PresentClaimSum()) : 0;
                item.VoteUnsecuredPercent = UnsecuredSum() > 0
                    ? (item.ClaimSum / UnsecuredSum())
                    : 0;
                item.PresentVoteUnsecuredPercent =
                    PresentUnsecuredSum() > 0
                        ? (item.ClaimSum / PresentUnsecuredSum())
                        : 0;
                item.Address = member.Address?.AddressString ?? string.Empty;

                // Passport is dereferenced without a null check here, unlike in
                // AddCreditorToGroup, so every member must carry a Passport object.
                string serial = member.Passport.Serial;
                string number = member.Passport.Number;
                string givenBy = member.Passport.GivenBy;

                // Passport text is produced only when serial, number and issuer are all present. A
                // partial passport gives an empty string.
                if (
                    !string.IsNullOrEmpty(serial) &&
                    !string.IsNullOrEmpty(number) &&
                    !string.IsNullOrEmpty(givenBy)
                )
                {
                    item.PassportData = string.Format(StringTable.PassportFormat(), serial, number, givenBy);
                }
                else
                {
                    item.PassportData = String.Empty;
                }

                // Status keys are translated by GetCreditorStatus; an unrecognised key becomes an
                // empty string.
                item.Status = GetCreditorStatus(member.Status);

                item.ManProcID = manProcID;

                // Joint claim ids are copied only when present, so ClaimGroupIdArray otherwise
                // keeps the default of a new AssemblyParticipant.
                if (member.JointClaimId != null)
                {
                    item.ClaimGroupIdArray = member.JointClaimId;
                }

                list.Add(item);
            }
            catch (Exception e)
            {
                // Any failure while building the row, such as a missing Passport, surfaces as a
                // DataAccessException that wraps the cause.
                throw new DataAccessException(StringTable.AddParticipantError(), e);
            }
        }

        /// <summary>
        /// Установка одной группы, объединённой по требованиям
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="claimGroup"></param>
        /// <param name="tree"></param>
        private void AddGroupClaimToTree(Guid manProcID, ClaimGroup claimGroup, List<AssemblyGroupClaim> tree)
        {
            try
            {
                AssemblyGroupClaim item = new AssemblyGroupClaim();

                // Groups use the same share formulas as participants: secured plus unsecured
                // against the total and present sums, unsecured alone against the unsecured sums.
                item.ID = claimGroup.Id;
                item.CanVote = claimGroup.CanVote;

                item.ClaimSum = 0;
                item.ClaimPawnSum = 0;

                decimal sumClaimArray = 0;

                if (claimGroup.ClaimSum != null)
                {
                    if (claimGroup.ClaimSum.NotDeposit.HasValue)
                    {
                        item.ClaimSum = claimGroup.ClaimSum.NotDeposit.Value;
                    }

                    if (claimGroup.ClaimSum.Deposit.HasValue)
                    {
                        item.ClaimPawnSum = claimGroup.ClaimSum.Deposit.Value;
                    }

                    sumClaimArray = item.ClaimSum + item.ClaimPawnSum;
                }

                item.VotePercent = TotalClaimSum() > 0 ? (sumClaimArray / TotalClaimSum()) : 0;
                item.PresentVotePercent =
                    PresentClaimSum() > 0 ? (sumClaimArray / PresentClaimSum()) : 0;
                item.VoteUnsecuredPercent = UnsecuredSum() > 0
                    ? (item.ClaimSum / UnsecuredSum())
                    : 0;
                item.PresentVoteUnsecuredPercent =
                    PresentUnsecuredSum() > 0
                        ? (item.ClaimSum / PresentUnsecuredSum())
                        : 0;
                item.ManProcID = manProcID;

                // The co-creditor id array is copied by reference. ClaimGroupParticipants reads it
                // to list group members, and it needs it non-null.
                item.CreditorsIdArray = claimGroup.CoCreditorIds;
                // Representative and document are copied as they are, possibly null. Participant
                // rows replace null with an empty string instead.
                item.RepresentativeName = claimGroup.RepresentativeName;
                item.Document = claimGroup.Document;

                tree.Add(item);
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.AddGroupClaimError(), e);
            }
        }

        /// <summary>
        /// Установка одного участника собрания
        /// </summary>
        /// <param name="manProcId"></param>
        /// <param name="member"></param>
        /// <param name="list"></param>
        private void AddMemberToList(Guid manProcId, CreditorMember member, List<AssemblyParticipant> list)
        {
            try
            {
                AssemblyParticipant assemblyParticipant = new AssemblyParticipant();
                assemblyParticipant.ID = member.Id ?? Guid.Empty;
                // Always the full name. Claim sums, shares and status are not set here, so this
                // row differs from the one AddParticipantToList builds.
                assemblyParticipant.Name = member.FullName;
                assemblyParticipant.Registred = member.IsRegistred;

                // These fields may be null here, because, unlike AddParticipantToList, no
                // empty-string fallback is applied.
                assemblyParticipant.RepresentativeName = member.RepresentativeName;
                assemblyParticipant.Document = member.Document;
                assemblyParticipant.CanVote = member.CanVote;
                assemblyParticipant.Address = member.Address?.AddressString;

                string serial = member.Passport.Serial;
                string number = member.Passport.Number;
                string givenBy = member.Passport.GivenBy;
                string givenDate = member.Passport.GivenDate;
                string givenCode = member.Passport.GivenCode;
                // The base passport text needs serial, number and issuer. Division code and issue
                // date are optional additions and are ignored when the base parts are missing.
                if (
                    !string.IsNullOrEmpty(serial) &&
                    !string.IsNullOrEmpty(number) &&
                    !string.IsNullOrEmpty(givenBy)
                )
                {
                    assemblyParticipant.PassportData =
                        string.Format(StringTable.PassportShortFormat(), serial, number, givenBy);
                    //дополняем код, если он есть
                    if (!string.IsNullOrEmpty(givenCode))
                    {
                        // Each optional part wraps the text built so far in its own StringTable
                        // format, so the code is applied before the date.
                        assemblyParticipant.PassportData =
                            string.Format(StringTable.PassportCodeFormat(), assemblyParticipant.PassportData, givenCode);
                    }

                    //дополняем дату выдачи, если она есть
                    if (!string.IsNullOrEmpty(givenDate))
                    {
                        assemblyParticipant.PassportData =
                            string.Format(StringTable.PassportDateFormat(), assemblyParticipant.PassportData, givenDate);
                    }
                }
                else
                {
                    assemblyParticipant.PassportData = String.Empty;
                }

                assemblyParticipant.ManProcID = manProcId;
                list.Add(assemblyParticipant);
            }
            catch (Exception e)
            {
                // Failures come back as a DataAccessException with the original error as the inner
                // exception.
                throw new DataAccessException(StringTable.AddMemberError(), e);
            }
        }

        /// <summary>
        ///     Сформировать сообщение о собрании кредиторов
        /// </summary>
        /// <param name="procedure">Данные о процедуре</param>
        /// <param name="manager">Данные об управляющем</param>
        /// <param name="debtor">Данные о должнике</param>
        /// <param name="isDemand">Является ли требованием</param>
        /// <returns>Агрегированное сообщение</returns>
        [Obsolete("Use GetMessageAgenda2(...).")]
        public string BuildAgendaMessage(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor, bool isDemand = false)
        {
            // Assembles the in-person notice in this order: procedure text, intro with manager
            // title and debtor name, date, time and address, optional demand note, initiators,
            // agenda, registration window, acquaintance window, and publication reference.
            StringBuilder str = new StringBuilder();

            string mop = string.Empty;
            // Maps the procedure kind to a manager title. A kind not listed leaves mop empty, and
            // the intro then has no title.
            OwnershipType2 kind = RecordHelper.FindAssetType(procedure.ProcedureId, null);
            switch (kind)
            {
                case OwnershipType2.Secondary:
                case OwnershipType2.Recovery:
                case OwnershipType2.Primary:
                case OwnershipType2.Competitive:
                    mop = StringTable.CompetitiveManagerTitle();
                    break;
                case OwnershipType2.Observation:
                case OwnershipType2.ObservationSimplified:
                    mop = StringTable.TemporaryManagerTitle();
                    break;
                case OwnershipType2.ExternalManagement:
                case OwnershipType2.ExternalManagementSimplified:
                    mop = StringTable.ExternalManagerTitle();
                    break;
                case OwnershipType2.Restructuring:
                case OwnershipType2.Realization:
                case OwnershipType2.Estate:
                    mop = StringTable.FinancialManagerTitle();
                    break;
            }

            string whereIsInitiator = string.Empty;
            // An individual debtor's full name is declined into the genitive. An organisation's
            // ShortName is declined with the phrase decliner instead.
            if (DebtorRepository.IsIndividualDebtor(debtor))
            {
                whereIsInitiator = DeclensionExtensions.DeclineFullName(
                    FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
            }
            else
            {
                whereIsInitiator = TextUtils.DeclinePhrase(debtor.ShortName, Padezh.Genitive);
            }

            str.Append(ProcedureService.BuildProcedureText(procedure.IdentifierValue4, debtor.Id, manager.Column01, false, true));
            str.Append(Environment.NewLine + Environment.NewLine + StringTable.MeetingNoticeIntro() + mop +
                       StringTable.InitiatorDebtorPrefix() + whereIsInitiator + StringTable.Separator());

            string address = CleanAddress(MeetingAddress().AddressString);
            // When the cleaned address already ends with the period fragment, no separator is
            // inserted before the initiator text, which avoids doubled punctuation.
            string initiators = address.EndsWith(StringTable.Period())
                ? GetInitiatorsMessage(procedure, manager, debtor)
                : StringTable.Separator() + GetInitiatorsMessage(procedure, manager, debtor);
            // Hours are printed unpadded and minutes padded to two digits, so 9:05 prints as 9,
            // the separator, then 05. The same pattern recurs in every time below.
            str.Append(StringTable.MeetingDatePrefix() + MeetingDate().ToShortDateString() + StringTable.TimePrefix() +
                       MeetingDate().Hour + StringTable.TimeSeparator() + MeetingDate().Minute.ToString().PadLeft(2, '0') +
                       StringTable.MeetingAddressPrefix() + address);
            if (isDemand)
            {
                str.Append(StringTable.DemandNote());
            }

            str.Append(initiators + Environment.NewLine + StringTable.AgendaHeader() + Environment.NewLine);
            // Column11 is preferred, then Column10, and the StringTable placeholder is used when
            // both are null. The non-short-circuit & evaluates both null checks, which only read
            // flags.
            string anternativeDesignation = StringTable.NoPublicationNumber();
            if (!manager.IsColumn11Null())
            {
                anternativeDesignation = manager.Column11;
            }

            if (manager.IsColumn11Null() & !manager.IsColumn10Null())
            {
                anternativeDesignation = manager.Column10;
            }

            // The acquaintance period prints only its start date. The end is given as a time on
            // that same date.
            str.Append(BuildAgendaList() + Environment.NewLine + StringTable.RegistrationFrom() +
                       BeginRegistration().ToShortDateString() + StringTable.TimePrefix() + BeginRegistration().Hour +
                       StringTable.TimeSeparator() + BeginRegistration().Minute.ToString().PadLeft(2, '0') +
                       StringTable.RegistrationTo() + EndRegistration().ToShortDateString() + StringTable.TimePrefix() +
                       EndRegistration().Hour + StringTable.TimeSeparator() +
                       EndRegistration().Minute.ToString().PadLeft(2, '0') + StringTable.RegistrationEnd() +
                       Environment.NewLine + Environment.NewLine + StringTable.AcquaintanceFrom() +
                       BeginAcquaintance().ToShortDateString() + StringTable.AcquaintanceAddressPrefix() +
                       CleanAddress(AcquaintanceAddress().AddressString) + StringTable.AcquaintanceTimeFrom() +
                       BeginAcquaintance().Hour + StringTable.TimeSeparator() +
                       BeginAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.TimeRangeTo() +
                       EndAcquaintance().Hour + StringTable.TimeSeparator() +
                       EndAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.PublicationReference() +
                       anternativeDesignation + StringTable.Separator());

            return str.ToString();
        }

        /// <summary>
        ///     Сформировать сообщение для заочного собрания
        /// </summary>
        /// <param name="procedure">Данные о процедуре</param>
        /// <param name="manager">Данные об управляющем</param>
        /// <param name="debtor">Данные о должнике</param>
        /// <param name="isDemand"></param>
        /// <returns>Агрегированное сообщение для заочного собрания</returns>
        [Obsolete("Use GetMessageAgendaForAbsent2(...).")]
        public string BuildAbsentAgendaMessage(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor, bool isDemand = false)
        {
            StringBuilder str = new StringBuilder();
            // Unlike BuildAgendaMessage, this version has no initiators or registration window,
            // and the meeting address is printed without CleanAddress.
            str.Append(ProcedureService.BuildProcedureText(procedure.IdentifierValue4, debtor.Id, manager.Column01, false, true));
            str.Append(Environment.NewLine + StringTable.AbsentMeetingIntro());
            if (isDemand)
            {
                str.Append(StringTable.AbsentDemandNote());
            }

            str.Append(Environment.NewLine + Environment.NewLine + StringTable.AbsentAgendaHeader() + Environment.NewLine);
            string anternativeDesignation = StringTable.NoPublicationNumber();
            if (!manager.IsColumn11Null())
            {
                anternativeDesignation = manager.Column11;
            }

            if (manager.IsColumn11Null() & !manager.IsColumn10Null())
            {
                anternativeDesignation = manager.Column10;
            }

            str.Append(BuildAgendaList());
            str.Append(StringTable.MeetingAddressLabel());
            // The absentee date, address and times come from _absenteeMeetingResult. When no
            // result exists, they print as the default date, an empty address and 0:00.
            str.Append(MeetingAddress().AddressString + StringTable.MeetingDateLabel() + MeetingDate().ToShortDateString() +
                       StringTable.TimePrefix() + MeetingDate().Hour + StringTable.TimeSeparator() +
                       MeetingDate().Minute.ToString().PadLeft(2, '0') + StringTable.TimeSuffix() +
                       Environment.NewLine + StringTable.AcquaintanceFromLabel() + BeginAcquaintance().ToShortDateString() +
                       StringTable.AcquaintanceAddressLabel() + AcquaintanceAddress().AddressString +
                       StringTable.AcquaintanceTimeFrom() + BeginAcquaintance().Hour + StringTable.TimeSeparator() +
                       BeginAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.TimeRangeTo() +
                       EndAcquaintance().Hour + StringTable.TimeSeparator() +
                       EndAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.AcquaintancePublication() +
                       anternativeDesignation + StringTable.Period() + Environment.NewLine +
                       StringTable.AbsentDateLabel() + AbsenteeDate().ToShortDateString() +
                       StringTable.AbsentAddressLabel() + AbsenteeAddress().AddressString +
                       StringTable.AbsentTimeFrom() + AbsenteeBegin().Hour + StringTable.TimeSeparator() +
                       AbsenteeBegin().Minute.ToString().PadLeft(2, '0') + StringTable.TimeRangeTo() +
                       AbsenteeEnd().Hour + StringTable.TimeSeparator() +
                       AbsenteeEnd().Minute.ToString().PadLeft(2, '0') + StringTable.AbsentPublication() +
                       anternativeDesignation + StringTable.Period());
            return str.ToString();
        }

        /// <summary>
        ///     Правильное склонение названия организации
        /// </summary>
        /// <param name="managerId">ID процедуры</param>
        [Obsolete("Use ManagerTitleController.GetTitle(...)")]
        private string CheckOrgOrInd(Guid managerId)
        {
            // Secondary, Primary, Recovery and Competitive share one title, and any unlisted kind
            // falls back to that same title.
            switch (RecordHelper.FindAssetType(managerId, null))
            {
                case OwnershipType2.Observation:
                case OwnershipType2.ObservationSimplified:
                    return StringTable.TemporaryTitle();
                case OwnershipType2.Secondary:
                case OwnershipType2.Primary:
                    return StringTable.CompetitiveTitle();
                case OwnershipType2.ExternalManagement:
                case OwnershipType2.ExternalManagementSimplified:
                    return StringTable.ExternalTitle();
                case OwnershipType2.Recovery:
                case OwnershipType2.Competitive:
                    return StringTable.CompetitiveTitle();
                case OwnershipType2.Restructuring:
                case OwnershipType2.Realization:
                case OwnershipType2.Estate:
                    return StringTable.FinancialTitle();
                default:
                    return StringTable.CompetitiveTitle();
            }
        }

        /// <summary>
        ///     Заочное голосование для юридических лиц
        /// </summary>
        /// <param name="procedure">Данные о процедуре</param>
        /// <param name="manager">Данные об управляющем</param>
        /// <param name="debtor">Данные о должнике</param>
        /// <param name="isDemand"></param>
        /// <returns>Сообщение</returns>
        [Obsolete("Use GetMessageAgendaForAbsentJuradical2")]
        public string GetMessageAgendaForAbsentJuradical(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor, bool isDemand = false)
        {
            StringBuilder str = new StringBuilder();
            // Builds the board-style absent notice. The debtor's ShortName is appended without
            // declension, after the title that CheckOrgOrInd picks for the procedure.
            str.Append(ProcedureService.BuildProcedureText(procedure.IdentifierValue4, debtor.Id, manager.Column01, false, true));
            str.Append(Environment.NewLine);
            str.AppendFormat(StringTable.BoardFormat(), CheckOrgOrInd(procedure.ProcedureId));
            str.Append(debtor.ShortName);
            str.Append(StringTable.BoardInitiatorSuffix());
            if (isDemand)
            {
                str.Append(StringTable.BoardDemandNote());
            }

            str.Append(Environment.NewLine);
            str.Append(StringTable.AbsentAgendaHeader());
            str.Append(Environment.NewLine);
            // Uses the same Column11, then Column10, then placeholder choice as the other notice
            // builders.
            string anternativeDesignation = StringTable.NoPublicationNumber();
            if (!manager.IsColumn11Null())
            {
                anternativeDesignation = manager.Column11;
            }

            if (manager.IsColumn11Null() & !manager.IsColumn10Null())
            {
                anternativeDesignation = manager.Column10;
            }

            str.Append(BuildAgendaList());
            str.Append(Environment.NewLine);
            str.Append(StringTable.MeetingPlaceLabel());
            str.Append(MeetingAddress().AddressString);
            str.Append(StringTable.MeetingPlaceSuffix());
            str.Append(StringTable.MeetingTimeLabel() + MeetingDate().ToShortDateString() + StringTable.TimePrefix() +
                       MeetingDate().Hour + StringTable.TimeSeparator() +
                       MeetingDate().Minute.ToString().PadLeft(2, '0') + StringTable.TimeSuffix());
            str.Append(Environment.NewLine);
            str.Append(StringTable.AcquaintanceFromLabel() + BeginAcquaintance().ToShortDateString() +
                       StringTable.AcquaintancePlaceLabel() + AcquaintanceAddress().AddressString +
                       StringTable.AcquaintanceTimeFrom() + BeginAcquaintance().Hour + StringTable.TimeSeparator() +
                       BeginAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.TimeRangeTo() +
                       EndAcquaintance().Hour + StringTable.TimeSeparator() +
                       EndAcquaintance().Minute.ToString().PadLeft(2, '0') + StringTable.PublicationReference() +
                       anternativeDesignation + StringTable.Period() + Environment.NewLine +
                       StringTable.AbsentDateLabel() + AbsenteeDate().ToShortDateString() +
                       StringTable.AbsentAddressLabel() + AbsenteeAddress().AddressString +
                       StringTable.AbsentTimeFrom() + AbsenteeBegin().Hour + StringTable.TimeSeparator() +
                       AbsenteeBegin().Minute.ToString().PadLeft(2, '0') + StringTable.TimeRangeTo() +
                       AbsenteeEnd().Hour + StringTable.TimeSeparator() +
                       AbsenteeEnd().Minute.ToString().PadLeft(2, '0') + StringTable.BoardAbsentPublication() +
                       anternativeDesignation + StringTable.Period());
            return str.ToString();
        }

        /// <summary>
        ///     Очистка адреса
        /// </summary>
        private string CleanAddress(string address)
        {
            // Null or empty input gives an empty string, so callers can test the result with
            // EndsWith safely.
            if (string.IsNullOrEmpty(address))
            {
                return string.Empty;
            }

            string replacement = string.Empty;
            // Removes every match of the StringTable pattern rather than only the first, because
            // Regex.Replace replaces all matches.
            return Regex.Replace(address, StringTable.AddressCleanupPattern(), replacement);
        }

        /// <summary>
        ///     Список вопросов повестки дня
        /// </summary>
        public string BuildAgendaList()
        {
            // One line per main question that is on the agenda: number, separator, title and
            // suffix. Questions not on the agenda are skipped and do not advance the fallback
            // counter.
            StringBuilder sb = new StringBuilder();
            List<AgendaItem> questions = MainQuestionItems();
            int number = 0;
            for (int i = 0; i < questions.Count(); i++)
            {
                if (questions[i].включенВповестку)
                {
                    string suffix = StringTable.Period();
                    // The without-vote suffix appears only when the question is marked without
                    // vote and its selection equals the StringTable value.
                    if (questions[i].вопросБезГолосования &&
                        questions[i].вопросБезГолосованияУстановлен == StringTable.WithoutVoteSelectedValue())
                    {
                        suffix = StringTable.WithoutVoteSuffix();
                    }

                    string listNumber;
                    // The running count is used only when номерВсписке is null or equals
                    // StringTable.EmptyText(). GetQuestions already fills it with each question's
                    // position among all main questions, so with questions 1 and 3 included, the
                    // third prints as 3, not 2.
                    if (!(questions[i].номерВсписке != StringTable.EmptyText()) || questions[i].номерВсписке == null)
                    {
                        listNumber = (number + 1).ToString();
                    }
                    else
                    {
                        listNumber = questions[i].номерВсписке;
                    }

                    sb.AppendLine(listNumber + StringTable.Separator() + questions[i].названиеВопроса + suffix);
                    number++;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        ///     Получить инициаторов собрания
        /// </summary>
        [Obsolete("Use GetInitiatorsText2")]
        public string GetInitiatorsMessage(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor)
        {
            // Passes only the procedure id to GetInitiatorsLine.
            return GetInitiatorsLine(procedure.ProcedureId, manager, debtor);
        }

        /// <summary>
        ///     Получить инициаторов собрания
        /// </summary>
        public string GetInitiatorsMessageNew(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor)
        {
            // Passes only the procedure id to GetInitiatorsNames, which builds the manager's part
            // from the procedure's document text.
            return GetInitiatorsNames(procedure.ProcedureId, manager, debtor);
        }

        /// <summary>
        ///     Получить инициаторов собрания
        /// </summary>
        /// <param name="managerId">ID процедуры</param>
        /// <param name="manager">Данные об управляющем</param>
        /// <param name="debtor">Данные о должнике</param>
        [Obsolete("Use GetInitiatorsText2")]
        public string GetInitiatorsLine(Guid managerId, ManagerRow manager, DebtorRow debtor)
        {
            // Needs stored initiators, a non-empty procedure id, a manager and a debtor. If any is
            // missing, StringTable.EmptyText() is returned.
            if (!string.IsNullOrEmpty(Notes()) && managerId != Guid.Empty && manager != null && debtor != null)
            {
                MeetingInitiator[] messages = JsonConvert.DeserializeObject<MeetingInitiator[]>(Notes());
                // Text is built only when at least one entry has a known type. Then every entry is
                // formatted, and an Unknown entry reaches the default branch and throws
                // ArgumentException.
                if (messages.Any(s => s.InitiatorType != InitiatorType.Unknown))
                {
                    // The prefix depends on the array length, singular for one entry. Example: two
                    // initiators give the plural prefix, the first name, the joiner, the second
                    // name, then the period fragment.
                    string initiatorString = StringTable.InitiatorPrefix();
                    if (messages.Length > 1)
                    {
                        initiatorString = StringTable.InitiatorsPrefix();
                    }

                    initiatorString += string.Join(StringTable.LocalText487(), messages.Select(m =>
                    {
                        switch (m.InitiatorType)
                        {
                            case InitiatorType.Manager:
                                string mop = string.Empty;
                                // Same kind-to-title mapping as BuildAgendaMessage. An unlisted
                                // kind leaves the title empty, and the empty part is then dropped
                                // by the filter below.
                                switch (RecordHelper.FindAssetType(managerId, null))
                                {
                                    case OwnershipType2.Secondary:
                                    case OwnershipType2.Recovery:
                                    case OwnershipType2.Primary:
                                    case OwnershipType2.Competitive:
                                        mop = StringTable.CompetitiveManagerTitle();
                                        break;
                                    case OwnershipType2.Observation:
                                    case OwnershipType2.ObservationSimplified:
                                        mop = StringTable.TemporaryManagerTitle();
                                        break;
                                    case OwnershipType2.ExternalManagement:
                                    case OwnershipType2.ExternalManagementSimplified:
                                        mop = StringTable.ExternalManagerTitle();
                                        break;
                                    case OwnershipType2.Restructuring:
                                    case OwnershipType2.Realization:
                                    case OwnershipType2.Estate:
                                        mop = StringTable.FinancialManagerTitle();
                                        break;
                                }

                                string whereIsInitiator = string.Empty;
                                if (DebtorRepository.IsIndividualDebtor(debtor))
                                {
                                    whereIsInitiator = DeclensionExtensions.DeclineFullName(
                                        FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
                                }
                                else
                                {
                                    // For an organisation, the ShortName is used undeclined, and
                                    // the FullName takes its place when ShortName is null or
                                    // empty.
                                    whereIsInitiator = (debtor.IsShortNameNull() || string.IsNullOrEmpty(debtor.ShortName)) ? debtor.FullName : debtor.ShortName;
                                }

                                // Joins the title, the debtor name and manager Column03, Column02
                                // and Column04 with spaces. Empty parts are skipped, so no double
                                // spaces appear.
                                return string.Join(StringTable.Space(), new[]
                                {
                                    mop, whereIsInitiator, manager.Column03, manager.Column02, manager.Column04
                                }.Where(v => !string.IsNullOrEmpty(v)));
                            case InitiatorType.CommCreditors:
                                return StringTable.CommitteeInitiator();
                            case InitiatorType.CreditorPerson:
                                // Last, first and middle names are joined in that order, skipping
                                // the missing ones.
                                List<string> personName = new List<string>();
                                if (!string.IsNullOrEmpty(m.LastName))
                                {
                                    personName.Add(m.LastName);
                                }

                                if (!string.IsNullOrEmpty(m.FirstName))
                                {
                                    personName.Add(m.FirstName);
                                }

                                if (!string.IsNullOrEmpty(m.MiddleName))
                                {
                                    personName.Add(m.MiddleName);
                                }

                                return string.Join(StringTable.Space(), personName);
                            case InitiatorType.CreditorCompany:
                                // A company initiator uses its ShortName, and falls back to
                                // FullName when the short name is empty.
                                return string.IsNullOrEmpty(m.ShortName) ? m.FullName : m.ShortName;
                            default:
                                throw new ArgumentException(StringTable.UnknownInitiatorType());
                        }
                    }));
                    initiatorString += StringTable.Period();
                    return initiatorString;
                }
            }

            return StringTable.EmptyText();
        }

        /// <summary>
        ///     Получить инициаторов собрания
        /// </summary>
        /// <param name="managerId">ID процедуры</param>
        /// <param name="manager">Данные об управляющем</param>
        /// <param name="debtor">Данные о должнике</param>
        public string GetInitiatorsNames(Guid managerId, ManagerRow manager, DebtorRow debtor)
        {
            // Same guards and flow as GetInitiatorsLine, but the result is string.Empty, not
            // StringTable.EmptyText(), when there is nothing to show.
            if (!string.IsNullOrEmpty(Notes()) && managerId != Guid.Empty && manager != null && debtor != null)
            {
                MeetingInitiator[] messages = JsonConvert.DeserializeObject<MeetingInitiator[]>(Notes());
                if (messages.Any(s => s.InitiatorType != InitiatorType.Unknown))
                {
                    string initiatorString = StringTable.InitiatorPrefix();
                    if (messages.Length > 1)
                    {
                        initiatorString = StringTable.InitiatorsPrefix();
                    }

                    initiatorString += string.Join(StringTable.LocalText487(), messages.Select(m =>
                    {
                        switch (m.InitiatorType)
                        {
                            case InitiatorType.Manager:
                                // The manager's part is the nominative document text of the first
                                // procedure that LoadByParent returns, so that query must yield at
                                // least one procedure.
                                string fullName = FoundationTextBuilder.GetDocumentText(
                                    ProcedureService.LoadByParent(managerId).Procedures[0], Padezh.Nominative, false, false, true);
                                string whereIsInitiator = string.Empty;
                                if (DebtorRepository.IsIndividualDebtor(debtor))
                                {
                                    whereIsInitiator = DeclensionExtensions.DeclineFullName(
                                        FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
                                }
                                else
                                {
                                    // An organisation debtor is named by ShortName, or by FullName
                                    // when the short name is null or empty.
                                    whereIsInitiator = (debtor.IsShortNameNull() || string.IsNullOrEmpty(debtor.ShortName)) ? debtor.FullName : debtor.ShortName;
                                }

                                return string.Join(StringTable.Space(), new[]
                                {
                                    fullName, whereIsInitiator, manager.Column03, manager.Column02, manager.Column04
                                }.Where(v => !string.IsNullOrEmpty(v)));
                            case InitiatorType.CommCreditors:
                                return StringTable.CommitteeInitiator();
                            case InitiatorType.CreditorPerson:
                                List<string> personName = new List<string>();
                                if (!string.IsNullOrEmpty(m.LastName))
                                {
                                    personName.Add(m.LastName);
                                }

                                if (!string.IsNullOrEmpty(m.FirstName))
                                {
                                    personName.Add(m.FirstName);
                                }

                                if (!string.IsNullOrEmpty(m.MiddleName))
                                {
                                    personName.Add(m.MiddleName);
                                }

                                return string.Join(StringTable.Space(), personName);
                            case InitiatorType.CreditorCompany:
                                return string.IsNullOrEmpty(m.ShortName) ? m.FullName : m.ShortName;
                            default:
                                throw new ArgumentException(StringTable.UnknownInitiatorType());
                        }
                    }));
                    initiatorString += StringTable.Period();
                    return initiatorString;
                }
            }

            return string.Empty;
        }

        /// <summary>
        ///     Получить повестку дня
        /// </summary>
        /// <returns></returns>
        public string BuildAgendaSummary()
        {
            // Numbering here is by position among all main questions, because number increments
            // before the agenda check. Example: with the second question excluded, the third still
            // prints as 3 when it has no stored number.
            StringBuilder sb = new StringBuilder();
            List<AgendaItem> questions = MainQuestionItems();

            if (questions != null)
            {
                int number = 0;
                foreach (var question in questions)
                {
                    number++;
                    if (question.включенВповестку)
                    {
                        // A stored list number wins. The positional number is used only when the
                        // stored one is null or equals StringTable.EmptyText().
                        if (question.номерВсписке != StringTable.EmptyText() && question.номерВсписке != null)
                        {
                            sb.Append(question.номерВсписке + StringTable.Separator() + question.названиеВопроса);
                        }
                        else
                        {
                            sb.Append(number + StringTable.Separator() + question.названиеВопроса);
                        }

                        if (question.вопросБезГолосования &&
                            question.вопросБезГолосованияУстановлен == StringTable.WithoutVoteSelectedValue())
                        {
                            // Only questions marked without vote whose selection matches the
                            // StringTable value get this note.
                            sb.Append(StringTable.WithoutVoteNote()); // - вопрос без голосования
                        }

                        sb.Append(StringTable.AgendaLineEnd());
                    }
                }
            }
            else
            {
                // With no parsed meeting (MainQuestionItems returns null), four empty agenda lines
                // are written instead.
                sb.Append(StringTable.EmptyAgendaLine());
                sb.Append(StringTable.EmptyAgendaLine());
                sb.Append(StringTable.EmptyAgendaLine());
                sb.Append(StringTable.EmptyAgendaLine());
            }

            return sb.ToString();
        }

        ///<summary>
        /// Получить текст сообщения о результатах собрания кредиторов
        /// </summary>
        [Obsolete("Use GetMessageCredClaimResult2")]
        public string BuildCredClaimResult(ManagerProcedureRow procedure, ManagerRow manager, DebtorRow debtor)
        {
            StringBuilder sb = new StringBuilder();

            // Starts with the court details of the decision that introduced the procedure. Nothing
            // is added when no contact is found.
            AppendMeetingHeader(procedure, sb);

            // Missing debtor fields become StringTable placeholders; the OGRN uses its own
            // placeholder.
            string debtorName = debtor.IsShortNameNull() ? StringTable.Blank() : debtor.ShortName;
            string debtorOgrn = debtor.IsOgrnNull() ? StringTable.BlankDate() : debtor.Ogrn;
            string debtorInn = debtor.IsInnNull() ? StringTable.Blank() : debtor.Inn;

            string debtorAddress = StringTable.Blank();
            // The address is joined only when at least one of region, city, street or house is
            // non-null. Otherwise the placeholder stays.
            if (!(debtor.IsHouseNull() & debtor.IsRegionNull() & debtor.IsCityNull() & debtor.IsStreetNull()))
            {
                debtorAddress = TextUtils.JoinParts(debtor.Region, debtor.City, debtor.Street, debtor.House,
                    TextUtils.JoinMode.Standard);
            }

            string managerName = StringTable.Blank();
            // The manager's name is formatted when at least one of Column02, Column04 and Column03
            // is set; otherwise the placeholder stays.
            if (!(manager.IsColumn02Null() & manager.IsColumn04Null() & manager.IsColumn03Null()))
            {
                managerName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
            }

            string managerInn = manager.IsColumn30Null() ? StringTable.Blank() : manager.Column30;
            string managerSnils = manager.IsColumn31Null() ? StringTable.BlankDate() : ProcedureService.FormatSplitName(manager.Column31);
            string registryNumber = manager.IsColumn25Null() ? StringTable.Blank() : manager.Column25;
            string sroName;

            // Column36 is preferred for the SRO name, then Column16, each declined into the
            // genitive. The placeholder is used when both are null.
            if (manager.IsColumn36Null())
            {
                sroName = manager.IsColumn16Null() ? StringTable.Blank() : DebtorRepository2.DeclineName(manager.Column16, Padezh.Genitive);
            }
            else
            {
                sroName = DebtorRepository2.DeclineName(manager.Column36, Padezh.Genitive);
            }

            string sroOgrn = manager.IsColumn20Null() ? StringTable.BlankDate() : manager.Column20;
            string sroInn = manager.IsColumn19Null() ? StringTable.Blank() : manager.Column19;
            string sroAddress = manager.IsColumn18Null() ? StringTable.Blank() : manager.Column18;

            string meetingDate;
            if (!MeetingRow.IsMeetingDateNull())
            {
                meetingDate = MeetingRow.MeetingDate.ToShortDateString();
            }
            else
            {
                meetingDate = StringTable.Blank();
            }

            string procedureName = string.Empty;
            StringBuilder decision = new StringBuilder();
            // The decision text starts with the absentee-decision court details, which may be
            // empty. Its length later decides whether the joiner fragment or the start fragment
            // comes before the decision wording.
            AppendAbsenteeHeader(procedure, decision);

            string header = StringTable.Space();
            DeclensionFIOInfo fio = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
            string nominativeName = DeclensionExtensions.DeclineFullName(fio, Padezh.Nominative);
            string genitiveName = DeclensionExtensions.DeclineFullName(fio, Padezh.Genitive);
            OwnershipType2 kind = RecordHelper.FindAssetType(procedure.ProcedureId, null);

            string debtorDetails;
            // These three kinds describe the debtor as a person. Realization and Estate use the
            // nominative name and Restructuring the genitive; an empty result becomes the
            // placeholder.
            if (kind == OwnershipType2.Restructuring || kind == OwnershipType2.Realization || kind == OwnershipType2.Estate)
            {
                if (kind == OwnershipType2.Realization || kind == OwnershipType2.Estate)
                {
                    debtorName = nominativeName;
                }

                if (kind.Equals(OwnershipType2.Restructuring))
                {
                    debtorName = genitiveName;
                }

                if (debtorName == string.Empty)
                {
                    debtorName = StringTable.Blank();
                }

                string addressText;
                // When all four address parts are empty strings, FullAddress is used. Otherwise
                // the parts are joined, and HideAddress replaces either form with the
                // concealed-address text.
                if (debtor.Region == string.Empty && debtor.City == string.Empty && debtor.Street == string.Empty &&
                    debtor.House == string.Empty)
                {
                    addressText = StringTable.AddressPrefix() + (!debtor.HideAddress ? debtor.FullAddress : StringTable.AddressConcealed());
                }
                else
                {
                    addressText = StringTable.AddressPrefixAlt() + (!debtor.HideAddress
                        ? TextUtils.JoinParts(debtor.Region, debtor.City, debtor.Street, debtor.House, TextUtils.JoinMode.Standard)
                        : StringTable.AddressConcealed());
                }

                string otherNames = string.Empty;
                if (!debtor.IsOtherNamesNull())
                {
                    // Other names are added only when the column is set and the formatter returns
                    // text, prefixed by the joiner fragment.
                    otherNames = DebtorNameFormatter.FormatWithCount(debtor, true);
                    if (!string.IsNullOrEmpty(otherNames))
                    {
                        otherNames = StringTable.LocalText487() + otherNames;
                    }
                }

                // The debtor details list birth date, birthplace and, for Estate only, the date of
                // death, then SNILS, INN, address and other names. Missing values get placeholders
                // from GetRowValueText.
                debtorDetails = debtorName + StringTable.BirthDateLabel() +
                                ProcedureService.GetRowValueText(debtor, StringTable.BirthDateColumn(), StringTable.Blank()) +
                                StringTable.BirthPlaceLabel() +
                                ProcedureService.GetRowValueText(debtor, StringTable.BirthPlaceColumn(), StringTable.Blank()) +
                                (kind == OwnershipType2.Estate
                                    ? StringTable.DeathDateLabel() + ProcedureService.GetRowValueText(debtor, StringTable.DeathDateColumn(), StringTable.Blank())
                                    : StringTable.EmptyText()) +
                                StringTable.SnilsLabel() +
                                ProcedureService.GetRowValueText(debtor, StringTable.SnilsColumn(), StringTable.BlankDate()) +
                                StringTable.InnLabel() +
                                ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.Blank()) +
                                addressText + otherNames + StringTable.DetailsEnd();
            }
            else
            {
                // Organisations get name, OGRN, INN and address, each already replaced by a
                // placeholder when missing.
                debtorDetails = debtorName + StringTable.OgrnLabel() + debtorOgrn + StringTable.InnLabel() + debtorInn +
                                StringTable.AddressLabel() + debtorAddress + StringTable.DetailsEnd();
            }

            string managerTitle, managerKindTitle;
            // The extra fragment from StringTable is included only when Column05 is false.
            string selfRegulated = manager.Column05 ? string.Empty : StringTable.LocalText538();
            // Each kind picks a procedure name, a decision wording, the manager's role title and a
            // notice title. The result header is set only for External, Observation and
            // Restructuring; the other kinds keep the single space set earlier.
            if (kind.Equals(OwnershipType2.ExternalManagement) || kind.Equals(OwnershipType2.ExternalManagementSimplified))
            {
                procedureName = StringTable.ProcedureNameExternal();
                decision.AppendFormat(StringTable.DecisionFormatExternal(),
                    decision.Length > 0 ? StringTable.DecisionJoiner() : StringTable.DecisionStart(), selfRegulated);
                managerTitle = StringTable.ManagerTitleExternal();
                managerKindTitle = StringTable.ExternalManagerTitle();
                header = StringTable.ResultHeader();
            }
            else if (kind.Equals(OwnershipType2.Observation) || kind.Equals(OwnershipType2.ObservationSimplified))
            {
                procedureName = StringTable.ProcedureNameObservation();
                decision.AppendFormat(StringTable.DecisionFormatObservation(),
                    decision.Length > 0 ? StringTable.DecisionJoiner() : StringTable.DecisionStart(), selfRegulated);
                managerTitle = StringTable.ManagerTitleObservation();
                managerKindTitle = StringTable.TemporaryManagerTitle();
                header = StringTable.ResultHeader();
            }
            else if (kind.Equals(OwnershipType2.Restructuring))
            {
                procedureName = StringTable.ProcedureNameRestructuring();
                decision.AppendFormat(StringTable.DecisionFormatFinancial(),
                    decision.Length > 0 ? StringTable.DecisionJoinerFinancial() : StringTable.DecisionStartFinancial(), selfRegulated);
                managerTitle = StringTable.ManagerTitleFinancial();
                managerKindTitle = StringTable.FinancialManagerTitle();
                header = StringTable.ResultHeader();
            }
            else if (kind.Equals(OwnershipType2.Realization))
            {
                // For Realization, the procedure name depends on whether the debtor is a sole
                // trader.
                procedureName = !debtor.IsSoleTrader ? StringTable.ProcedureNameRealization() : StringTable.ProcedureNameRealizationAlt();
                decision.AppendFormat(StringTable.DecisionFormatFinancial(),
                    decision.Length > 0 ? StringTable.DecisionJoinerFinancial() : StringTable.DecisionStartFinancial(), selfRegulated);
                managerTitle = StringTable.ManagerTitleFinancial();
                managerKindTitle = StringTable.FinancialManagerTitle();
            }
            else if (kind == OwnershipType2.Estate)
            {
                // For Estate, the procedure name comes from DescribeElrolorStatus followed by the
                // separator, not from a fixed StringTable entry.
                procedureName = ProcedureService.DescribeElrolorStatus(procedure, debtor) + StringTable.Separator();
                decision.AppendFormat(StringTable.DecisionFormatFinancial(),
                    decision.Length > 0 ? StringTable.DecisionJoinerFinancial() : StringTable.DecisionStartFinancial(), selfRegulated);
                managerTitle = StringTable.ManagerTitleFinancial();
                managerKindTitle = StringTable.FinancialManagerTitle();
            }
            else if (kind.Equals(OwnershipType2.Recovery))
            {
                procedureName = StringTable.ProcedureNameRecovery();
                decision.AppendFormat(StringTable.DecisionFormatCompetitive(),
                    decision.Length > 0 ? StringTable.DecisionJoinerCompetitive() : StringTable.DecisionStartCompetitive(), selfRegulated);
                managerTitle = StringTable.ManagerTitleCompetitive();
                managerKindTitle = StringTable.CompetitiveManagerTitle();
            }
            else
            {
                // Any kind not matched above, including Competitive, Primary and Secondary, gets
                // the competitive wording.
                procedureName = StringTable.ProcedureNameCompetitive();
                decision.AppendFormat(StringTable.DecisionFormatCompetitive(),
                    decision.Length > 0 ? StringTable.DecisionJoinerCompetitive() : StringTable.DecisionStartCompetitive(), selfRegulated);
                managerTitle = StringTable.ManagerTitleCompetitive();
                managerKindTitle = StringTable.CompetitiveManagerTitle();
            }

            // The manager block lists name, INN, SNILS, role, registry number, then the SRO's
            // name, OGRN, INN and address, followed by the notice opening.
            string result = header + debtorDetails + procedureName + decision.ToString() + managerName +
                            StringTable.ManagerInnLabel() + managerInn + StringTable.SnilsLabel() + managerSnils +
                            StringTable.ManagerRoleLabel() + managerTitle + StringTable.RegistryNumberLabel() +
                            registryNumber + StringTable.SroLabel() + sroName + StringTable.OgrnLabel() + sroOgrn +
                            StringTable.InnLabel() + sroInn + StringTable.AddressLabel() + sroAddress +
                            StringTable.ManagerDetailsEnd() + Environment.NewLine + Environment.NewLine +
                            StringTable.MeetingNoticeIntro() + managerKindTitle + StringTable.NoticeMiddle();
            result += IsCompleted() ? StringTable.CompletedText() : StringTable.NotCompletedText();

            // For these procedure kinds, the debtor name in the closing sentence is replaced by
            // the genitive full name computed earlier from the debtor row.
            if (procedure.ProcedureKind == StringTable.LocalText596() || procedure.ProcedureKind == StringTable.LocalText594() ||
                procedure.ProcedureKind == StringTable.CachedString832())
            {
                debtorName = genitiveName;
            }

            result = result + debtorName + StringTable.LocalText487();
            // A completed meeting gets its date, a note on whether voting was absent or in person,
            // and the list of decisions, where questions marked without vote count as not voted.
            if (IsCompleted())
            {
                result = result + StringTable.HeldOnLabel() + meetingDate + StringTable.HeldOnEnd();
                if (IsAbsenteeRegistered())
                {
                    result += StringTable.AbsentVotingNote();
                }
                else
                {
                    result += StringTable.PresenceNote();
                }

                result += Environment.NewLine;
                result += BuildVoteResults(true);
            }
            else
            {
                // A meeting not held gets its date, an absent-meeting note when flagged, and the
                // fixed reason text.
                result = result + StringTable.NotHeldOnLabel() + meetingDate + StringTable.NotHeldOnEnd();
                if (IsAbsenteeRegistered())
                {
                    result += StringTable.AbsentNotHeldNote();
                }
                else
                {
                    result += StringTable.LocalText487();
                }

                result += StringTable.NotHeldReason();
            }

            sb.Append(result);
            return sb.ToString();
        }

        /// <summary>
        ///     Принятые решения по вопросам повестки
        /// </summary>
        public string BuildVoteResults(bool withoutVoteAsNoVote = false)
        {
            // Lists decisions in this order: main, request, then additional questions.
            // GetQuestions always fills номерВсписке, so the running counter is used only when
            // that value equals StringTable.EmptyText().
            StringBuilder sb = new StringBuilder();
            List<AgendaItem> mainQuestions = MainQuestionItems();
            List<AgendaItem> requestQuestions = RequestQuestionItems();
            List<AgendaItem> additionalQuestions = AdditionalQuestionItems();
            int number = 1;
            foreach (AgendaItem question in mainQuestions)
            {
                string listNumber = question.номерВсписке != StringTable.EmptyText() && question.номерВсписке != null
                    ? question.номерВсписке
                    : number.ToString();
                if (question.включенВповестку)
                {
                    // "No vote" is printed when the question is marked without vote and selected
                    // as such, or, when withoutVoteAsNoVote is true, whenever it is marked without
                    // vote.
                    if (question.вопросБезГолосования && question.вопросБезГолосованияУстановлен == StringTable.WithoutVoteSelectedValue() ||
                        withoutVoteAsNoVote && question.вопросБезГолосования)
                    {
                        sb.AppendLine(string.Format(StringTable.ResultLineFormat(), listNumber, StringTable.NoVoteText()));
                    }
                    else
                    {
                        // Main questions use their own line format. Request and additional
                        // questions share ResultLineFormat.
                        sb.AppendLine(string.Format(StringTable.MainResultLineFormat(), listNumber, question.принятоеРешение));
                    }

                    number++;
                }
            }

            // Every request question is printed, with no agenda check. Because GetQuestions
            // renumbers them, they show 1, 2 and so on even after main questions 1 and 2.
            foreach (AgendaItem question in requestQuestions)
            {
                string listNumber = question.номерВсписке != StringTable.EmptyText() && question.номерВсписке != null
                    ? question.номерВсписке
                    : number.ToString();
                sb.AppendLine(string.Format(StringTable.ResultLineFormat(), listNumber, question.принятоеРешение));
                number++;
            }

            foreach (AgendaItem question in additionalQuestions)
            {
                // Additional questions print only when on the agenda, but their stored numbers
                // count every additional question. Included ones at positions 1 and 3 print as 1
                // and 3.
                if (question.включенВповестку)
                {
                    string listNumber = question.номерВсписке != StringTable.EmptyText() && question.номерВсписке != null
                        ? question.номерВсписке
                        : number.ToString();
                    if (question.вопросБезГолосования && question.вопросБезГолосованияУстановлен == StringTable.WithoutVoteSelectedValue() ||
                        withoutVoteAsNoVote && question.вопросБезГолосования)
                    {
                        sb.AppendLine(string.Format(StringTable.ResultLineFormat(), listNumber, StringTable.NoVoteText()));
                    }
                    else
                    {
                        sb.AppendLine(string.Format(StringTable.ResultLineFormat(), listNumber, question.принятоеРешение));
                    }

                    number++;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        ///     Сведения о судебном акте о введении процедуры
        /// </summary>
        public void AppendMeetingHeader(ManagerProcedureRow procedure, StringBuilder str)
        {
            ManagerProcedureRow row = procedure;
            // The court contact is loaded by IdentifierValue2. With no contact found, nothing is
            // appended, not even the case number.
            BankContactCollection contacts = AddressRepository.LoadByKey(row.IdentifierValue2, null, null);
            if (contacts.Contacts.Count > 0)
            {
                ContactRow contact = contacts.Contacts[0];

                // The court wording depends on ShortValue1 cast to VoteResult2, the contact's
                // column value, CourtName, and the true flag.
                string court = FoundationInfoFactory.FormatCourtName((VoteResult2)procedure.ShortValue1,
                    ProcedureService.GetRowValueText(contact, StringTable.LocalText704(), StringTable.Blank()),
                    procedure.CourtName, true);

                str.Append(court);
                str.AppendFormat(StringTable.DecisionDateFormat(), row.DateValue1.ToShortDateString());

                // The end date is added only when DateValue13 is set.
                if (!row.IsDateValue13Null())
                    str.AppendFormat(StringTable.ValidUntilFormat(), row.DateValue13.ToShortDateString());

                str.Append(StringTable.NumberPrefix());
                // When the case number lacks the number-sign fragment, a dash is inserted before
                // it.
                if (row.CaseNumber.IndexOf(StringTable.NumberSign()) == -1)
                    str.Append(StringTable.Dash());
                str.Append(row.CaseNumber);
            }
        }

        /// <summary>
        ///     Сведения о судебном акте для заочного собрания
        /// </summary>
        public void AppendAbsenteeHeader(ManagerProcedureRow procedure, StringBuilder str)
        {
            ManagerProcedureRow row = procedure;
            // Returns early, appending nothing, when MatchesKindByMainIndex holds for the
            // procedure.
            if (FoundationInfoFactory.MatchesKindByMainIndex(procedure))
            {
                return;
            }

            BankContactCollection contacts = AddressRepository.LoadByKey(row.IdentifierValue2, null, null);
            if (contacts.Contacts.Count > 0)
            {
                ContactRow contact = contacts.Contacts[0];

                // Mirrors AppendMeetingHeader but reads ShortValue2, AltCourtName, DateValue3 and
                // DateValue14, passes false, and ends with a space so later text does not run into
                // the case number.
                string court = FoundationInfoFactory.FormatCourtName((VoteResult2)procedure.ShortValue2,
                    ProcedureService.GetRowValueText(contact, StringTable.LocalText704(), StringTable.Blank()),
                    procedure.AltCourtName, false);

                str.Append(court);
                str.AppendFormat(StringTable.DecisionDateFormat(), row.DateValue3.ToShortDateString());

                if (!row.IsDateValue14Null())
                    str.AppendFormat(StringTable.ValidUntilFormat(), row.DateValue14.ToShortDateString());

                str.Append(StringTable.NumberPrefix());
                if (row.CaseNumber.IndexOf(StringTable.NumberSign()) == -1)
                    str.Append(StringTable.Dash());
                str.Append(row.CaseNumber).Append(StringTable.Space());
            }
        }

        /// <summary>
        /// Зарегистрировать участника собрания
        /// </summary>
        public static void RegisterCreditor(Guid managerId, CreditorMember creditor)
        {
            // Builds a single-row dataset for the member under the given procedure id and inserts
            // it. Duplicates within the call are impossible, as only one row is added.
            CreditorListDataSet tree = new CreditorListDataSet();
            AddCreditorToGroup(managerId, creditor, tree);
            RecordService2.InsertRecords(tree);
        }

        /// <summary>
        /// Обновить участника собрания по набору значений
        /// </summary>
        public static void RegisterCreditorFromDictionary(Guid managerId, IDictionary<string, object> values)
        {
            // Expects nested dictionaries under the address and passport keys and string values
            // under the other keys. A missing key fails at the indexer, and a value of another
            // type fails the cast.
            IDictionary<string, object> address = (IDictionary<string, object>)values[StringTable.AddressKey()];
            // Loads the existing record by the id string and edits its first row, so the record
            // must already exist.
            CreditorListDataSet tree = RecordService2.LoadRecords(new Guid((string)values[StringTable.IdKey()]));
            CreditorListRow row = tree.Creditors[0];
            IDictionary<string, object> passport = (IDictionary<string, object>)values[StringTable.PassportKey()];
            string serial = (string)passport[StringTable.SerialKey()];
            string number = (string)passport[StringTable.NumberKey()];
            string givenBy = (string)passport[StringTable.GivenByKey()];
            // Passport text needs serial, number and issuer. Otherwise the StringTable empty text
            // is stored.
            if (!string.IsNullOrEmpty(serial) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(givenBy))
            {
                row.PassportData = string.Format(StringTable.PassportFormat(), serial, number, givenBy);
            }
            else
            {
                row.PassportData = StringTable.EmptyText();
            }

            row.ManagerId = managerId;
            row.FullName = (string)values[StringTable.FullNameKey()];
            row.Document = (string)values[StringTable.DocumentKey()];
            // The role is parsed from the status title through EnumTitles. RepresentativeName and
            // CanVote are not touched by this update.
            row.Role = (byte)EnumTitles.Parse(typeof(CreditorRole), (string)values[StringTable.StatusKey()]);
            row.Address = (string)address[StringTable.AddressStringKey()];
            RecordService2.UpdateRecords(tree);
        }

        /// <summary>
        /// Бюллетени по вопросам собрания
        /// </summary>
        public BulletinDraft[] BuildBulletins()
        {
            // Bulletins are added in this order: main, request, then additional questions, so
            // index zero is the first main question when one exists. ParticipantCount relies on
            // that index.
            List<AgendaItem> mainQuestions = MainQuestionItems();
            List<AgendaItem> additionalQuestions = AdditionalQuestionItems();
            List<AgendaItem> requestQuestions = RequestQuestionItems();
            List<BulletinDraft> bulletins = new List<BulletinDraft>();
            if (mainQuestions != null)
            {
                foreach (AgendaItem item in mainQuestions)
                {
                    BulletinDraft bulletin = new BulletinDraft();
                    bulletin.BulletinType = item.типБюллетеня;
                    bulletin.Title = item.названиеВопроса;
                    bulletin.IsEnabled = item.включенВповестку;
                    bulletin.IsLocked = item.учетГолосовЗалогКредиторов;
                    bulletin.CustomText = item.номерВсписке;
                    bulletins.Add(bulletin);
                }
            }

            if (requestQuestions != null)
            {
                foreach (AgendaItem item in requestQuestions)
                {
                    BulletinDraft bulletin = new BulletinDraft();
                    // Request questions always get the Bulletin9 type and are always enabled,
                    // whatever their stored agenda flag.
                    bulletin.BulletinType = BulletinTypes.Bulletin9;
                    bulletin.Title = item.названиеВопроса;
                    bulletin.IsEnabled = true;
                    bulletin.IsLocked = item.учетГолосовЗалогКредиторов;
                    bulletin.CustomText = item.номерВсписке;
                    bulletins.Add(bulletin);
                }
            }

            if (additionalQuestions != null)
            {
                int number = 1;
                foreach (AgendaItem item in additionalQuestions)
                {
                    BulletinDraft bulletin = new BulletinDraft();
                    bulletin.BulletinType = item.типБюллетеня;
                    bulletin.Title = item.названиеВопроса;
                    bulletin.IsEnabled = item.включенВповестку;
                    bulletin.IsLocked = item.учетГолосовЗалогКредиторов;
                    // Included additional questions are renumbered 1, 2 and so on; excluded ones
                    // keep their stored number. Example: [included, excluded, included] gives "1",
                    // "2", "2", because the excluded one's stored number is its position.
                    bulletin.CustomText = item.включенВповестку ? number.ToString() : item.номерВсписке;
                    bulletins.Add(bulletin);
                    if (item.включенВповестку)
                    {
                        number++;
                    }
                }
            }

            if (bulletins.Count == 0)
            {
                // Returns null rather than an empty array when there are no questions, including
                // when no meeting is parsed.
                return null;
            }

            return bulletins.ToArray();
        }

        /// <summary>
        /// Список вопросов в собрании
        /// </summary>
        private List<AgendaItem> GetQuestions(
            AgendaItemType questionType = AgendaItemType.Unknown)
        {
            // Returns null when no meeting is parsed. Questions must be present, because its
            // arrays are read without null checks.
            if (_meeting == null)
            {
                return null;
            }

            SortedQuestions mainQuestions = _meeting.Questions;

            var list = new List<Question>();
            switch (questionType)
            {
                case AgendaItemType.Unknown:
                    list.AddRange(mainQuestions.MainQuestions);
                    // Renumbering writes ListNumber into the Question objects inside _meeting, so
                    // the next date setter serializes these numbers into MeetingJson.
                    AddNumberToQuestions(mainQuestions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    list.AddRange(mainQuestions.AdditionalQuestions);
                    AddNumberToQuestions(mainQuestions.Suggestions, AgendaItemType.RequestQuestion);
                    list.AddRange(mainQuestions.Suggestions);
                    break;
                case AgendaItemType.MainQuestion:
                    list.AddRange(mainQuestions.MainQuestions);
                    break;
                case AgendaItemType.AdditionalQuestions:
                    AddNumberToQuestions(mainQuestions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    list.AddRange(mainQuestions.AdditionalQuestions);
                    break;
                case AgendaItemType.RequestQuestion:
                    AddNumberToQuestions(mainQuestions.Suggestions, AgendaItemType.RequestQuestion);
                    list.AddRange(mainQuestions.Suggestions);
                    break;
            }

            List<AgendaItem> questions = new List<AgendaItem>();
            // number is the position in the combined list. Main questions without a ListNumber get
            // that position, while additional and request questions already carry numbers from
            // AddNumberToQuestions.
            int number = 0;
            foreach (Question question in list)
            {
                var item = new AgendaItem();
                number++;
                item.названиеВопроса = question.Title;
                item.статусВопроса = question.Status;
                item.типРасчетаГолосов = question.VoteCalculationType;
                item.учетГолосовЗалогКредиторов = question.IsVoteCountingMortgageCreditor;
                // The bulletin type string is mapped to the enum, and unknown strings become
                // Bulletin1.
                item.типБюллетеня = GetBulletTypeValue(question.BulletinType);
                item.формулировкаРешения = question.Decision;
                item.формулировкаОтвета = question.Answer;
                item.включенВповестку = question.IsInAgenda;
                item.вопросБезГолосования = question.IsWithoutVote;
                item.вопросБезГолосованияУстановлен = question.WithoutVoteSelected;
                item.принятоеРешение = question.AcceptedDecision;
                if (question.LinkSuggestionToAdditional.HasValue)
                {
                    // The link is kept as text, and only when a value is present.
                    item.привязкаЗаявкиКдопВопросу = question.LinkSuggestionToAdditional.ToString();
                }

                item.номерВсписке = string.IsNullOrEmpty(question.ListNumber) ? number.ToString() : question.ListNumber;
                if (question.Vote != null)
                {
                    item.ГолосованиеПоВопросу = question.Vote;
                    item.ГолосаПользователей = question.Vote.UserVotes;
                    // Vote variants are copied into new VoteResult objects. UserVotes and the Vote
                    // object itself are shared with _meeting, not copied.
                    item.ВариантыГолосования = new List<VoteResult>();
                    if (question.Vote.VoteVariants != null)
                    {
                        foreach (VoteVariant voteVariant in question.Vote.VoteVariants)
                        {
                            VoteResult voteResult = new VoteResult
                            {
                                НазваниеВарианта = voteVariant.VariantName,
                                ЗначениеОтвета = voteVariant.AnswerValue,
                                КоличествоГолосов = voteVariant.VoteCount,
                                ТребованияСумма = voteVariant.ClaimSum
                            };
                            item.ВариантыГолосования.Add(voteResult);
                        }
                    }
                }

                questions.Add(item);
            }

            return questions;
        }

        /// <summary>
        /// Добавляем номера вопросов по соответствующему типу
        /// </summary>
        /// <param name="questions"></param>
        /// <param name="questionType"></param>
        private void AddNumberToQuestions(Question[] questions,
            AgendaItemType questionType = AgendaItemType.Unknown)
        {
            // Only additional and request questions are renumbered, from 1 in array order,
            // overwriting any stored ListNumber. The array must be non-null.
            switch (questionType)
            {
                case AgendaItemType.AdditionalQuestions:
                case AgendaItemType.RequestQuestion:
                    int listNumber = 1;
                    foreach (Question item in questions)
                    {
                        item.ListNumber = listNumber.ToString();
                        listNumber++;
                    }

                    break;
            }
        }

        /// <summary>
        /// Two independent counters number voters and non-voters in list order. Example: [votes,
        /// does not, votes] gets NumberInclude 1, NumberNotInclude 1, NumberInclude 2. The list is
        /// changed in place and returned as is.
        /// </summary>
        private List<AssemblyParticipant> AfterLoadList(List<AssemblyParticipant> list)
        {
            int forVotersCounter = 1;
            int notVotersCounter = 1;
            foreach (var item in list)
            {
                if (item.CanVote)
                {
                    item.NumberInclude = forVotersCounter;
                    forVotersCounter++;
                }
                else
                {
                    item.NumberNotInclude = notVotersCounter;
                    notVotersCounter++;
                }
            }

            return list;
        }

        private BulletinTypes GetBulletTypeValue(string BulletinTypeString)
        {
            // Anything not matched, including null, stays Bulletin1. The cases are tested in order
            // and the first equal key wins.
            var type = BulletinTypes.Bulletin1;
            switch (BulletinTypeString)
            {
                case var _ when BulletinTypeString == StringTable.Bulletin1Key():
                    type = BulletinTypes.Bulletin1;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin2Key():
                    type = BulletinTypes.Bulletin2;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin3Key():
                    type = BulletinTypes.Bulletin3;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin4Key():
                    type = BulletinTypes.Bulletin4;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin5Key():
                    type = BulletinTypes.Bulletin5;
                    break;
                case var _ when BulletinTypeString == StringTable.BulletinBuilderKey():
                    type = BulletinTypes.BulletinBuilder;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin8Key():
                    type = BulletinTypes.Bulletin8;
                    break;
                case var _ when BulletinTypeString == StringTable.Bulletin9Key():
                    type = BulletinTypes.Bulletin9;
                    break;
                case var _ when BulletinTypeString == StringTable.BulletinUserKey():
                    type = BulletinTypes.BulletinUser;
                    break;
            }

            return type;
        }

        /// <summary>
        ///     Возвращает статус кредитора
        /// </summary>
        /// <param name="status">Статус кредитора</param>
        private string GetCreditorStatus(string status)
        {
            // Keys 1 to 5 are translated to titles, keys 6 to 12 are returned unchanged, and
            // anything else gives an empty string.
            string statusCreditor = string.Empty;
            switch (status)
            {
                case var _ when status == StringTable.CreditorStatusKey1():
                    statusCreditor = StringTable.CreditorStatusTitle1();
                    break;
                case var _ when status == StringTable.CreditorStatusKey2():
                    statusCreditor = StringTable.CreditorStatusTitle2();
                    break;
                case var _ when status == StringTable.CreditorStatusKey3():
                    statusCreditor = StringTable.CreditorStatusTitle3();
                    break;
                case var _ when status == StringTable.CreditorStatusKey4():
                    statusCreditor = StringTable.CreditorStatusTitle4();
                    break;
                case var _ when status == StringTable.CreditorStatusKey5():
                    statusCreditor = StringTable.CreditorStatusTitle5();
                    break;
                case var _ when status == StringTable.CreditorStatusKey6() ||
                                status == StringTable.CreditorStatusKey7() ||
                                status == StringTable.CreditorStatusKey8() ||
                                status == StringTable.CreditorStatusKey9() ||
                                status == StringTable.CreditorStatusKey10() ||
                                status == StringTable.CreditorStatusKey11():
                    statusCreditor = status;
                    break;
                case var _ when status == StringTable.CreditorStatusKey12():
                    statusCreditor = status;
                    break;
            }

            return statusCreditor;
        }

        /// <summary>
        /// Добавить участника в таблицу зарегистрированных
        /// </summary>
        /// <param name="manager_id">ID процедуры</param>
        /// <param name="creditor">Участник собрания</param>
        /// <param name="tree">Таблица участников</param>
        private static void AddCreditorToGroup(Guid manager_id, CreditorMember creditor, CreditorListDataSet tree)
        {
            try
            {
                // CreateRecord supplies the new row. It joins the table only through the check
                // below.
                CreditorListRow group = RecordService2.CreateRecord(tree);

                // Passport text needs a Passport object and all of serial, number and issuer;
                // otherwise it is an empty string.
                if (creditor.Passport != null && !string.IsNullOrEmpty(creditor.Passport.Serial) &&
                    !string.IsNullOrEmpty(creditor.Passport.Number) && !string.IsNullOrEmpty(creditor.Passport.GivenBy))
                {
                    group.PassportData = string.Format(StringTable.PassportFormat(), creditor.Passport.Serial,
                        creditor.Passport.Number, creditor.Passport.GivenBy);
                }
                else
                {
                    group.PassportData = string.Empty;
                }

                group.Id = !creditor.Id.HasValue ? Guid.Empty : creditor.Id.Value;
                group.ManagerId = manager_id;
                group.FullName = creditor.FullName;
                if (creditor.RepresentativeName != null)
                {
                    group.RepresentativeName = creditor.RepresentativeName;
                }

                group.Document = creditor.Document;
                // The role is parsed from the member's Status through EnumTitles. The Address must
                // be non-null, because its AddressString is read directly.
                group.Role = (byte)EnumTitles.Parse(typeof(CreditorRole), creditor.Status);

                group.Address = creditor.Address.AddressString;

                group.CanVote = creditor.CanVote;

                // Adds the row only when the table finds no existing row for this Id. Members
                // without an Id all map to Guid.Empty, so only the first of them is kept.
                DataRow rowCreditor = tree.Creditors.Rows.Find(group.Id);
                if (tree.Creditors.Rows.IndexOf(rowCreditor) == -1)
                {
                    tree.Creditors.AddCreditorsRow(group);
                }
            }
            catch (Exception e)
            {
                // Any failure is rethrown with a StringTable message and the original as the inner
                // exception.
                throw new Exception(StringTable.AddCreditorError(), e);
            }
        }

        private void DeserializeMeeting(string value)
        {
            // Replaces _meeting entirely. No SerializerSettings are passed, so dates are read with
            // JsonConvert's default handling rather than the configured format.
            _meeting = JsonConvert.DeserializeObject<Meeting>(value);
        }

        private void DeserializeAbsenteeResult(string value)
        {
            // Replaces the cached absentee result. Like DeserializeMeeting, it passes no
            // SerializerSettings.
            _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(value);
        }

        /// <summary>
        /// True when any main or additional question counts mortgage-creditor votes. Request
        /// questions are not checked, and both arrays must be non-null.
        /// </summary>
        public bool HasMortgageQuestions()
        {
            if (_meeting == null || _meeting.Questions == null)
            {
                return false;
            }

            if (!_meeting.Questions.MainQuestions.Any(r => r.IsVoteCountingMortgageCreditor))
            {
                return _meeting.Questions.AdditionalQuestions.Any(r => r.IsVoteCountingMortgageCreditor);
            }

            return true;
        }

        /// <summary>
        /// Saves the dataset first, then updates appointments from the first row, and only when a
        /// row exists.
        /// </summary>
        public void SaveDataSet()
        {
            BulletinRepository.UpdateBulletins(meetings);
            if (meetings.Meetings.Count > 0)
            {
                MeetingAppointmentService.UpdateMeetingAppointments(meetings.Meetings[0]);
            }
        }

        public CreditorMeetingRow LoadFirstRow()
        {
            // Passes the whole dataset to InsertBulletins and returns the row it gives back.
            return BulletinRepository.InsertBulletins(meetings);
        }

        /// <summary>
        /// Сохранить данные собрания
        /// </summary>
        public bool SaveMeeting()
        {
            // The result of CanDeleteBulletin becomes the return value. The procedure link update
            // and the removal of the appointment link run whatever it returns; demand records are
            // removed only when it returns true.
            bool saved = BulletinRepository.CanDeleteBulletin(MeetingRow, true);
            UpdateLinkedId(MeetingRow.ManProcId, (ProcedureStage)MeetingRow.MeetingType, MeetingRow.Id);
            AppointmentService.DeleteAppointmentLink(MeetingRow.ManProcId, MeetingRow.Id, null);
            if (saved)
            {
                DemandService.DeleteByItemAndProcedure(MeetingRow.Id, MeetingRow.ManProcId, DbConnectionManager.Connection, null);
            }

            return saved;
        }

        /// <summary>
        /// Обновляет ссылку процедуры на последнее собрание соответствующего вида
        /// </summary>
        /// <param name="managerId"></param>
        /// <param name="meetingType"></param>
        /// <param name="meetingId"></param>
        public void UpdateLinkedId(Guid managerId, ProcedureStage meetingType, Guid meetingId)
        {
            // When the procedure's reference for this meeting kind points at meetingId, it moves
            // to the first meeting FetchByMeetingType returns, or to Guid.Empty when there is
            // none. The procedure is saved only in that case, and the lookup must find the
            // procedure.
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(managerId);
            ManagerProcedureRow procedure = procedures.Procedures[0];
            MeetingDataSet latest = BulletinRepository.FetchByMeetingType(managerId, meetingType);
            switch (meetingType)
            {
                case ProcedureStage.Stage0:
                case ProcedureStage.Stage1:
                    // Stage0 and Stage1 share IdentifierValue9, and only they also copy the new
                    // meeting's date into DateValue5. With no remaining meeting, DateValue5 keeps
                    // its old value.
                    if (procedure.IdentifierValue9.Equals(meetingId))
                    {
                        if (latest.Meetings.Count > 0)
                        {
                            procedure.IdentifierValue9 = latest.Meetings[0].Id;
                            procedure.DateValue5 = latest.Meetings[0].MeetingDate.Date;
                        }
                        else
                        {
                            procedure.IdentifierValue9 = Guid.Empty;
                        }

                        ProcedureService.UpdateBookings(procedures, null);
                    }
                    break;
                case ProcedureStage.Stage2:
                    // Example: if IdentifierValue10 equals meetingId and the lookup returns one
                    // meeting M2, the reference becomes M2's id and the procedure is saved.
                    if (procedure.IdentifierValue10.Equals(meetingId))
                    {
                        if (latest.Meetings.Count > 0)
                            procedure.IdentifierValue10 = latest.Meetings[0].Id;
                        else
                            procedure.IdentifierValue10 = Guid.Empty;

                        ProcedureService.UpdateBookings(procedures, null);
                    }

                    break;
                case ProcedureStage.Stage3:
                    if (procedure.IdentifierValue11.Equals(meetingId))
                    {
                        if (latest.Meetings.Count > 0)
                            procedure.IdentifierValue11 = latest.Meetings[0].Id;
                        else
                            procedure.IdentifierValue11 = Guid.Empty;

                        ProcedureService.UpdateBookings(procedures, null);
                    }

                    break;
                // Stage4 uses IdentifierValue12. A stage not listed in the switch changes nothing.
                case ProcedureStage.Stage4:
                    if (procedure.IdentifierValue12.Equals(meetingId))
                    {
                        if (latest.Meetings.Count > 0)
                            procedure.IdentifierValue12 = latest.Meetings[0].Id;
                        else
                            procedure.IdentifierValue12 = Guid.Empty;

                        ProcedureService.UpdateBookings(procedures, null);
                    }

                    break;
            }
        }

        /// <summary>
        /// Returns the live table, so edits made through the TableSource consumer also change the
        /// row this helper reads.
        /// </summary>
        public override DataTable BuildTable()
        {
            return meetings.Meetings;
        }
    }
}
