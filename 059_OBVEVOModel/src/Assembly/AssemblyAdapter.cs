/*
 * Wraps one assembly record, held as the first row of an AssemblyDS dataset. Alongside it sit a
 * Meeting object parsed from the row's json column and an AbsenteeMeetingResult parsed from
 * absent_params. Date setters write the row column, copy the value into _meeting and reserialize
 * the whole meeting into json, so columns and json stay in step; the Json setter works the other
 * way and pushes a new meeting's dates into the row. Participant list getters rebuild their lists
 * from _meeting.Members on every read, and AssemblyParticipantList first recomputes the four
 * shared claim totals that the percentage calculations divide by. The GetMessage* methods compose
 * notice and result texts from these dates, addresses and agenda texts, and UpdateToDB, CreateToDB
 * and DeleteToDB hand the dataset to the BO layer.
 */
using GARTARO.NameDeclension.Core;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Text;
using Newtonsoft.Json;
using System.Data;
using System.Linq;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Model.Base;
using BO = OBVEVO.Data.BO;

namespace OBVEVO.Model.Assembly
{
    /// <summary>
    /// Each instance owns one dataset. Every getter and setter reaches the record through
    /// _assemblyRow, which always takes index 0 of the Assembly table, so any extra rows in a
    /// passed-in dataset are ignored.
    /// </summary>
    public class AssemblyAdapter : BaseAdapter
    {
        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(AssemblyAdapter));

        /// <summary>
        /// The default constructor assigns it, and the chained constructors then replace it, which
        /// C# permits for a readonly field inside constructors. A null value makes _assemblyRow
        /// return null; an empty Assembly table makes it throw on indexing.
        /// </summary>
        private readonly AssemblyDS _assemblyDS = null;

        /// <summary>
        /// Working copy of the meeting parsed from the row's json. Date setters and the Json setter
        /// change it and serialize it back. Most read-only properties and list getters use it
        /// directly, so it has to be populated before they are called.
        /// </summary>
        private Meeting _meeting;

        /// <summary>
        /// Parsed from absent_params. Only the constructors, the Json setter,
        /// JsonParametersForAbsenteeAssembly and AssemblyDateAsqWithSolutions refresh it. Its
        /// readers use null-conditional access and fall back to default values when it is null.
        /// </summary>
        private AbsenteeMeetingResult _meetingForAbsenteeAssembly;

        /// <summary>
        /// Creates a fresh record. AssemblyBO.NewAssemblyDatesRow builds the row, which is added to
        /// a new dataset, marked not done and incomplete, and has its author, message and
        /// document/registration window columns set to null. Every other constructor chains to this
        /// one, so these defaults always run first; the chained body then swaps in its own dataset
        /// or keeps this row.
        /// </summary>
        public AssemblyAdapter()
        {
            _assemblyDS = new AssemblyDS();
            AssemblyDS.AssemblyRow newAssembly = BO.AssemblyBO.NewAssemblyDatesRow(_assemblyDS);
            // The row has to be in the table before the flag assignments below, because
            // _assemblyRow reads Assembly[0] rather than the local variable.
            _assemblyDS.Assembly.AddAssemblyRow(newAssembly);
            _assemblyRow.done = false;
            _assemblyRow.incomplete = true;
            _assemblyRow.inspection_address = false;
            // After these calls the document and registration getters cannot be read until values
            // are set, because a typed column holding DB null throws when read through its
            // property.
            _assemblyRow.SetauthorNull();
            _assemblyRow.SetmsgInFedresursDateNull();
            _assemblyRow.SetmsgInFedresursNumberNull();
            _assemblyRow.Setassembly_doc_beginNull();
            _assemblyRow.Setassembly_doc_endNull();
            _assemblyRow.Setassembly_reg_beginNull();
            _assemblyRow.Setassembly_reg_endNull();
            // Parses whatever json and absent_params the new row carries, so _meeting and
            // _meetingForAbsenteeAssembly start from the values NewAssemblyDatesRow put there.
            _deserializedQuestions(_assemblyRow.json);
            _deserializedParametersForAbsenteeAssembly(_assemblyRow.absent_params);
        }

        /// <summary>
        /// Loads an existing record by id and discards the dataset from the default constructor.
        /// The meeting and absentee parameters are re-parsed only when the lookup returned at least
        /// one row; otherwise _meeting keeps the values parsed from the discarded default row.
        /// </summary>
        public AssemblyAdapter(Guid assemblyId)
            : this()
        {
            _assemblyDS = BO.AssemblyBO.GetByID(assemblyId);
            if (_assemblyDS.Assembly.Count > 0)
            {
                _deserializedQuestions(_assemblyRow.json);
                _deserializedParametersForAbsenteeAssembly(_assemblyRow.absent_params);
            }
        }

        /// <summary>
        /// Looks up the current assembly of the given type for a procedure and date. manproc_id is
        /// written to the default row before the lookup, so when nothing is found the adapter still
        /// holds a new, unsaved record bound to that procedure. When a match exists, its dataset
        /// replaces the default one and only json is re-parsed. absent_params is not, so
        /// _meetingForAbsenteeAssembly reflects the default row until the Json setter or
        /// AssemblyDateAsqWithSolutions refreshes it.
        /// </summary>
        public AssemblyAdapter(Guid manProcId, DateTime dateAssembly, AssemblyType assemblyType = AssemblyType.Creditors) : this()
        {
            AssemblyDS.AssemblyRow assemblyRow = _assemblyRow;
            assemblyRow.manproc_id = manProcId;
            AssemblyDS assemblyDS = BO.AssemblyBO.GetCurrentAssembly(manProcId, dateAssembly, assemblyType);
            if (assemblyDS.Assembly.Count > 0)
            {
                _assemblyDS = assemblyDS;
                _deserializedQuestions(_assemblyRow.json);
            }
        }

        /// <summary>
        /// Wraps the caller's dataset directly, so edits made through this adapter change the
        /// caller's rows. Only json is re-parsed here; the absentee parameters keep the default
        /// row's values.
        /// </summary>
        public AssemblyAdapter(AssemblyDS assemblyDS) : this()
        {
            _assemblyDS = assemblyDS;
            _deserializedQuestions(_assemblyRow.json);
        }

        /// <summary>
        /// ImportRow copies the given row into a new dataset, so changes made through this adapter
        /// do not reach the caller's table. As with the dataset constructor, absent_params is not
        /// re-parsed.
        /// </summary>
        public AssemblyAdapter(AssemblyDS.AssemblyRow assemblyRow) : this()
        {
            _assemblyDS = new AssemblyDS();
            _assemblyDS.Assembly.ImportRow(assemblyRow);
            _deserializedQuestions(_assemblyRow.json);
        }

        /// <summary>
        /// Single access point to the record. It returns null only when no dataset is set. The
        /// explicit Count checks in Json, JsonParametersForAbsenteeAssembly and AssemblyDate exist
        /// because indexing an empty table throws rather than returning null.
        /// </summary>
        private AssemblyDS.AssemblyRow _assemblyRow
        {
            get { return _assemblyDS != null ? _assemblyDS.Assembly[0] : null; }
        }

        public Guid AssemblyID
        {
            get { return _assemblyRow.assembly_id; }
        }

        public bool Done
        {
            get { return _assemblyRow.done; }
        }

        public bool Incomplete
        {
            get { return _assemblyRow.incomplete; }
        }

        public string Json
        {
            get
            {
                // Returns null both when the table is empty and when the column holds DB null, so
                // callers cannot tell those two cases apart.
                if (_assemblyDS.Assembly.Count == 0 || _assemblyRow.IsjsonNull()) return null;
                else return _assemblyRow.json;
            }
            // Setting the json rebuilds the record from a meeting. Parsing comes first because
            // each date setter below reads and reserializes _meeting. The setter then copies the
            // status flags, refreshes the absentee parameters, aligns assembly_id with the meeting
            // Id, and finally stores the caller's exact string, replacing the text the date
            // setters wrote along the way.
            set
            {
                _deserializedQuestions(value);
                AssemblyDate = _meeting.MeetingDate;
                // Workers assemblies leave the document review window as it was; for every other
                // type it is taken from the meeting's acquaintance dates.
                if (Type != AssemblyType.Workers)
                {
                    AssemblyDocBegin = _meeting.BeginAcquaintance;
                    AssemblyDocEnd = _meeting.EndAcquaintance;
                }
                AssemblyRegBegin = _meeting.BeginRegistration;
                AssemblyRegEnd = _meeting.EndRegistration;
                _assemblyRow.done = _meeting.Status.IsCompleted;
                _assemblyRow.incomplete = _meeting.Status.IsIncomplited;
                // The null test comes first because reading is_absentee through the typed property
                // throws while the column holds DB null.
                if (!_assemblyRow.Isis_absenteeNull() && IsAbsentee)
                {
                    _deserializedParametersForAbsenteeAssembly(_assemblyRow.absent_params);
                }

                Guid assemblyId = _meeting.Id;
                // The row's id follows the id inside the json; comparing first leaves the column
                // untouched when the two already agree.
                if (_assemblyRow.assembly_id != assemblyId) _assemblyRow.assembly_id = assemblyId;

                // Assigned last so the stored text is the caller's value rather than the
                // reserialized text written by the date setters.
                _assemblyRow.json = value;
            }
        }

        public string JsonParametersForAbsenteeAssembly
        {
            get
            {
                if (_assemblyDS.Assembly.Count == 0 || _assemblyRow.Isabsent_paramsNull()) return null;
                else return _assemblyRow.absent_params;
            }
            set
            {
                // Parses before storing. If JsonConvert throws on a malformed value, the column
                // keeps its previous text.
                _deserializedParametersForAbsenteeAssembly(value);
                _assemblyRow.absent_params = value;
            }
        }

        public string номерСообщенияОРезультатахЕФРСБ
        {
            get { return _meeting.ResultsNumberMessageEFRSB; }
        }

        public string датаПубликацииРезультатовЕФРСБ
        {
            get
            {
                // Publication dates are nullable on the meeting. When one is unset the getter
                // returns null rather than an empty string; otherwise it returns the short date in
                // the current culture.
                DateTime? d = _meeting.ResultsPublicationDateEFRSB;
                return d.HasValue ? d.Value.ToShortDateString() : null;
            }
        }

        public string датаПубликацииЕФРСБ
        {
            get
            {
                DateTime? d = _meeting.PublicationDateEFRSB;
                return d.HasValue ? d.Value.ToShortDateString() : null;
            }
        }

        public string номерГазеты
        {
            get { return _meeting.NewspaperNumber; }
        }

        public string номерОбъявления
        {
            get { return _meeting.NewspaperAdNumber; }
        }

        public string датаПубликацииОбъявления
        {
            get
            {
                DateTime? d = _meeting.CommersantPublicDate;
                return d.HasValue ? d.Value.ToShortDateString() : null;
            }
        }

        public string номерСообщенияЕФРСБ
        {
            // Unlike the neighbouring getters, this one uses null-conditional access and returns
            // null when no meeting has been parsed.
            get { return _meeting?.NumberMessageEFRSB; }
        }

        public DateTime AssemblyDate
        {
            // Returns default(DateTime) when the table is empty, no row exists or the column is
            // null, so the notice builders print that default date instead of throwing.
            get { return _assemblyDS.Assembly.Count != 0 && _assemblyRow != null && !_assemblyRow.Isassembly_dateNull() ? _assemblyRow.assembly_date : default(DateTime); }
            // Each date setter writes the row column, copies the value from the row into the
            // matching meeting field, and reserializes the entire meeting with
            // JsonDBFactory.JsonDateSettings to keep json consistent with the columns. Setting
            // several dates therefore serializes the meeting once per setter.
            set
            {
                _assemblyRow.assembly_date = value;
                _meeting.MeetingDate = _assemblyRow.assembly_date;
                _assemblyRow.json = JsonConvert.SerializeObject(_meeting, JsonDBFactory.JsonDateSettings);
            }
        }

        public DateTime AssemblyDocBegin
        {
            // There is no null check here. Reading while the column is null, as right after the
            // default constructor, throws from the typed row, so set the value directly or through
            // the Json setter first.
            get { return _assemblyRow.assembly_doc_begin; }
            set
            {
                _assemblyRow.assembly_doc_begin = value;
                _meeting.BeginAcquaintance = _assemblyRow.assembly_doc_begin;
                _assemblyRow.json = JsonConvert.SerializeObject(_meeting, JsonDBFactory.JsonDateSettings);
            }
        }

        public DateTime AssemblyDocEnd
        {
            // Same null-column precondition as AssemblyDocBegin; the setter keeps EndAcquaintance
            // in the json in step with the column.
            get { return _assemblyRow.assembly_doc_end; }
            set
            {
                _assemblyRow.assembly_doc_end = value;
                _meeting.EndAcquaintance = _assemblyRow.assembly_doc_end;
                _assemblyRow.json = JsonConvert.SerializeObject(_meeting, JsonDBFactory.JsonDateSettings);
            }
        }

        public DateTime AssemblyRegBegin
        {
            // Same precondition; the setter mirrors the value into BeginRegistration and
            // reserializes the meeting.
            get { return _assemblyRow.assembly_reg_begin; }
            set
            {
                _assemblyRow.assembly_reg_begin = value;
                _meeting.BeginRegistration = _assemblyRow.assembly_reg_begin;
                _assemblyRow.json = JsonConvert.SerializeObject(_meeting, JsonDBFactory.JsonDateSettings);
            }
        }

        public DateTime AssemblyRegEnd
        {
            // Same precondition; the setter mirrors the value into EndRegistration and
            // reserializes the meeting.
            get { return _assemblyRow.assembly_reg_end; }
            set
            {
                _assemblyRow.assembly_reg_end = value;
                _meeting.EndRegistration = _assemblyRow.assembly_reg_end;
                _assemblyRow.json = JsonConvert.SerializeObject(_meeting, JsonDBFactory.JsonDateSettings);
            }
        }

        public DateTime AssemblyDateAsqWithSolutions
        {
            get
            {
                // This is the only absentee getter that re-parses absent_params, and it does so
                // only when is_absentee is set. The notice builders read it before
                // AssemblyBeginTimeAsqWithSolutions and AssemblyEndTimeAsqWithSolutions in the
                // same expression, so those two see the refreshed object.
                if (!_assemblyRow.Isis_absenteeNull() && IsAbsentee) _deserializedParametersForAbsenteeAssembly(_assemblyRow.absent_params);
                return _meetingForAbsenteeAssembly?.Date ?? default(DateTime);
            }
        }

        public DateTime AssemblyBeginTimeAsqWithSolutions
        {
            // Gives default(DateTime) when no absentee parameters were parsed, which prints in the
            // notices as hour 0 and minute 00.
            get { return _meetingForAbsenteeAssembly?.Begin ?? default(DateTime); }
        }

        public DateTime AssemblyEndTimeAsqWithSolutions
        {
            get { return _meetingForAbsenteeAssembly?.End ?? default(DateTime); }
        }

        public Guid ManProcId
        {
            get { return _assemblyRow.manproc_id; }
            set { _assemblyRow.manproc_id = value; }
        }

        public AssemblyType Type
        {
            // The type is stored as an int column, and any int casts to AssemblyType, even one
            // that matches no named member.
            get { return (AssemblyType) _assemblyRow.type; }
            set { _assemblyRow.type = (int) value; }
        }

        public bool IsAbsentee
        {
            // Reads the typed column without a null check. The Json setter and
            // AssemblyDateAsqWithSolutions test Isis_absenteeNull before calling it.
            get { return _assemblyRow.is_absentee; }
            set { _assemblyRow.is_absentee = value; }
        }

        public MemberAddress АдресСобрания
        {
            get { return _meeting.MeetingAddress; }
        }

        public MemberAddress АдресОзнакомленияСРезультатами
        {
            // Falls back to a new, empty MemberAddress so callers can read AddressString without a
            // null check.
            get { return _meetingForAbsenteeAssembly?.Address ?? new MemberAddress(); }
        }

        public int КоличествоРаботников
        {
            // WorkersCount is kept as a string. Null counts as 0, while a non-numeric string makes
            // Convert.ToInt32 throw FormatException.
            get { return Convert.ToInt32(_meeting.WorkersCount ?? "0"); }
        }

        public int КоличествоЗарегистрированных
        {
            // Counts registered creditors only; representatives, SRO and other members are left
            // out. A null Members gives 0.
            get { return _meeting.Members?.Creditors.Count(f => f.IsRegistred) ?? 0; }
        }

        public int КоличествоЗарегистрированныхУчастниковСПравомГолоса
        {
            get
            {
                int count = 0;
                BO.AssemblyBO.AgendaItem[] agendaItemsforVotePercant = GetAgendaItems();
                // Only the first agenda item's IsWithSecuredCreditorVotes decides the branch:
                // Select followed by FirstOrDefault returns that one flag, or false for an empty
                // array. With items flagged [false, true], the second branch runs.
                if (agendaItemsforVotePercant != null && agendaItemsforVotePercant.Select(f => f.IsWithSecuredCreditorVotes).FirstOrDefault())
                {
                    // Counts rows of the freshly built representative dataset whose _canvote is
                    // set. That dataset holds representatives, SRO, Rosreestr and other registered
                    // members as well as creditors.
                    count = Участники.AssemblyRepresentative.Count(f => f._canvote);
                }
                else
                {
                    // Reading AssemblyParticipantList resets and recomputes the four claim totals
                    // as a side effect. Only voters whose ClaimSum, copied from NotDeposit, is
                    // positive are counted, so a voter holding only a Deposit amount is left out.
                    count = AssemblyParticipantList.Count(f => f.CanVote && f.ClaimSum > 0);
                }
                return count;
            }
        }

        public string УведомлениеТекст
        {
            // Uses an empty string instead of null so the text can be concatenated directly.
            get { return _meeting.NotificationText ?? string.Empty; }
        }

        public int CommCreditorsCount
        {
            // Zero when the meeting has no committee member array.
            get { return _meeting.CommCreditorMembers?.Length ?? 0; }
        }

        public int СтатусСобрания
        {
            get
            {
                // The flags are tested in a fixed order and the first true one wins, so a status
                // that is both incomplete and completed reports 3. The codes are: IsNotScheduled
                // 0, IsScheduled 1, IsNotifySended 2, IsIncomplited 3, IsCompleted 4, and -1 when
                // no flag is set.
                MeetingStatus status = _meeting.Status;
                if (status.IsIncomplited) return 3;
                if (status.IsCompleted) return 4;
                if (status.IsScheduled) return 1;
                if (status.IsNotScheduled) return 0;
                if (status.IsNotifySended) return 2;
                return -1;
            }
        }

        public MemberAddress AcquaintanceAddress
        {
            get { return _meeting.AcquaintanceAddress; }
        }

        public List<AgendaItem> ОсновныеВопросы
        {
            // Each of these getters calls _getQuestions, which builds new AgendaItem objects on
            // every read; edits to the returned items are not written back to _meeting.
            get { return _getQuestions(AgendaItemType.MainQuestion); }
        }

        public List<AgendaItem> ДополнительныеВопросы
        {
            // Reading this renumbers the ListNumber of every additional question in _meeting to
            // 1..n before copying. Any stored numbering is overwritten, and a later date setter
            // serializes the new numbers into json.
            get { return _getQuestions(AgendaItemType.AdditionalQuestions); }
        }

        public List<AgendaItem> Заявки
        {
            // Applies the same in-place renumbering as ДополнительныеВопросы, here to the
            // suggestions.
            get { return _getQuestions(AgendaItemType.RequestQuestion); }
        }

        public List<AgendaItem> Вопросы
        {
            // Concatenates main, additional and suggestion questions in that order; the additional
            // and suggestion lists are renumbered in place as in the two getters above.
            get { return _getQuestions(AgendaItemType.Unknown); }
        }

        public AssemblyRepresentativeDS Участники
        {
            // Builds a new representative dataset from registered members on each read; nothing is
            // saved.
            get
            {
                SortedMembers members = _meeting.Members;
                AssemblyRepresentativeDS reprDS = new AssemblyRepresentativeDS();
                // _fillRepresentativeDS adds a row only when its repr_id is not already present. A
                // member that appears in two lists is therefore kept once, with the data from the
                // first list reached.
                foreach (CreditorMember creditor in members.Creditors)
                    if (creditor.IsRegistred) _fillRepresentativeDS(ManProcId, creditor, reprDS);
                foreach (CreditorMember repr in members.Representatives)
                    if (repr.IsRegistred) _fillRepresentativeDS(ManProcId, repr, reprDS);
                CreditorMember sro = members.SRO;
                // sro?.Id != null covers both a missing SRO member and one without an id, and an
                // empty Guid is skipped too. The Rosreestr member below follows the same rule.
                if (sro?.Id != null && sro.Id != Guid.Empty)
                    if (sro.IsRegistred) _fillRepresentativeDS(ManProcId, sro, reprDS);
                CreditorMember rosreestr = members.Rosreestr;
                if (rosreestr?.Id != null && rosreestr.Id != Guid.Empty)
                    if (rosreestr.IsRegistred) _fillRepresentativeDS(ManProcId, rosreestr, reprDS);
                // Other members are added only when MeetingKind is set and differs from "заочное";
                // an empty or null MeetingKind skips them as well.
                if (!string.IsNullOrEmpty(_meeting.MeetingKind) && !_meeting.MeetingKind.Equals("заочное"))
                {
                    foreach (CreditorMember other in members.AnyMembers)
                        if (other.IsRegistred) _fillRepresentativeDS(ManProcId, other, reprDS);
                }
                return reprDS;
            }
        }

        public List<AssemblyParticipant> AssemblyParticipantNotRegisteredList
        {
            get
            {
                try
                {
                    List<AssemblyParticipant> listAssemblyParticipants = new List<AssemblyParticipant>();
                    // Type code 1 selects the builders query and any other code selects the
                    // third-stage query; both are keyed by the procedure and the row's
                    // assembly_date. Every returned member is listed, whatever its registration
                    // state.
                    List<CreditorMember> creditorMemberList = _assemblyRow.type == 1
                        ? JsonDBFactory.GetCreditorsBuildersForMembers(ManProcId, _assemblyRow.assembly_date)
                        : JsonDBFactory.GetCreditorsThirdStageForMembers(ManProcId, _assemblyRow.assembly_date);
                    // deposite is false here, so FullName is always used. Percentages are divided
                    // by whatever the shared totals currently hold. On a new adapter those totals
                    // are zero unless AssemblyParticipantList or
                    // CalculateAssemblyParticipantSumWithPenalty ran first.
                    foreach (CreditorMember member in creditorMemberList) _addAssemblyParticipant(ManProcId, member, listAssemblyParticipants, false);
                    return listAssemblyParticipants;
                }
                catch (Exception exc)
                {
                    // Any failure is rethrown with a message and the original as inner exception;
                    // every list getter here follows this pattern.
                    throw new Exception("Ошибка при получении незарегистрированых участников собрания", exc);
                }
            }
        }

        public List<AssemblyParticipant> AssemblyParticipantList
        {
            get
            {
                try
                {
                    // The totals are reset and recomputed on every read because
                    // _addAssemblyParticipant divides by them. If they were computed after the
                    // list was built, the percentages would be zero or left over from an earlier
                    // read.
                    AssemblyParticipantClaimSum = 0m;
                    AssemblyPresentParticipantClaimSum = 0m;
                    AssemblyParticipantUnsecuredClaimSum = 0m;
                    AssemblyPresentParticipantUnsecuredClaimSum = 0m;
                    SortedMembers members = _meeting.Members;
                    // The totals include every voting creditor that has a claim sum, registered or
                    // not; only the Present totals are limited to registered ones.
                    _addAssemblyParticipantClaimSum(members.Creditors);
                    // Joint claim groups add their sums to the same totals, so each participant's
                    // share is measured against creditors plus groups.
                    if (_meeting.ClaimGroup != null && _meeting.ClaimGroup.Any())
                        _addAssemblyParticipantClaimSum(_meeting.ClaimGroup);

                    List<AssemblyParticipant> listAssemblyParticipants = new List<AssemblyParticipant>();
                    foreach (CreditorMember creditor in members.Creditors.Where(f => f.IsRegistred))
                        _addAssemblyParticipant(ManProcId, creditor, listAssemblyParticipants, true);
                    foreach (CreditorMember representative in members.Representatives.Where(f => f.IsRegistred))
                        _addAssemblyParticipant(ManProcId, representative, listAssemblyParticipants);
                    if (members.SRO != null && members.SRO.IsRegistred) _addAssemblyParticipant(ManProcId, members.SRO, listAssemblyParticipants);
                    if (members.Rosreestr != null && members.Rosreestr.IsRegistred) _addAssemblyParticipant(ManProcId, members.Rosreestr, listAssemblyParticipants);
                    foreach (CreditorMember other in members.AnyMembers.Where(f => f.IsRegistred))
                        _addAssemblyParticipant(ManProcId, other, listAssemblyParticipants);
                    // Numbering is assigned after every kind of member has been appended, so the
                    // two sequences follow this append order.
                    listAssemblyParticipants = _incrementNumberAssemblyParticipants(listAssemblyParticipants); //прирастаем нумерацию участников
                    return listAssemblyParticipants;
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при получении участников собрания", exc);
                }
            }
        }

        public List<AssemblyParticipant> AssemblyCoCoreditorParticipantList
        {
            get
            {
                try
                {
                    SortedMembers members = _meeting.Members;
                    // Reading AssemblyGroupClaimList keeps only registered groups, so only
                    // co-creditors of registered groups are collected.
                    List<AssemblyGroupClaim> assemblyGroupClaimlist = AssemblyGroupClaimList;
                    List<Guid> listcocredguid = new List<Guid>();
                    // Ids go into a list after a Contains check, so each co-creditor id appears
                    // once even when it belongs to several groups.
                    foreach (AssemblyGroupClaim assemblyGroupClaim in assemblyGroupClaimlist)
                    {
                        foreach (Guid coccredguid in assemblyGroupClaim.CreditorsIdArray)
                        {
                            if (!listcocredguid.Contains(coccredguid)) listcocredguid.Add(coccredguid);
                        }
                    }
                    List<AssemblyParticipant> listAssemblyParticipants = new List<AssemblyParticipant>();
                    foreach (CreditorMember creditor in members.Creditors)
                    {
                        // Creditors are listed in Members.Creditors order, registered or not,
                        // whenever their id belongs to a collected group. Percentages use whatever
                        // the shared totals currently hold.
                        if (creditor.Id.HasValue && listcocredguid.Contains(creditor.Id.Value))
                            _addAssemblyParticipant(ManProcId, creditor, listAssemblyParticipants);
                    }
                    listAssemblyParticipants = _incrementNumberAssemblyParticipants(listAssemblyParticipants); //прирастаем нумерацию участников
                    return listAssemblyParticipants;
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при получении участников собрания", exc);
                }
            }
        }

        public List<AssemblyParticipant> CommAssemblyParticipantList
        {
            get
            {
                try
                {
                    // Null arrays are replaced by empty ones below, so a meeting without committee
                    // data yields an empty list.
                    CommCreditorMember[] commCredMembers = _meeting.CommCreditorMembers;
                    CreditorMember[] credWithoutVoteMembers = _meeting.Members?.CommCreditorsWithoutVote;
                    List<AssemblyParticipant> listAssemblyParticipants = new List<AssemblyParticipant>();
                    foreach (CommCreditorMember member in commCredMembers ?? new CommCreditorMember[0])
                        if (member.IsRegistred) _addCommAssemblyParticipant(ManProcId, member, listAssemblyParticipants);
                    foreach (CreditorMember member in credWithoutVoteMembers ?? new CreditorMember[0])
                        if (member.IsRegistred) _addCommAssemblyParticipant(ManProcId, member, listAssemblyParticipants);
                    listAssemblyParticipants = _incrementNumberAssemblyParticipants(listAssemblyParticipants);
                    return listAssemblyParticipants;
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при получении участников собрания", exc);
                }
            }
        }

        public List<AssemblyParticipant> WorkerAssemblyParticipantList
        {
            get
            {
                try
                {
                    SortedMembers members = _meeting.Members;
                    List<AssemblyParticipant> listWorkers = new List<AssemblyParticipant>();
                    // Workers are taken from Creditors and AnyMembers only. Registered ones are
                    // kept, and the numbering then splits them by CanVote.
                    foreach (CreditorMember worker in members.Creditors)
                        if (worker.IsRegistred) _addCommAssemblyParticipant(ManProcId, worker, listWorkers);
                    foreach (CreditorMember worker in members.AnyMembers)
                        if (worker.IsRegistred) _addCommAssemblyParticipant(ManProcId, worker, listWorkers);
                    listWorkers = _incrementNumberAssemblyParticipants(listWorkers);
                    return listWorkers;
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при получении участников собрания работников", exc);
                }
            }
        }

        public List<AssemblyGroupClaim> AssemblyGroupClaimList
        {
            get
            {
                try
                {
                    // Groups get their shares from the current shared totals, so read
                    // AssemblyParticipantList first if the percentages matter.
                    List<AssemblyGroupClaim> listAssemblyGroupClaim = new List<AssemblyGroupClaim>();
                    // Only registered groups are listed. A null ClaimGroup lists none.
                    foreach (ClaimGroup claimGroup in _meeting.ClaimGroup ?? Enumerable.Empty<ClaimGroup>())
                    {
                        if (claimGroup.IsRegistred) _addAssemblyGroupClaim(ManProcId, claimGroup, listAssemblyGroupClaim);
                    }
                    return listAssemblyGroupClaim;
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при получении участников собрания, имеющих совместные требования", exc);
                }
            }
        }

        /// <summary>
        /// These are shared running totals. AssemblyParticipantList resets and fills them,
        /// CalculateAssemblyParticipantSumWithPenalty adds to them without resetting, and
        /// _addAssemblyParticipant and _addAssemblyGroupClaim divide by them. Their setters are
        /// public, so a caller can also preset them.
        /// </summary>
        public decimal AssemblyParticipantClaimSum { get; set; }

        public decimal AssemblyPresentParticipantClaimSum { get; set; }
        public decimal AssemblyParticipantUnsecuredClaimSum { get; set; }

        public decimal AssemblyPresentParticipantUnsecuredClaimSum { get; set; }

        /// <summary>
        /// Adds each voting creditor's sums to the totals; IsRegistred decides whether the Present
        /// totals grow too. The try sits inside the loop, so the first failing member ends the
        /// whole pass with a wrapped exception and later members are not added.
        /// </summary>
        private void _addAssemblyParticipantClaimSum(CreditorMember[] creditorMemberList)
        {
            foreach (CreditorMember member in creditorMemberList)
            {
                try
                {
                    if (member.CanVote && member.ClaimSum != null) _getSumForClaimSum(member.ClaimSum, member.IsRegistred);
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", exc);
                }
            }
        }

        /// <summary>
        /// Performs the same accumulation for joint claim groups, with the same
        /// stop-on-first-failure behaviour.
        /// </summary>
        private void _addAssemblyParticipantClaimSum(ClaimGroup[] creditorGroupList)
        {
            foreach (ClaimGroup member in creditorGroupList)
            {
                try
                {
                    if (member.CanVote && member.ClaimSum != null) _getSumForClaimSum(member.ClaimSum, member.IsRegistred);
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", exc);
                }
            }
        }

        /// <summary>
        /// NotDeposit amounts go to both the overall and the unsecured totals, while Deposit
        /// amounts go to the overall totals only; flag adds the same amounts to the Present totals.
        /// Example: NotDeposit 600, Deposit 200 and flag true add 800 to
        /// AssemblyParticipantClaimSum and AssemblyPresentParticipantClaimSum, and 600 to both
        /// unsecured totals. With flag false, only AssemblyParticipantClaimSum and
        /// AssemblyParticipantUnsecuredClaimSum change.
        /// </summary>
        private void _getSumForClaimSum(ClaimSum claimedSum, bool flag)
        {
            if (claimedSum.NotDeposit.HasValue)
            {
                decimal notDepositSum = claimedSum.NotDeposit.Value;
                AssemblyParticipantClaimSum += notDepositSum;
                AssemblyParticipantUnsecuredClaimSum += notDepositSum;
                if (flag)
                {
                    AssemblyPresentParticipantClaimSum += notDepositSum;
                    AssemblyPresentParticipantUnsecuredClaimSum += notDepositSum;
                }
            }
            if (claimedSum.Deposit.HasValue)
            {
                decimal depositSum = claimedSum.Deposit.Value;
                AssemblyParticipantClaimSum += depositSum;
                if (flag) AssemblyPresentParticipantClaimSum += depositSum;
            }
        }

        /// <summary>
        /// Returns the claim total of registered voting creditors and groups, plus the registry
        /// claim amounts found for their registries. Along the way it adds to the shared totals
        /// without resetting them first, so calling it twice, or after AssemblyParticipantList,
        /// accumulates. It leaves the unsecured totals unchanged, and Deposit amounts raise only
        /// AssemblyParticipantClaimSum. The manProcId argument, not ManProcId, selects the registry
        /// data.
        /// </summary>
        public decimal CalculateAssemblyParticipantSumWithPenalty(Guid manProcId)
        {
            decimal resultSum = default(decimal);

            SortedMembers members = _meeting.Members;
            DateTime meetingDate = _meeting.MeetingDate;
            CreditorRegistryDS allRegistryTree = new CreditorRegistryDS();
            // All claims for the procedure are loaded once, with the arguments 3 and 4. They are
            // then scanned for every registry of every qualifying creditor, so the work grows as
            // creditors × registries × claims.
            BO.CreditorClaimBO.GetList(manProcId, 3, 4, allRegistryTree, false);
            foreach (CreditorMember creditor in members.Creditors)
            {
                try
                {
                    if (creditor.CanVote && creditor.ClaimSum != null)
                    {
                        if (creditor.ClaimSum.NotDeposit.HasValue)
                        {
                            // For a registered creditor the result receives both NotDeposit and
                            // Deposit; an unregistered one still raises
                            // AssemblyParticipantClaimSum.
                            decimal notDepositSum = creditor.ClaimSum.NotDeposit.Value;
                            AssemblyParticipantClaimSum += notDepositSum;
                            if (creditor.IsRegistred)
                            {
                                AssemblyPresentParticipantClaimSum += notDepositSum;
                                resultSum += notDepositSum;
                            }
                        }
                        if (creditor.ClaimSum.Deposit.HasValue)
                        {
                            decimal depositSum = creditor.ClaimSum.Deposit.Value;
                            AssemblyParticipantClaimSum += depositSum;
                            if (creditor.IsRegistred) resultSum += depositSum;
                        }
                        // Creditors in a joint claim are skipped here; their registry claims are
                        // added in the group loop below.
                        if (creditor.IsRegistred && (creditor.ClaimSum.NotDeposit ?? 0) + (creditor.ClaimSum.Deposit ?? 0) != 0 && creditor.JointClaimId == null &&
                            creditor.Id != null)
                        {
                            // The registries of each qualifying creditor are fetched with one
                            // lookup per creditor, again with 3 and 4.
                            var creditorRegistryTree = BO.CreditorRegistryBO.GetRegistryByContactId(manProcId, (Guid)creditor.Id, 3, 4);
                            for (int regIndex = 0;
                                regIndex < creditorRegistryTree.CreditorRegistry.Count;
                                regIndex++)
                            {
                                for (int ccIndex = 0;
                                    ccIndex < allRegistryTree.CreditorClaim.Count;
                                    ccIndex++)
                                {
                                    // A claim counts when it is not excluded, or was excluded only
                                    // after the meeting date, and it belongs to the current
                                    // registry. Example: a claim of 500 excluded a week after
                                    // meetingDate still adds 500, while one excluded before the
                                    // meeting adds nothing.
                                    if ((!allRegistryTree.CreditorClaim[ccIndex]._exclude ||
                                         allRegistryTree.CreditorClaim[ccIndex]._exclude &&
                                         allRegistryTree.CreditorClaim[ccIndex].exclude_date >
                                         meetingDate) &&
                                        allRegistryTree.CreditorClaim[ccIndex].registry_id.Equals(
                                            creditorRegistryTree.CreditorRegistry[regIndex].registry_id))
                                        resultSum +=
                                            allRegistryTree.CreditorClaim[ccIndex].claim_sum;
                                }
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников",
                        exc);
                }
            }
            foreach (ClaimGroup creditorGroup in _meeting.ClaimGroup ?? Enumerable.Empty<ClaimGroup>())
            {
                try
                {
                    // Groups are tested only for CanVote. ClaimSum is then read directly, so a
                    // group without a ClaimSum throws, and the exception is wrapped below.
                    if (creditorGroup.CanVote)
                    {
                        if (creditorGroup.ClaimSum.NotDeposit.HasValue)
                        {
                            decimal notDepositSum = creditorGroup.ClaimSum.NotDeposit.Value;
                            AssemblyParticipantClaimSum += notDepositSum;
                            if (creditorGroup.IsRegistred)
                            {
                                AssemblyPresentParticipantClaimSum += notDepositSum;
                                resultSum += notDepositSum;
                            }
                        }
                        if (creditorGroup.ClaimSum.Deposit.HasValue)
                        {
                            decimal depositSum = creditorGroup.ClaimSum.Deposit.Value;
                            AssemblyParticipantClaimSum += depositSum;
                            if (creditorGroup.IsRegistred) resultSum += depositSum;
                        }

                        // A group's registry claims are looked up by its first co-creditor id
                        // only, and they are added once for the whole group.
                        if (creditorGroup.IsRegistred && creditorGroup.CoCreditorIds != null && creditorGroup.CoCreditorIds.Any())
                        {
                            Guid firstCreditor = creditorGroup.CoCreditorIds.First();
                            var creditorRegistryTree = BO.CreditorRegistryBO.GetRegistryByContactId(manProcId, firstCreditor, 3, 4);
                            for (int regIndex = 0;
                                regIndex < creditorRegistryTree.CreditorRegistry.Count;
                                regIndex++)
                            {
                                for (int ccIndex = 0;
                                    ccIndex < allRegistryTree.CreditorClaim.Count;
                                    ccIndex++)
                                {
                                    if ((!allRegistryTree.CreditorClaim[ccIndex]._exclude ||
                                         allRegistryTree.CreditorClaim[ccIndex]._exclude &&
                                         allRegistryTree.CreditorClaim[ccIndex].exclude_date >
                                         meetingDate) &&
                                        allRegistryTree.CreditorClaim[ccIndex].registry_id.Equals(
                                            creditorRegistryTree.CreditorRegistry[regIndex].registry_id))
                                        resultSum +=
                                            allRegistryTree.CreditorClaim[ccIndex].claim_sum;
                                }
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников",
                        exc);
                }
            }
            return resultSum;
        }

        public decimal GetClaimSumAssemblyParticipant(Guid manProcId)
        {
            // Delegates to AssemblyDocService; this adapter's meeting and totals are not used.
            Interfaces.IAssemblyDocService service = new AssemblyDocService();
            return service.GetAssemblyParticipantSum(manProcId, true);
        }

        public string GetAssemblyParticipantListCount(Guid ManProcID, Guid ManagerID, Guid ProcedureID, Guid DeptorID)
        {
            Interfaces.IAssemblyDocService service = new AssemblyDocService();
            return service.GetAssemblyParticipantListCount(ManProcID, ManagerID, ProcedureID, DeptorID);
        }

        /// <summary>
        /// Adds both ClaimPawnSum and ClaimSum of each voting participant. Example: voters with
        /// 100+50 and 30+0 plus a non-voter with 70 give 180, and
        /// GetClaimSumAssemblyParticipantWithoutVote on the same list gives 70.
        /// </summary>
        public decimal GetClaimSumAssemblyParticipantWithVote(List<AssemblyParticipant> listAssemblyParticipants)
        {
            decimal sum = 0.00m;
            foreach (AssemblyParticipant assemblyParticipant in listAssemblyParticipants)
            {
                if (assemblyParticipant.CanVote)
                {
                    sum = sum + assemblyParticipant.ClaimPawnSum;
                    sum = sum + assemblyParticipant.ClaimSum;
                }
            }
            return sum;
        }

        public decimal GetClaimSumAssemblyParticipantWithoutVote(List<AssemblyParticipant> listAssemblyParticipants)
        {
            decimal sum = 0.00m;
            foreach (AssemblyParticipant assemblyParticipant in listAssemblyParticipants)
            {
                if (!assemblyParticipant.CanVote)
                {
                    sum = sum + assemblyParticipant.ClaimPawnSum;
                    sum = sum + assemblyParticipant.ClaimSum;
                }
            }
            return sum;
        }

        /// <summary>
        /// Copies one member into a participant entry. Null text fields become empty strings and
        /// missing sums stay at 0.00. The four vote shares are this member's sums divided by the
        /// current shared totals, each 0 when its total is not positive.
        /// </summary>
        private void _addAssemblyParticipant(Guid manProcID, CreditorMember member, List<AssemblyParticipant> listAssemblyParticipants, bool deposite = false)
        {
            try
            {
                AssemblyParticipant assemblyParticipant = new AssemblyParticipant();
                assemblyParticipant.ID = member.Id ?? Guid.Empty;
                // ShortName is used only when deposite is true and ShortName is non-empty;
                // otherwise FullName.
                assemblyParticipant.Name = (deposite && !string.IsNullOrEmpty(member.ShortName)) ? member.ShortName : member.FullName;
                assemblyParticipant.Registred = member.IsRegistred;
                assemblyParticipant.RepresentativeName = member.RepresentativeName ?? string.Empty;
                assemblyParticipant.Document = member.Document ?? string.Empty;
                assemblyParticipant.CanVote = member.CanVote;
                assemblyParticipant.RegistrationTime = member.RegistrationTime ?? string.Empty;
                assemblyParticipant.ClaimSum = 0.00m;
                assemblyParticipant.ClaimPawnSum = 0.00m;
                decimal tempClaimSum = default(decimal);
                assemblyParticipant.VoteNotAllClaims = false;
                if (member.ClaimSum != null)
                {
                    if (member.ClaimSum.NotDeposit.HasValue) assemblyParticipant.ClaimSum = member.ClaimSum.NotDeposit.Value;
                    if (member.ClaimSum.Deposit.HasValue) assemblyParticipant.ClaimPawnSum = member.ClaimSum.Deposit.Value;
                    assemblyParticipant.VoteNotAllClaims = member.ClaimSum.NotAllVote;
                    tempClaimSum = assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum;
                }
                // Worked example with totals of 1000 overall, 800 present, 800 unsecured and 600
                // present unsecured. A member with 600 unsecured and 200 secured gets VotePercent
                // 0.8, PresentVotePercent 1, VoteUnsecuredPercent 0.75 and
                // PresentVoteUnsecuredPercent 1. Unsecured shares use ClaimSum alone, overall
                // shares use both sums, and all values are fractions rather than multiples of 100.
                assemblyParticipant.VotePercent = AssemblyParticipantClaimSum > 0 ? tempClaimSum / AssemblyParticipantClaimSum : 0;
                assemblyParticipant.PresentVotePercent = AssemblyPresentParticipantClaimSum > 0 ? tempClaimSum / AssemblyPresentParticipantClaimSum : 0;
                assemblyParticipant.VoteUnsecuredPercent = AssemblyParticipantUnsecuredClaimSum > 0 ? assemblyParticipant.ClaimSum / AssemblyParticipantUnsecuredClaimSum : 0;
                assemblyParticipant.PresentVoteUnsecuredPercent = AssemblyPresentParticipantUnsecuredClaimSum > 0 ? assemblyParticipant.ClaimSum / AssemblyPresentParticipantUnsecuredClaimSum : 0;
                assemblyParticipant.Address = member.Address?.AddressString ?? string.Empty;
                string pSerial = member.Passport?.Serial;
                string pNumber = member.Passport?.Number;
                string pGivenBy = member.Passport?.GivenBy;
                // The passport text is "serial, number, issuer", and only when all three parts are
                // non-empty; otherwise it is empty.
                if (!string.IsNullOrEmpty(pSerial) && !string.IsNullOrEmpty(pNumber) &&
                    !string.IsNullOrEmpty(pGivenBy))
                    assemblyParticipant.PassportData = string.Format("{0}, {1}, {2}", pSerial, pNumber, pGivenBy);
                else
                    assemblyParticipant.PassportData = string.Empty;
                // The status text is shortened through _setDescription; unknown statuses become an
                // empty string.
                assemblyParticipant.Status = _setDescription(member.Status);
                assemblyParticipant.ManProcID = manProcID;
                // ClaimGroupIdArray is assigned only for members in a joint claim; other entries
                // keep the participant's default.
                if (member.JointClaimId != null) assemblyParticipant.ClaimGroupIdArray = member.JointClaimId;
                listAssemblyParticipants.Add(assemblyParticipant);
            }
            catch (Exception exc)
            {
                // Any failure is rethrown as BOException with the original as inner exception, and
                // the list getters wrap it once more.
                throw new BOException("Ошибка при добавлении участников собрания", exc);
            }
        }

        /// <summary>
        /// Builds the joint-claim counterpart of a participant, using the same share formulas as
        /// _addAssemblyParticipant. CreditorsIdArray is the group's CoCreditorIds as given, which
        /// AssemblyCoCoreditorParticipantList later iterates.
        /// </summary>
        private void _addAssemblyGroupClaim(Guid manProcID, ClaimGroup claimGroup, List<AssemblyGroupClaim> listAssemblyGroupClaim)
        {
            try
            {
                AssemblyGroupClaim assemblyGroupClaim = new AssemblyGroupClaim();
                assemblyGroupClaim.ID = claimGroup.Id;
                assemblyGroupClaim.CanVote = claimGroup.CanVote;
                assemblyGroupClaim.ClaimSum = 0.00m;
                assemblyGroupClaim.ClaimPawnSum = 0.00m;
                decimal tempClaimSum = 0.00m;
                if (claimGroup.ClaimSum != null)
                {
                    if (claimGroup.ClaimSum.NotDeposit.HasValue) assemblyGroupClaim.ClaimSum = claimGroup.ClaimSum.NotDeposit.Value;
                    if (claimGroup.ClaimSum.Deposit.HasValue) assemblyGroupClaim.ClaimPawnSum = claimGroup.ClaimSum.Deposit.Value;
                    tempClaimSum = assemblyGroupClaim.ClaimSum + assemblyGroupClaim.ClaimPawnSum;
                }
                assemblyGroupClaim.VotePercent = AssemblyParticipantClaimSum > 0 ? tempClaimSum / AssemblyParticipantClaimSum : 0;
                assemblyGroupClaim.PresentVotePercent = AssemblyPresentParticipantClaimSum > 0 ? tempClaimSum / AssemblyPresentParticipantClaimSum : 0;
                assemblyGroupClaim.VoteUnsecuredPercent = AssemblyParticipantUnsecuredClaimSum > 0 ? assemblyGroupClaim.ClaimSum / AssemblyParticipantUnsecuredClaimSum : 0;
                assemblyGroupClaim.PresentVoteUnsecuredPercent = AssemblyPresentParticipantUnsecuredClaimSum > 0 ? assemblyGroupClaim.ClaimSum / AssemblyPresentParticipantUnsecuredClaimSum : 0;
                assemblyGroupClaim.ManProcID = manProcID;
                assemblyGroupClaim.CreditorsIdArray = claimGroup.CoCreditorIds;
                assemblyGroupClaim.RepresentativeName = claimGroup.RepresentativeName;
                assemblyGroupClaim.Document = claimGroup.Document;
                listAssemblyGroupClaim.Add(assemblyGroupClaim);
            }
            catch (Exception exc)
            {
                throw new BOException("Ошибка при добавлении участников собрания с совместными требованиями", exc);
            }
        }

        /// <summary>
        /// Committee and worker variant. It copies identity fields as they are, nulls included, and
        /// sets no claim sums, shares, status or numbering.
        /// </summary>
        private void _addCommAssemblyParticipant(Guid manProcID, CreditorMember member, List<AssemblyParticipant> listAssemblyParticipants)
        {
            try
            {
                AssemblyParticipant assemblyParticipant = new AssemblyParticipant();
                assemblyParticipant.ID = member.Id ?? Guid.Empty;
                assemblyParticipant.Name = member.FullName;
                assemblyParticipant.Registred = member.IsRegistred;
                assemblyParticipant.RepresentativeName = member.RepresentativeName;
                assemblyParticipant.Document = member.Document;
                assemblyParticipant.CanVote = member.CanVote;
                assemblyParticipant.Address = member.Address?.AddressString;
                string pSerial = member.Passport?.Serial;
                string pNumber = member.Passport?.Number;
                string pGivenBy = member.Passport?.GivenBy;
                string pGivenDate = member.Passport?.GivenDate;
                string pGivenCode = member.Passport?.GivenCode;
                if (!string.IsNullOrEmpty(pSerial) && !string.IsNullOrEmpty(pNumber) &&
                    !string.IsNullOrEmpty(pGivenBy))
                {
                    // The passport text is built in steps: first "S N выдан G", then " код
                    // подразделения C" and " от D" are appended when those parts differ from
                    // string.Empty. With all five parts present, the result is "S N выдан G код
                    // подразделения C от D".
                    assemblyParticipant.PassportData = string.Format("{0} {1} выдан {2}",
                        pSerial, pNumber, pGivenBy);
                    if (pGivenCode != string.Empty)
                        assemblyParticipant.PassportData = string.Format("{0} код подразделения {1}",
                        assemblyParticipant.PassportData, pGivenCode);
                    if (pGivenDate != string.Empty)
                        assemblyParticipant.PassportData = string.Format("{0} от {1}",
                        assemblyParticipant.PassportData, pGivenDate);
                }
                else
                {
                    assemblyParticipant.PassportData = string.Empty;
                }
                assemblyParticipant.ManProcID = manProcID;
                listAssemblyParticipants.Add(assemblyParticipant);
            }
            catch (Exception exc)
            {
                throw new BOException("Ошибка при добавлении участников заседания комитета кредиторов", exc);
            }
        }

        /// <summary>
        /// Builds the creditors' meeting notice. It contains the foundation text from
        /// ManagerProcedureBO.GetLongFoundation, the announcing manager title, the meeting date and
        /// address, the agenda from GetAgendaText, the registration and document review windows,
        /// and a contact phone.
        /// </summary>
        public string GetMessageAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string headerPhrase = string.Empty;
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(managerProc.procedure_id);
            // Procedure types that are not listed leave headerPhrase empty, so the sentence reads
            // without a manager title.
            switch (procType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    headerPhrase = "конкурсный управляющий"; break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    headerPhrase = "временный управляющий"; break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    headerPhrase = "внешний управляющий"; break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    headerPhrase = "финансовый управляющий"; break;
            }
            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            // DeclensionUtils puts the debtor name into the genitive case to fit the sentence.
            message.Append(Environment.NewLine + Environment.NewLine + "Настоящим " + headerPhrase + " уведомляет о проведении собрания кредиторов " +
                                "" + DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Genitive) + ". ");
            // Minutes are zero-padded to two digits and hours are not, so 9:05 prints as "9 часов
            // 05 минут". DeleteZeros removes six-digit groups that are followed by a comma from
            // the address.
            message.Append("Собрание кредиторов состоится " +
                AssemblyDate.ToShortDateString() + " г. в " +
                AssemblyDate.Hour.ToString() + " часов " +
                AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " +
                DeleteZeros(АдресСобрания.AddressString) + ", со следующей повесткой дня: " + Environment.NewLine);
            // The phone is the cell phone when set, otherwise the landline when set, otherwise the
            // underscore placeholder. The second test uses a non-short-circuit & on two booleans,
            // which gives the same result as &&.
            string __phone = "________";
            if (!manager.IscelphoneNull())
            {
                __phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                __phone = manager.phone;
            }
            // GetAgendaText ends each item with a line break, so this block starts on the line
            // after the last agenda item.
            message.Append(GetAgendaText() + Environment.NewLine +
                "Начало регистрации участников собрания кредиторов: " + AssemblyRegBegin.ToShortDateString() + " г. в " +
                AssemblyRegBegin.Hour.ToString() + " часов " + AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') +
                " минут по местному времени. Окончание регистрации участников собрания кредиторов: " + AssemblyRegEnd.ToShortDateString() +
                " г. в " + AssemblyRegEnd.Hour.ToString() + " часов " + AssemblyRegEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени. " +
                "Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, " +
                "надлежащим образом оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании кредиторов, " +
                "а также надлежащим образом заверенные копии указанных документов. " +
                "Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку)." + Environment.NewLine +
                Environment.NewLine +
                "С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c " +
                AssemblyDocBegin.ToShortDateString() + " г. и до даты проведения собрания кредиторов включительно, по адресу: " +
                DeleteZeros(AcquaintanceAddress.AddressString) + ", с " + AssemblyDocBegin.Hour.ToString() + " часов " +
                AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " + AssemblyDocEnd.Hour.ToString() + " часов " +
                AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                "предварительно согласовав дату и время ознакомления по телефону: " + __phone + ". ");
            return message.ToString();
        }

        /// <summary>
        /// Absentee version of the creditors' notice. Ballots are sent to the meeting address,
        /// AssemblyDate serves as the ballot deadline, and a final paragraph gives the date and
        /// hours for reviewing the decisions, taken from the absentee parameters. Addresses are
        /// used as stored, without DeleteZeros.
        /// </summary>
        public string GetMessageAgendaForAbsent(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            message.Append(Environment.NewLine + "В соответствии с абз. 3 п. 7 ст. 213.8 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)» " +
                "настоящим уведомляю Вас о проведении собрания кредиторов в форме заочного голосования. " +
                Environment.NewLine + "Повестка дня собрания кредиторов: " + Environment.NewLine);
            string __phone = "________";
            if (!manager.IscelphoneNull())
            {
                __phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                __phone = manager.phone;
            }
            message.Append(GetAgendaText());
            message.Append("Для участия в голосовании необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, " +
                "и направить по адресу: ");
            // AssemblyDateAsqWithSolutions is evaluated before the begin and end times in this
            // concatenation, so its refresh of the absentee parameters feeds both of them.
            message.Append(АдресСобрания.AddressString + " заполненные бюллетени для голосования с приложением копий следующих документов: " +
                "паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, " +
                "подтверждающих полномочия на участие в собрании кредиторов. Дата и время окончания приема бюллетеней: " +
                AssemblyDate.ToShortDateString() + " г. в " + AssemblyDate.Hour.ToString() + " часов " +
                AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени." + Environment.NewLine +
                "С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с " +
                AssemblyDocBegin.ToShortDateString() + " г. и до даты приёма бюллетеней, по адресу " + AcquaintanceAddress.AddressString + ", с " + AssemblyDocBegin.Hour.ToString() + " часов " +
                AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " + AssemblyDocEnd.Hour.ToString() + " часов " +
                AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                "предварительно согласовав время с финансовым управляющим по телефону: " + __phone + "." +
                Environment.NewLine +
                "С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с " +
                AssemblyDateAsqWithSolutions.ToShortDateString() + " по адресу " + АдресОзнакомленияСРезультатами.AddressString + " с " +
                AssemblyBeginTimeAsqWithSolutions.Hour.ToString() + " часов " + AssemblyBeginTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                AssemblyEndTimeAsqWithSolutions.Hour.ToString() + " часов " + AssemblyEndTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут " +
                "по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                "предварительно согласовав время с финансовым управляющим по телефону " + __phone + "."

                );
            return message.ToString();
        }

        /// <summary>
        /// Maps the procedure to the adjective placed before the manager title. AbsentDebtor types
        /// and every unlisted type fall back to "конкурсный".
        /// </summary>
        private string _getProcedureType(Guid id)
        {
            DBCommon.ManagerProcedureType _procedureType = DBCommon.GetProcedureType(id);
            switch (_procedureType)
            {
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    return "временный";
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                    return "конкурсный";
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    return "внешний";
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    return "конкурсный";
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    return "финансовый";
                default:
                    return "конкурсный";
            }
        }

        /// <summary>
        /// Absentee notice variant that inserts the debtor name as stored, without declension, and
        /// takes the manager adjective from _getProcedureType.
        /// </summary>
        public string GetMessageAgendaForAbsentJuradical(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow manager,
            DeptorDS.DeptorRow debtorRow)
        {
            StringBuilder mesage = new StringBuilder();
            mesage.Append(BO.ManagerProcedureBO.GetLongFoundation(manProcRow.manproc_id, debtorRow.deptor_id, manager.manager_id, false, true));
            mesage.Append(Environment.NewLine);
            mesage.AppendFormat("Настоящим {0} управляющий уведомляет о проведении собрания кредиторов ", _getProcedureType(manProcRow.procedure_id));
            mesage.Append(debtorRow.name);
            mesage.Append(" в форме заочного голосования.");
            mesage.Append(Environment.NewLine);
            mesage.Append("Повестка дня собрания кредиторов: ");
            mesage.Append(Environment.NewLine);
            string __phone = "________";
            if (!manager.IscelphoneNull())
            {
                __phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                __phone = manager.phone;
            }
            mesage.Append(GetAgendaText());
            mesage.Append(Environment.NewLine);
            mesage.Append("Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            mesage.Append(АдресСобрания.AddressString);
            mesage.Append(" заполненные бюллетени для голосования с приложением надлежащим образом " +
                "заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, " +
                "надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих полномочия на участие в собрании кредиторов. ");
            mesage.Append("Дата и время окончания приема бюллетеней: " +
                AssemblyDate.ToShortDateString() + " г. в " + AssemblyDate.Hour.ToString() + " часов " +
                AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени.");
            mesage.Append(Environment.NewLine);
            mesage.Append("С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с " +
                AssemblyDocBegin.ToShortDateString() + " г. и до даты окончания приема бюллетеней, по адресу " + AcquaintanceAddress.AddressString + ", с " + AssemblyDocBegin.Hour.ToString() + " часов " +
                AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " + AssemblyDocEnd.Hour.ToString() + " часов " +
                AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                "предварительно согласовав дату и время ознакомления по телефону: " + __phone + ".");
            mesage.Append(Environment.NewLine +
                "С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с " +
                AssemblyDateAsqWithSolutions.ToShortDateString() + " по адресу " + АдресОзнакомленияСРезультатами.AddressString +
                " с " + AssemblyBeginTimeAsqWithSolutions.Hour.ToString() + " часов " +
                AssemblyBeginTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                AssemblyEndTimeAsqWithSolutions.Hour.ToString() + " часов " +
                AssemblyEndTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени " +
                "(кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону " + __phone + ".");
            return mesage.ToString();
        }

        /// <summary>
        /// Notice for a workers' meeting. Times print as the hour, a dot and the padded minute, so
        /// 14:00 becomes "14.00". Unlike the creditors' notice, it gives only the registration
        /// window and has no document review section.
        /// </summary>
        public string GetMessageWorkerAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string headerPhrase = string.Empty;
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(managerProc.procedure_id);
            switch (procType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    headerPhrase = "конкурсный управляющий"; break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    headerPhrase = "временный управляющий"; break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    headerPhrase = "внешний управляющий"; break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    headerPhrase = "финансовый управляющий"; break;
            }
            string adressee = string.Empty;
            // For DebtRestructuring and PropertyRealization the addressee is the debtor's first,
            // middle and last name in genitive, or a placeholder when FullName returns empty;
            // otherwise it is the stored name.
            if (procType == DBCommon.ManagerProcedureType.DebtRestructuring ||
                procType == DBCommon.ManagerProcedureType.PropertyRealization)
            {
                string initials = StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty));
                adressee = DeclensionUtils.GetTextToPadezh(initials.Equals(string.Empty) ? "____________" : initials, Padezh.Genitive);
            }
            else
            {
                adressee = deptor.name;
            }
            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            // The headline always declines deptor.name, even where adressee holds the person's
            // name; adressee appears only in the sentence about required documents.
            message.Append(" Настоящим " + headerPhrase + " уведомляет о проведении собрания работников, бывших работников " + DeclensionUtils.GetTextToPadezh(deptor.name,
                Padezh.Genitive) + ". ");
            message.Append("Собрание состоится " + AssemblyDate.ToShortDateString() + " г. в " +
                AssemblyDate.Hour.ToString() + "." + AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " (здесь и далее по тексту – время местное) по адресу: " +
                DeleteZeros(АдресСобрания.AddressString) + ", со следующей повесткой дня: " + Environment.NewLine);
            message.Append(GetAgendaText() +
                "Регистрация участников собрания состоится " + AssemblyRegBegin.ToShortDateString() + " г. с " +
                AssemblyRegBegin.Hour.ToString() + "." + AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') + " до " + AssemblyRegEnd.Hour.ToString() + "." +
                AssemblyRegEnd.Minute.ToString().ToString().PadLeft(2, '0') + ". Для участия в собрании необходимо иметь при себе паспорт или иной документ, " +
                "удостоверяющий личность, надлежащим образом оформленную доверенность (в случае участия представителя), иные документы, подтверждающие полномочия " +
                "на участие в собрании работников, бывших работников " + adressee + " (при наличии), а также надлежащим образом заверенные копии указанных документов. " +
                "Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку).");
            return message.ToString();
        }

        /// <summary>
        /// Absentee workers' notice: the agenda, the ballot address after DeleteZeros, and the
        /// ballot deadline taken from AssemblyDate.
        /// </summary>
        public string GetMessageWorkerAgendaForAbsent(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string headerPhrase = string.Empty;
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(managerProc.procedure_id);
            switch (procType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    headerPhrase = "конкурсный управляющий"; break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    headerPhrase = "временный управляющий"; break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    headerPhrase = "внешний управляющий"; break;
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    headerPhrase = "финансовый управляющий"; break;
            }
            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            message.Append(Environment.NewLine + "Настоящим " + headerPhrase + " уведомляет о проведении собрания работников, бывших работников " +
                DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Genitive) + "в форме заочного голосования. Повестка дня собрания: " + Environment.NewLine);
            message.Append(GetAgendaText());
            message.Append("Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования" +
                " по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            message.Append(DeleteZeros(АдресСобрания.AddressString) + " заполненные бюллетени для голосования с приложением надлежащим образом заверенных " +
                "копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, " +
                "надлежащим образом оформленной доверенности (в случае подписания представителем), иных документов, подтверждающих полномочия на участие в собрании работников, бывших работников " +
                DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Genitive) + " (при наличии). " +
                "Дата и время окончания приёма бюллетеней: " +
                AssemblyDate.ToShortDateString() + " г. в " + AssemblyDate.Hour.ToString() + "." + AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " по местному времени.");
            return message.ToString();
        }

        /// <summary>
        /// Builds the results text for a workers' meeting. It opens with the court foundation from
        /// GetFoundation, then the debtor and manager particulars, with underscore placeholders for
        /// null columns, and a procedure-specific appointment phrase. Then come either the
        /// decisions from GetNumeratedAgendaText or the not-held wording, followed by attendance
        /// and the GetTotalClaimSumInQueue total for queue 2.
        /// </summary>
        public string GetMessageWorkerAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            GetFoundation(managerProc, message);
            string _d_name = deptor.IsnameNull() ? "____________" : deptor.name;
            string _d_ogrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string _d_inn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string _d_adress = "____________";
            // The address is composed only when at least one of the four address columns is set;
            // when all four are null the placeholder stays.
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                _d_adress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            string _m_fullname = "____________";
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                _m_fullname = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string _m_inn = manager.IsinnNull() ? "____________" : manager.inn;
            // SNILS is formatted by GetSnilsWithMask. The SRO name prefers shortsro through
            // GetSroNameToPadezh, then memberof in genitive, then the placeholder.
            string _m_snils = manager.IssnilsNull() ? "________________" : BO.ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string _m_adress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string _m_sro;
            if (manager.IsshortsroNull()) _m_sro = manager.IsmemberofNull() ? "____________" : DeclensionUtils.GetTextToPadezh(manager.memberof, Padezh.Genitive);
            else _m_sro = BO.ManagerBO.GetSroNameToPadezh(manager.shortsro, Padezh.Genitive);
            string _m_sro_ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string _m_sro_inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string _m_sro_address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            // Reads the row column directly, so a null date gives the placeholder instead of the
            // default DateTime.
            string _assemblyDate = _assemblyRow.Isassembly_dateNull() ? "____________" : _assemblyRow.assembly_date.ToShortDateString();

            string _appointment, _action, _manager_adr, managerPost = " ", _all_d_name;
            // Both names come from the debtor row's first, middle and last name columns: _m_name
            // is in nominative, _all_m_name in genitive. CheckDBNull reads missing columns as
            // empty strings.
            string _m_name = DeclensionUtils.GetTextToPadezh(
                StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.Nominative);
            string _all_m_name = DeclensionUtils.GetTextToPadezh(
                StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.Genitive);
            ; StringBuilder fioBuilder = new StringBuilder();
            GetManagerFoundation(managerProc, fioBuilder);
            // For DebtRestructuring and PropertyRealization the debtor is described with birth
            // data, SNILS, INN, address and previous names. Every other type uses the OGRN, INN
            // and address form.
            switch (DBCommon.GetProcedureType(managerProc.procedure_id))
            {
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                    // PropertyRealization takes the nominative name and DebtRestructuring the
                    // genitive; an empty result is replaced by the placeholder.
                    if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.PropertyRealization)
                    {
                        _d_name = _m_name;
                    }
                    if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.DebtRestructuring)
                    {
                        _d_name = _all_m_name;
                    }
                    if (_d_name == string.Empty) _d_name = "____________";
                    string marker;
                    // When all four address columns are empty strings, the wording switches to the
                    // one built on region2.
                    if (deptor.post_index == string.Empty && deptor.region1 == string.Empty &&
                        deptor.city == string.Empty && deptor.a_address == string.Empty)
                        marker = ", фактическое место жительства: " + deptor.region2;
                    else
                        marker = ", адрес регистрации по месту жительства: " + StringUtils.Address(
                            deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                            StringUtils.AddressForm.Short);
                    string previousFIO = string.Empty;
                    // Previous names are added, preceded by a comma, only when the column is set
                    // and GetFullFormulation returns non-empty text.
                    if (!deptor.Isprevious_fio_listNull())
                    {
                        previousFIO = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(deptor, true);
                        if (!string.IsNullOrEmpty(previousFIO))
                        {
                            previousFIO = ", " + previousFIO;
                        }
                    }

                    _all_d_name = _d_name + " (дата рождения: " + BO.ManagerProcedureBO.CheckDBNull(deptor, "date_birth", "____________") + " г., " +
                        "место рождения: " + BO.ManagerProcedureBO.CheckDBNull(deptor, "place_birth", "____________") + ", " +
                        "СНИЛС " + BO.ManagerProcedureBO.CheckDBNull(deptor, "snils", "________________") + ", " +
                        "ИНН " + BO.ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________") + marker + previousFIO + ") ";
                    break;
                default:
                    _all_d_name = _d_name + " (ОГРН " + _d_ogrn + ", ИНН " + _d_inn + ", адрес: " + _d_adress + ") ";
                    break;
            }

            // Each branch picks the appointment phrase, the approval phrase appended to
            // fioBuilder, and the manager title forms. fioBuilder.Length > 0 means
            // GetManagerFoundation already wrote the start of a sentence, so the phrase begins in
            // lowercase; otherwise it is capitalised. manager.sex true leaves the participle
            // without an ending, while false appends "а".
            if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.ExternalManagementNew ||
                DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.ExternalManagement)
            {
                _appointment = "введена процедура внешнего управления. ";
                fioBuilder.AppendFormat("{0}нешним управляющим утвержден{1} ", fioBuilder.Length > 0 ? "в" : "В",
                manager.sex ? string.Empty : "а");
                _manager_adr = "внешнему управляющему";
                _action = "внешний управляющий";
                // managerPost " в отношении " is set only for external management, observation and
                // debt restructuring; other types keep the single space it started with.
                managerPost = " в отношении ";
            }
            else if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.ObservationNew ||
                DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.Observation)
            {
                _appointment = "введена процедура наблюдения. ";
                fioBuilder.AppendFormat("{0}ременным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "в" : "В",
                manager.sex ? string.Empty : "а");
                _manager_adr = "временному управляющему";
                _action = "временный управляющий";
                managerPost = " в отношении ";
            }
            else if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.DebtRestructuring)
            {
                _appointment = "введена процедура реструктуризации долгов. ";
                fioBuilder.AppendFormat("{0}инансовым управляющим утвержден{1} ", fioBuilder.Length > 0 ? "ф" : "Ф",
                manager.sex ? string.Empty : "а");
                _manager_adr = "финансовому управляющему";
                _action = "финансовый управляющий";
                managerPost = " в отношении ";
            }
            else if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.PropertyRealization)
            {
                // deptor.sex selects the feminine or the masculine form of the bankruptcy phrase.
                _appointment = !deptor.sex ? "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. " : "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ";
                fioBuilder.AppendFormat("{0}инансовым управляющим утвержден{1} ", fioBuilder.Length > 0 ? "ф" : "Ф",
                manager.sex ? string.Empty : "а");
                _manager_adr = "финансовому управляющему";
                _action = "финансовый управляющий";
            }
            else if (DBCommon.GetProcedureType(managerProc.procedure_id) ==
                DBCommon.ManagerProcedureType.AbsentDebtorNew ||
                DBCommon.GetProcedureType(managerProc.procedure_id) ==
                DBCommon.ManagerProcedureType.AbsentDebtor)
            {
                _appointment = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            else
            {
                _appointment = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            // The parts are joined in a fixed order: managerPost, the debtor description, the
            // appointment, the foundation with its approval phrase, the manager particulars, the
            // SRO particulars, and then the announcing sentence.
            string barmessage = managerPost + _all_d_name + _appointment + fioBuilder.ToString() + _m_fullname + " (ИНН " + _m_inn + ", СНИЛС " +
                _m_snils + ", адрес для направления корреспонденции " + _manager_adr + ": " + _m_adress + ") - член " + _m_sro + " (ОГРН " + _m_sro_ogrn + ", ИНН " +
                _m_sro_inn + ", адрес: " + _m_sro_address + "). " + Environment.NewLine +
                "Настоящим " + _action + " сообщает, что ";
            // Done selects the grammatical form of this opening and, further down, whether
            // decisions or the failed-quorum wording follow.
            barmessage += Done ? "собранием работников, бывших работников  " : "собрание работников, бывших работников ";
            if (DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.PropertyRealization ||
                DBCommon.GetProcedureType(managerProc.procedure_id) == DBCommon.ManagerProcedureType.DebtRestructuring)
            {
                // For these two procedure types the sentence always uses the genitive name,
                // whatever was chosen above.
                _d_name = _all_m_name;
            }
            barmessage = barmessage + _d_name + ", ";
            // Completed meetings list the decisions and the count of registered participants, with
            // wording that differs only by IsAbsentee. Meetings not completed also report
            // КоличествоРаботников, the count parsed from WorkersCount.
            if (Done)
            {
                if (IsAbsentee)
                {
                    barmessage = barmessage + "проведенным " + _assemblyDate + " г. в форме заочного голосования, приняты следующие решения: " +
                        Environment.NewLine + GetNumeratedAgendaText(false);
                    barmessage = barmessage + "Общее количество работников, бывших работников, принявших участие в заочном голосовании: " +
                        КоличествоЗарегистрированных.ToString() + Environment.NewLine;
                }
                else
                {
                    barmessage = barmessage + "проведенным " + _assemblyDate + " г., приняты следующие решения: " +
                        Environment.NewLine + GetNumeratedAgendaText(false);
                    barmessage = barmessage + "Общее количество работников, бывших работников, присутствовавших на собрании: " +
                        КоличествоЗарегистрированных.ToString() + Environment.NewLine;
                }
                // GetTotalClaimSumInQueue is called with DateTime.Now, so the figure reflects the
                // registry when the text is built, not on the meeting date. decimal.ToString
                // formats it in the current culture.
                barmessage = barmessage + "Сумма требований кредиторов второй очереди: " +
                    BO.CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.";
            }
            else
            {
                if (IsAbsentee)
                {
                    barmessage = barmessage + "назначенное на " + _assemblyDate + " г. в форме заочного голосования, признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine;
                    barmessage = barmessage + "Общее количество работников, бывших работников, принявших участие в заочном голосовании: " +
                        КоличествоЗарегистрированных.ToString() + Environment.NewLine;
                }
                else
                {
                    barmessage = barmessage + "назначенное на " + _assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine;
                    barmessage = barmessage + "Общее количество работников, бывших работников, присутствовавших на собрании: " +
                        КоличествоЗарегистрированных.ToString() + Environment.NewLine;
                }
                barmessage = barmessage + "Общее количество работников, бывших работников на дату созыва собрания: " +
                    КоличествоРаботников.ToString() + Environment.NewLine;
                barmessage = barmessage + "Сумма требований кредиторов второй очереди: " +
                    BO.CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.";
            }
            message.Append(barmessage);
            return message.ToString();
        }

        /// <summary>
        /// Builders' meeting notice. headerPhrase is set only for competitive, absent-debtor and
        /// external management procedures; any other type leaves it empty.
        /// </summary>
        public string GetMessageBuilderAssemblyAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string headerPhrase = string.Empty;
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(managerProc.procedure_id);
            switch (procType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    headerPhrase = "конкурсный управляющий"; break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    headerPhrase = "внешний управляющий"; break;
            }
            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            message.Append(Environment.NewLine + Environment.NewLine + "Настоящим " + headerPhrase + " уведомляет о проведении собрания участников строительства " +
                DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Genitive) + ". ");
            message.Append("Собрание участников строительства состоится " + AssemblyDate.ToShortDateString() + " г. в " + AssemblyDate.Hour.ToString() + " часов " +
                AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " + DeleteZeros(АдресСобрания.AddressString) +
                ", со следующей повесткой дня: " + Environment.NewLine);
            string __phone = "________";
            if (!manager.IscelphoneNull())
            {
                __phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                __phone = manager.phone;
            }
            message.Append(GetAgendaText() +
                Environment.NewLine + "Начало регистрации участников собрания: " +
                AssemblyRegBegin.ToShortDateString() + " г. в " + AssemblyRegBegin.Hour.ToString() + " часов " +
                AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') + " минут по местному времени. Окончание регистрации участников собрания: " +
                AssemblyRegEnd.ToShortDateString() + " г. в " + AssemblyRegEnd.Hour.ToString() + " часов " +
                AssemblyRegEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени. " +
                "Для участия в собрании участников строительства необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, " +
                "надлежащим образом оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании участников строительства, " +
                "а также надлежащим образом заверенные копии указанных документов. " +
                "Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку)." + Environment.NewLine +
                Environment.NewLine +
                "С документами, представляемыми к собранию участников строительства, можно ознакомиться, начиная c " + AssemblyDocBegin.ToShortDateString() +
                " г. и до даты проведения собрания участников строительтсва включительно, по адресу: " + DeleteZeros(AcquaintanceAddress.AddressString) + ", с " +
                AssemblyDocBegin.Hour.ToString() + " часов " + AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                AssemblyDocEnd.Hour.ToString() + " часов " + AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                "предварительно согласовав дату и время ознакомления по телефону: " + __phone + ". ");
            return message.ToString();
        }

        /// <summary>
        /// Builders' meeting result text. The debtor is always described in the OGRN/INN form. Only
        /// AbsentDebtorNew gets the absent-debtor appointment phrase; AbsentDebtor falls through to
        /// the general wording.
        /// </summary>
        public string GetMessageBuilderAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            // GetFoundation writes into message first, so the court act opens the text and
            // barmessage is appended after it.
            GetFoundation(managerProc, message);
            string _d_name = deptor.IsnameNull() ? "____________" : deptor.name;
            string _d_ogrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string _d_inn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string _d_adress = "____________";
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                _d_adress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            string _m_fullname = "____________";
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                _m_fullname = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string _m_inn = manager.IsinnNull() ? "____________" : manager.inn;
            string _m_snils = manager.IssnilsNull() ? "________________" : BO.ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string _m_adress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string _m_sro;
            if (manager.IsshortsroNull()) _m_sro = manager.IsmemberofNull() ? "____________" : DeclensionUtils.GetTextToPadezh(manager.memberof, Padezh.Genitive);
            else _m_sro = BO.ManagerBO.GetSroNameToPadezh(manager.shortsro, Padezh.Genitive);
            string _m_sro_ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string _m_sro_inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string _m_sro_address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            string _assemblyDate = _assemblyRow.Isassembly_dateNull() ? "____________" : _assemblyRow.assembly_date.ToShortDateString();
            string _appointment, _action, _manager_adr, managerPost = " ", _all_d_name;
            StringBuilder fioBuilder = new StringBuilder();
            GetManagerFoundation(managerProc, fioBuilder);
            DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(managerProc.procedure_id);
            _all_d_name = _d_name + " (ОГРН " + _d_ogrn + ", ИНН " + _d_inn + ", адрес: " + _d_adress + ") ";
            if (procType == DBCommon.ManagerProcedureType.ExternalManagementNew ||
                procType == DBCommon.ManagerProcedureType.ExternalManagement)
            {
                _appointment = "введена процедура внешнего управления. ";
                fioBuilder.AppendFormat("{0}нешним управляющим утвержден{1} ", fioBuilder.Length > 0 ? "в" : "В",
                manager.sex ? string.Empty : "а");
                _manager_adr = "внешнему управляющему";
                _action = "внешний управляющий";
                managerPost = " в отношении ";
            }
            else if (procType == DBCommon.ManagerProcedureType.AbsentDebtorNew)
            {
                _appointment = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            else
            {
                _appointment = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            string barmessage = managerPost + _all_d_name + _appointment + fioBuilder.ToString() + _m_fullname + " (ИНН " + _m_inn + ", СНИЛС " +
                _m_snils + ", адрес для направления корреспонденции " + _manager_adr + ": " + _m_adress + ") - член " + _m_sro + " (ОГРН " + _m_sro_ogrn + ", ИНН " +
                _m_sro_inn + ", адрес: " + _m_sro_address + "). " + Environment.NewLine + Environment.NewLine +
                "Настоящим " + _action + " сообщает, что ";
            barmessage += Done ? "собранием участников строительства " : "собрание участников строительства ";
            barmessage = barmessage + _d_name + ", ";
            if (Done)
            {
                // Completed meetings append the numbered decisions; otherwise only the
                // failed-quorum sentence is written.
                barmessage = barmessage + "проведенным " + _assemblyDate + " г., приняты следующие решения: " +
                    Environment.NewLine + GetNumeratedAgendaText(false);
            }
            else
            {
                barmessage = barmessage + "назначенное на " + _assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума.";
            }
            message.Append(barmessage);
            return message.ToString();
        }

        private string DeleteZeros(string str)
        {
            // Null or empty input returns an empty string, so callers always get a string to
            // concatenate.
            if (string.IsNullOrEmpty(str)) return string.Empty;
            else
            {
                string replacement = string.Empty;
                // Removes every run of six digits followed directly by a comma and a whitespace
                // character, wherever it appears. Example: "123456, Town, Street 1" becomes "Town,
                // Street 1", while a five-digit group is left as it is.
                return System.Text.RegularExpressions.Regex.Replace(str, @"\d{6}\,\s", replacement);
            }
        }

        #region Расчет ключевых слов печатного документа

        /// <summary>
        /// Lists the main questions included in the agenda, one per line. Each ends with a period,
        /// or with the no-vote note when вопросБезГолосованияУстановлен equals "свойстваВопроса".
        /// </summary>
        public string GetAgendaText()
        {
            StringBuilder resultAgenda = new StringBuilder();
            List<AgendaItem> mainQuestions = ОсновныеВопросы;
            var simpleCounter = 0;
            // Requires a parsed meeting: without one, ОсновныеВопросы is null and Count() throws
            // ArgumentNullException.
            for (int i = 0; i < mainQuestions.Count(); i++)
            {
                if (mainQuestions[i].включенВповестку)
                {
                    string additionalEnd = ".";
                    if (mainQuestions[i].вопросБезГолосования && mainQuestions[i].вопросБезГолосованияУстановлен == "свойстваВопроса")
                    {
                        additionalEnd = " (вопрос не ставится на голосование).";
                    }
                    // номерВсписке is preferred. _getQuestions fills it with the question's
                    // position when ListNumber is empty, so the running counter applies only if it
                    // comes back empty. Excluded questions keep their positions: main questions 1
                    // (excluded), 2 and 3 print as "2." and "3.".
                    string _number = mainQuestions[i].номерВсписке != "" && mainQuestions[i].номерВсписке != null ? mainQuestions[i].номерВсписке : (simpleCounter + 1).ToString();
                    resultAgenda.AppendLine(_number + ". " + mainQuestions[i].названиеВопроса + additionalEnd);
                    simpleCounter += 1;
                }
            }
            return resultAgenda.ToString();
        }

        /// <summary>
        /// HTML version of the agenda for the PDF notice. Items are separated by &lt;br/&gt;, and
        /// the output is four empty &lt;li&gt; elements when the question list is null.
        /// </summary>
        public string GetAgendaSimpleForNotificationInPDF()
        {
            StringBuilder resultAgenda = new StringBuilder();
            List<AgendaItem> mainQuestions = ОсновныеВопросы;
            if (mainQuestions != null)
            {
                int counter = 0;
                foreach (AgendaItem mainQuestion in mainQuestions)
                {
                    // The counter advances before the inclusion check, so fallback numbers match
                    // each question's position in the full main list, excluded ones included.
                    counter += 1;
                    if (!mainQuestion.включенВповестку)
                        continue;
                    if (mainQuestion.номерВсписке != "" && mainQuestion.номерВсписке != null)
                    {
                        resultAgenda.Append(mainQuestion.номерВсписке + ". " + mainQuestion.названиеВопроса);
                    }
                    else
                    {
                        resultAgenda.Append(counter.ToString() + ". " + mainQuestion.названиеВопроса);
                    }
                    if (mainQuestion.вопросБезГолосования && mainQuestion.вопросБезГолосованияУстановлен == "свойстваВопроса")
                    {
                        resultAgenda.Append(" (вопрос не ставится на голосование)");
                    }
                    resultAgenda.Append(".<br/>");
                }
            }
            else
            {
                resultAgenda.Append("<li></li>");
                resultAgenda.Append("<li></li>");
                resultAgenda.Append("<li></li>");
                resultAgenda.Append("<li></li>");
            }
            return resultAgenda.ToString();
        }

        /// <summary>
        /// Creditors' meeting result text. It is built like GetMessageWorkerAssemblyResult, but
        /// with two line breaks before the announcement, no attendance or claim-total lines, and
        /// decisions rendered by GetNumeratedAgendaText(true).
        /// </summary>
        public string GetMessageCredClaimResult(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            GetFoundation(managerProc, message);
            string _d_name = deptor.IsnameNull() ? "____________" : deptor.name;
            string _d_ogrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string _d_inn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string _d_adress = "____________";
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                _d_adress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            string _m_fullname = "____________";
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                _m_fullname = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string _m_inn = manager.IsinnNull() ? "____________" : manager.inn;
            string _m_snils = manager.IssnilsNull() ? "________________" : BO.ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string _m_adress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string _m_sro;
            if (manager.IsshortsroNull()) _m_sro = manager.IsmemberofNull() ? "____________" : DeclensionUtils.GetTextToPadezh(manager.memberof, Padezh.Genitive);
            else _m_sro = BO.ManagerBO.GetSroNameToPadezh(manager.shortsro, Padezh.Genitive);
            string _m_sro_ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string _m_sro_inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string _m_sro_address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            // A null assembly date prints the placeholder rather than a default date.
            string _assemblyDate = _assemblyRow.Isassembly_dateNull() ? "____________" : _assemblyRow.assembly_date.ToShortDateString();

            string _appointment, _action, _manager_adr, managerPost = " ", _all_d_name;
            string _m_name = DeclensionUtils.GetTextToPadezh(
                StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.Nominative);
            string _all_m_name = DeclensionUtils.GetTextToPadezh(
                StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.Genitive);
            ; StringBuilder fioBuilder = new StringBuilder();
            GetManagerFoundation(managerProc, fioBuilder);
            var procedureType = DBCommon.GetProcedureType(managerProc.procedure_id);
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                    if (procedureType == DBCommon.ManagerProcedureType.PropertyRealization)
                    {
                        _d_name = _m_name;
                    }
                    if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring)
                    {
                        _d_name = _all_m_name;
                    }
                    if (_d_name == string.Empty) _d_name = "____________";
                    string marker;
                    if (deptor.post_index == string.Empty && deptor.region1 == string.Empty &&
                        deptor.city == string.Empty && deptor.a_address == string.Empty)
                        marker = ", фактическое место жительства: " + deptor.region2;
                    else
                        marker = ", адрес регистрации по месту жительства: " + StringUtils.Address(
                            deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                            StringUtils.AddressForm.Short);
                    string previousFIO = string.Empty;
                    if (!deptor.Isprevious_fio_listNull())
                    {
                        previousFIO = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(deptor, true);
                        if (!string.IsNullOrEmpty(previousFIO))
                        {
                            previousFIO = ", " + previousFIO;
                        }
                    }

                    _all_d_name = _d_name + " (дата рождения: " + BO.ManagerProcedureBO.CheckDBNull(deptor, "date_birth", "____________") + " г., " +
                        "место рождения: " + BO.ManagerProcedureBO.CheckDBNull(deptor, "place_birth", "____________") + ", " +
                        "СНИЛС " + BO.ManagerProcedureBO.CheckDBNull(deptor, "snils", "________________") + ", " +
                        "ИНН " + BO.ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________") + marker + previousFIO + ") ";
                    break;
                default:
                    _all_d_name = _d_name + " (ОГРН " + _d_ogrn + ", ИНН " + _d_inn + ", адрес: " + _d_adress + ") ";
                    break;
            }

            if (procedureType == DBCommon.ManagerProcedureType.ExternalManagementNew ||
                procedureType == DBCommon.ManagerProcedureType.ExternalManagement)
            {
                _appointment = "введена процедура внешнего управления. ";
                fioBuilder.AppendFormat("{0}нешним управляющим утвержден{1} ", fioBuilder.Length > 0 ? "в" : "В",
                manager.sex ? string.Empty : "а");
                _manager_adr = "внешнему управляющему";
                _action = "внешний управляющий";
                managerPost = " в отношении ";
            }
            else if (procedureType == DBCommon.ManagerProcedureType.ObservationNew ||
                procedureType == DBCommon.ManagerProcedureType.Observation)
            {
                _appointment = "введена процедура наблюдения. ";
                fioBuilder.AppendFormat("{0}ременным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "в" : "В",
                manager.sex ? string.Empty : "а");
                _manager_adr = "временному управляющему";
                _action = "временный управляющий";
                managerPost = " в отношении ";
            }
            else if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring)
            {
                _appointment = "введена процедура реструктуризации долгов. ";
                fioBuilder.AppendFormat("{0}инансовым управляющим утвержден{1} ", fioBuilder.Length > 0 ? "ф" : "Ф",
                manager.sex ? string.Empty : "а");
                _manager_adr = "финансовому управляющему";
                _action = "финансовый управляющий";
                managerPost = " в отношении ";
            }
            else if (procedureType == DBCommon.ManagerProcedureType.PropertyRealization)
            {
                _appointment = !deptor.sex ? "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. " : "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ";
                fioBuilder.AppendFormat("{0}инансовым управляющим утвержден{1} ", fioBuilder.Length > 0 ? "ф" : "Ф",
                manager.sex ? string.Empty : "а");
                _manager_adr = "финансовому управляющему";
                _action = "финансовый управляющий";
            }
            else if (procedureType == DBCommon.ManagerProcedureType.AbsentDebtorNew)
            {
                _appointment = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            else
            {
                _appointment = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                fioBuilder.AppendFormat("{0}онкурсным управляющим утвержден{1} ", fioBuilder.Length > 0 ? "к" : "К",
                    manager.sex ? string.Empty : "а");
                _manager_adr = "конкурсному управляющему";
                _action = "конкурсный управляющий";
            }
            string barmessage = managerPost + _all_d_name + _appointment + fioBuilder.ToString() + _m_fullname + " (ИНН " + _m_inn + ", СНИЛС " +
                _m_snils + ", адрес для направления корреспонденции " + _manager_adr + ": " + _m_adress + ") - член " + _m_sro + " (ОГРН " + _m_sro_ogrn + ", ИНН " +
                _m_sro_inn + ", адрес: " + _m_sro_address + "). " + Environment.NewLine + Environment.NewLine +
                "Настоящим " + _action + " сообщает, что ";
            barmessage += Done ? "собранием кредиторов " : "собрание кредиторов ";
            // Here the switch to the genitive name depends on p_shortname being "РИ" or "РД", not
            // on the procedure type used above.
            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД"))
            {
                _d_name = _all_m_name;
            }
            barmessage = barmessage + _d_name + ", ";
            if (Done)
            {
                barmessage = barmessage + "проведенным " + _assemblyDate + " г.";
                // IsAbsentee decides whether the absentee voting phrase is inserted between the
                // date and the decisions.
                if (IsAbsentee)
                {
                    barmessage += "в форме заочного голосования, приняты следующие решения: ";
                }
                else
                {
                    barmessage += ", приняты следующие решения: ";
                }

                barmessage += Environment.NewLine;
                // Passing true makes every question flagged вопросБезГолосования print as not
                // voted on, however that flag was set.
                barmessage += GetNumeratedAgendaText(true);
            }
            else
            {
                barmessage = barmessage + "назначенное на " + _assemblyDate + " г. ";
                if (IsAbsentee)
                {
                    barmessage += "в форме заочного голосования, ";
                }
                else
                {
                    barmessage += ", ";
                }

                barmessage += "признано несостоявшимся из-за отсутствия кворума.";
            }
            message.Append(barmessage);
            return message.ToString();
        }

        /// <summary>
        /// Committee meeting notice. The manager title forms are chosen from p_shortname, and "ОД"
        /// or any unmatched code gives the competitive forms. Registration is announced by its
        /// start time only.
        /// </summary>
        public string GetMessageCommAssembly(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string _procKind, _procAction;
            if (managerProc.p_shortname.Equals("ВУ") || managerProc.p_shortname.Equals("ВУс"))
            {
                _procKind = "внешний управляющий";
                _procAction = "внешним управляющим";
            }
            else if (managerProc.p_shortname.Equals("Н") || managerProc.p_shortname.Equals("Нс"))
            {
                _procKind = "временный управляющий";
                _procAction = "временным управляющим";
            }
            else if (managerProc.p_shortname.Equals("РД"))
            {
                _procKind = "финансовый управляющий";
                _procAction = "финансовым управляющим";
            }
            else if (managerProc.p_shortname.Equals("РИ"))
            {
                _procKind = "финансовый управляющий";
                _procAction = "финансовым управляющим";
            }
            else if (managerProc.p_shortname.Equals("ОД"))
            {
                _procKind = "конкурсный управляющий";
                _procAction = "конкурсным управляющим";
            }
            else
            {
                _procKind = "конкурсный управляющий";
                _procAction = "конкурсным управляющим";
            }

            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            // The debtor name is declined to genitive here, whatever the procedure kind.
            message.Append(" Настоящим " + _procKind + " уведомляет о проведении заседания комитета кредиторов " +
                DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Genitive) + ". ");
            message.Append("Заседание комитета кредиторов состоится " +
                AssemblyDate.ToShortDateString() + " г. в " +
                AssemblyDate.Hour.ToString() + " часов " +
                AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " +
                DeleteZeros(АдресСобрания.AddressString) + ", со следующей повесткой дня: " + Environment.NewLine);
            string __phone = "________";
            if (!manager.IscelphoneNull())
            {
                __phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                __phone = manager.phone;
            }
            message.Append(GetAgendaText() +
                "Регистрация участников заседания комитета кредиторов будет производиться по месту проведения заседания комитета кредиторов " +
                AssemblyRegBegin.ToShortDateString() + " г. с " +
                AssemblyRegBegin.Hour.ToString() + " часов " + AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') +
                " минут по местному времени." +
                "  Для участия в заседании комитета кредиторов необходимо иметь при себе документ," +
                " удостоверяющий личность." + Environment.NewLine +
                " С документами, представляемыми к заседанию комитета кредиторов, можно ознакомиться," +
                " начиная c " +
                AssemblyDocBegin.ToShortDateString() +
                " г. до даты проведения " +
                " заседания комитета кредиторов, по адресу: " +
                DeleteZeros(AcquaintanceAddress.AddressString) + ", с " + AssemblyDocBegin.Hour.ToString() + " часов " +
                AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                AssemblyDocEnd.Hour.ToString() + " часов " +
                AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') +
                " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней)," +
                " предварительно согласовав время с " + _procAction +
                "  по телефону: " + __phone + ". ");
            return message.ToString();
        }

        /// <summary>
        /// Committee meeting result text. It uses AssemblyDate, so a null date prints as
        /// default(DateTime) rather than a placeholder.
        /// </summary>
        public string GetMessageCommAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            StringBuilder message = new StringBuilder();
            string _procKind;
            string _d_name = deptor.IsnameNull() ? "____________" : deptor.name;
            if (managerProc.p_shortname.Equals("ВУ") || managerProc.p_shortname.Equals("ВУс"))
            {
                _procKind = "внешний управляющий";
            }
            else if (managerProc.p_shortname.Equals("Н") || managerProc.p_shortname.Equals("Нс"))
            {
                _procKind = "временный управляющий";
            }
            else if (managerProc.p_shortname.Equals("РД"))
            {
                _procKind = "финансовый управляющий";
            }
            else if (managerProc.p_shortname.Equals("РИ"))
            {
                _procKind = "финансовый управляющий";
            }
            else if (managerProc.p_shortname.Equals("ОД"))
            {
                _procKind = "конкурсный управляющий";
            }
            else
            {
                _procKind = "конкурсный управляющий";
            }

            message.Append(BO.ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            string barmessage = "Настоящим " + _procKind + " сообщает, что ";
            barmessage += Done ? "на заседании комитета кредиторов " : "заседание комитета кредиторов ";

            string _m_name = DeclensionUtils.GetTextToPadezh(
                StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty),
                BO.ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty), BO.ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.Genitive);
            // For "РИ" and "РД" the debtor's person name in genitive replaces the stored name.
            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД"))
            {
                _d_name = _m_name;
            }
            barmessage = barmessage + _d_name + ", ";
            // Done selects between the decisions list and the failed-quorum sentence; only the
            // main questions' decisions get a trailing period in GetNumeratedAgendaText.
            if (Done)
                barmessage = barmessage + "проведенном " + AssemblyDate.ToShortDateString() +
                    " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(false);
            else
                barmessage = barmessage + "назначенное на " + AssemblyDate.ToShortDateString() + " г., признано несостоявшимся из-за отсутствия кворума.";
            message.Append(barmessage);
            return message.ToString();
        }

        /// <summary>
        /// Produces the numbered decisions: included main questions, then every suggestion with no
        /// inclusion check, then included additional questions. The counter i grows only for
        /// printed items and is used only when номерВсписке is empty. Questions marked as without
        /// vote print a fixed not-voted sentence, and isEFRSB widens that rule to any question with
        /// вопросБезГолосования set.
        /// </summary>
        public string GetNumeratedAgendaText(bool isEFRSB = false)
        {
            StringBuilder resultAgenda = new StringBuilder();
            List<AgendaItem> mainQuestions = ОсновныеВопросы;
            List<AgendaItem> requestQuestions = Заявки;
            List<AgendaItem> additQuestions = ДополнительныеВопросы;
            int i = 1;
            foreach (AgendaItem item in mainQuestions)
            {
                var _number = item.номерВсписке != "" && item.номерВсписке != null ? item.номерВсписке : i.ToString();
                if (item.включенВповестку)
                {
                    // Example: a question with вопросБезГолосования true and
                    // вопросБезГолосованияУстановлен other than "свойстваВопроса" prints its
                    // decision when isEFRSB is false and the not-voted sentence when it is true.
                    if ((item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса") || (isEFRSB && item.вопросБезГолосования))
                    {
                        resultAgenda.AppendLine(string.Format("{0}. {1}", _number, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        resultAgenda.AppendLine(string.Format("{0}. {1}.", _number, item.принятоеРешение));
                    }
                    i += 1;
                }
            }
            // Suggestions print their accepted decisions even when they are not included in the
            // agenda, and without a trailing period.
            foreach (AgendaItem item in requestQuestions)
            {
                var _number = item.номерВсписке != "" && item.номерВсписке != null ? item.номерВсписке : i.ToString();
                resultAgenda.AppendLine(string.Format("{0}. {1}", _number, item.принятоеРешение));
                i += 1;
            }
            foreach (AgendaItem item in additQuestions)
            {
                if (item.включенВповестку)
                {
                    var _number = item.номерВсписке != "" && item.номерВсписке != null ? item.номерВсписке : i.ToString();
                    if ((item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса") || (isEFRSB && item.вопросБезГолосования))
                    {
                        resultAgenda.AppendLine(string.Format("{0}. {1}", _number, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        resultAgenda.AppendLine(string.Format("{0}. {1}", _number, item.принятоеРешение));
                    }
                    i += 1;
                }
            }
            return resultAgenda.ToString();
        }

        #endregion Расчет ключевых слов печатного документа

        /// <summary>
        /// Appends the court act that opened the procedure. It starts with "Определением" when
        /// beginFoundation is non-zero and "Решением" otherwise, followed by the contact's lastname
        /// in genitive, procedure_start, the resolution date when present, and the case number.
        /// Nothing is appended when the contact is not found.
        /// </summary>
        public void GetFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            ManagerProcedureDS.ManagerProcedureRow row = managerProc;
            ContactDS temp = BO.ContactBO.GetById(row.contact_id);
            if (temp.Contact.Count > 0)
            {
                if (row.beginFoundation != 0)
                {
                    foundation.Append("Определением ");
                }
                else
                {
                    foundation.Append("Решением ");
                }
                if (temp.Contact[0].IslastnameNull())
                {
                    foundation.Append(" " + temp.Contact[0].lastname);
                }
                string resultStr = DeclensionUtils.GetTextToPadezh(temp.Contact[0].lastname, Padezh.Genitive);
                foundation.Append(resultStr + " от ");
                foundation.Append(row.procedure_start.ToShortDateString() + " г. ");
                if (!row.Isproc_start_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.proc_start_resolute.ToShortDateString());
                }
                foundation.Append("по делу ");
                // "№ " is added only when verdict_def_id does not already contain the sign, so the
                // number never shows it twice.
                if (row.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                foundation.Append(row.verdict_def_id);
            }
        }

        /// <summary>
        /// Appends the act that appointed the manager, ending with a space. When appointFoundation
        /// is non-zero it returns without writing and leaves the builder empty, which is what makes
        /// the result builders capitalise the approval phrase that follows.
        /// </summary>
        public void GetManagerFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            ManagerProcedureDS.ManagerProcedureRow row = managerProc;
            if (row.appointFoundation != 0) return;
            ContactDS temp = BO.ContactBO.GetById(row.contact_id);
            if (temp.Contact.Count > 0)
            {
                foundation.Append("Определением ");
                if (temp.Contact[0].IslastnameNull()) foundation.Append(" " + temp.Contact[0].lastname);

                string resultStr = DeclensionUtils.GetTextToPadezh(temp.Contact[0].lastname, Padezh.Genitive);
                foundation.Append(resultStr + " от ");
                foundation.Append(row.assigned_manager_date.ToShortDateString() + " г. ");
                if (!row.Isassigned_manager_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.assigned_manager_resolute.ToShortDateString());
                }
                foundation.Append("по делу ");
                if (row.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                foundation.Append(row.verdict_def_id).Append(" ");
            }
        }

        #region Принадлежность заявки КК

        /// <summary>
        /// Creates one representative record: _fillRepresentativeDS copies the member into a new
        /// one-row dataset, which is passed to AssemblyRepresentativeBO.Create.
        /// </summary>
        public static void AddRepresentative(Guid manProcID, CreditorMember reprData)
        {
            AssemblyRepresentativeDS ds = new AssemblyRepresentativeDS();
            _fillRepresentativeDS(manProcID, reprData, ds);
            BO.AssemblyRepresentativeBO.Create(ds);
        }

        /// <summary>
        /// Updates an existing representative from a dictionary with Russian keys. Every key read
        /// here must be present with the expected type: a missing key throws KeyNotFoundException
        /// and a wrong type throws InvalidCastException. The record is found by the "id" string
        /// parsed as a Guid, and only its first row is changed.
        /// </summary>
        public static void EditRepresentative(Guid manProcID, IDictionary<string, object> reprData)
        {
            IDictionary<string, object> address =
                (IDictionary<string, object>)reprData["адрес"];
            AssemblyRepresentativeDS ds = BO.AssemblyRepresentativeBO.GetByID(new Guid((string)reprData["id"]));
            AssemblyRepresentativeDS.AssemblyRepresentativeRow row = ds.AssemblyRepresentative[0];
            IDictionary<string, object> passport =
                (IDictionary<string, object>)reprData["паспортныеДанные"];
            string serial = (string)passport["серия"];
            string number = (string)passport["номер"];
            string issue = (string)passport["выдан"];
            if (!string.IsNullOrEmpty(serial) && !string.IsNullOrEmpty(number) &&
                !string.IsNullOrEmpty(issue))
            {
                row.passport = string.Format("{0}, {1}, {2}", serial, number, issue);
            }
            else
            {
                row.passport = "";
            }
            row.manproc_id = manProcID;
            row.name = (string)reprData["наименованиеУчастника"];
            row.document = (string)reprData["реквизитыДокумента"];
            // The status description is mapped back to its StatusRepr code through
            // CodeAndDescriptionAttribute and stored as a byte.
            row.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(BO.StatusRepr),
                (string)reprData["статус"]);
            row.address = (string)address["полныйАдрес"];
            BO.AssemblyRepresentativeBO.Update(ds);
        }

        #endregion Принадлежность заявки КК

        /// <summary>
        /// Flattens main questions, suggestions and additional questions into BO agenda items, in
        /// that order. It returns null when all three lists are empty or null.
        /// </summary>
        public BO.AssemblyBO.AgendaItem[] GetAgendaItems()
        {
            List<AgendaItem> mainQuestions = ОсновныеВопросы;
            List<AgendaItem> addQuestions = ДополнительныеВопросы;
            List<AgendaItem> requestQuestions = Заявки;
            List<BO.AssemblyBO.AgendaItem> resultAgenda = new List<BO.AssemblyBO.AgendaItem>();
            if (mainQuestions != null)
            {
                foreach (AgendaItem item in mainQuestions)
                {
                    BO.AssemblyBO.AgendaItem finalItem = new BO.AssemblyBO.AgendaItem();
                    finalItem.BulletinType = item.типБюллетеня;
                    finalItem.Title = item.названиеВопроса;
                    finalItem.InAgenda = item.включенВповестку;
                    finalItem.IsWithSecuredCreditorVotes = item.учетГолосовЗалогКредиторов;
                    finalItem.Number = item.номерВсписке;
                    resultAgenda.Add(finalItem);
                }
            }
            if (requestQuestions != null)
            {
                foreach (AgendaItem item in requestQuestions)
                {
                    BO.AssemblyBO.AgendaItem finalItem = new BO.AssemblyBO.AgendaItem();
                    // Suggestions always get Bulletin9 and are marked as in the agenda, whatever
                    // their own settings.
                    finalItem.BulletinType = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin9;
                    finalItem.Title = item.названиеВопроса;
                    finalItem.InAgenda = true;
                    finalItem.IsWithSecuredCreditorVotes = item.учетГолосовЗалогКредиторов;
                    finalItem.Number = item.номерВсписке;
                    resultAgenda.Add(finalItem);
                }
            }
            if (addQuestions != null)
            {
                int i = 1;
                foreach (AgendaItem item in addQuestions)
                {
                    BO.AssemblyBO.AgendaItem finalItem = new BO.AssemblyBO.AgendaItem();
                    finalItem.BulletinType = item.типБюллетеня;
                    finalItem.Title = item.названиеВопроса;
                    finalItem.InAgenda = item.включенВповестку;
                    finalItem.IsWithSecuredCreditorVotes = item.учетГолосовЗалогКредиторов;
                    // Included additional questions are renumbered 1, 2, 3 in order, and excluded
                    // ones keep номерВсписке. Example: [in, out, in] gives 1, the stored value,
                    // and 2.
                    finalItem.Number = item.включенВповестку ? i.ToString() : item.номерВсписке;
                    resultAgenda.Add(finalItem);
                    if (item.включенВповестку)
                    {
                        i++;
                    }
                }
            }
            // Callers such as КоличествоЗарегистрированныхУчастниковСПравомГолоса test for null
            // before using the array.
            if (resultAgenda.Count == 0) return null;
            return resultAgenda.ToArray();
        }

        /// <summary>
        /// Converts domain questions of the requested kind into AgendaItem objects, returning null
        /// when no meeting is parsed. Additional questions and suggestions are renumbered in place
        /// before copying, so their ListNumber values change on _meeting itself.
        /// </summary>
        private List<AgendaItem> _getQuestions(AgendaItemType agendaItemType = AgendaItemType.Unknown)
        {
            if (_meeting == null) return null;
            SortedQuestions questions = _meeting.Questions;
            List<Question> tempQuestions = new List<Question>();
            switch (agendaItemType)
            {
                case AgendaItemType.Unknown:
                    // For Unknown the three lists are concatenated and i runs across all of them.
                    // Additional and suggestion items already carry fresh ListNumber values, so
                    // the position fallback only reaches main questions with an empty ListNumber.
                    tempQuestions.AddRange(questions.MainQuestions);
                    _setNumberForQuestion(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    tempQuestions.AddRange(questions.AdditionalQuestions);
                    _setNumberForQuestion(questions.Suggestions, AgendaItemType.RequestQuestion);
                    tempQuestions.AddRange(questions.Suggestions);
                    break;

                case AgendaItemType.MainQuestion:
                    tempQuestions.AddRange(questions.MainQuestions);
                    break;

                case AgendaItemType.AdditionalQuestions:
                    _setNumberForQuestion(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    tempQuestions.AddRange(questions.AdditionalQuestions);
                    break;

                case AgendaItemType.RequestQuestion:
                    _setNumberForQuestion(questions.Suggestions, AgendaItemType.RequestQuestion);
                    tempQuestions.AddRange(questions.Suggestions);
                    break;
            }
            List<AgendaItem> searchedAgenda = new List<AgendaItem>();
            int i = 0;
            foreach (Question item in tempQuestions)
            {
                AgendaItem tempAgenda = new AgendaItem();
                i++;
                tempAgenda.названиеВопроса = item.Title;
                tempAgenda.статусВопроса = item.Status;
                tempAgenda.типРасчетаГолосов = item.VoteCalculationType;
                tempAgenda.учетГолосовЗалогКредиторов = item.IsVoteCountingMortgageCreditor;
                tempAgenda.типБюллетеня = _setBulletinType(item.BulletinType);
                tempAgenda.формулировкаРешения = item.Decision;
                tempAgenda.формулировкаОтвета = item.Answer;
                tempAgenda.включенВповестку = Convert.ToBoolean(item.IsInAgenda);
                tempAgenda.вопросБезГолосования = Convert.ToBoolean(item.IsWithoutVote);
                tempAgenda.вопросБезГолосованияУстановлен = item.WithoutVoteSelected;
                tempAgenda.привязкаЗаявкиКдопВопросу = (item.LinkSuggestionToAdditional != null ? item.LinkSuggestionToAdditional.ToString() : null);
                tempAgenda.принятоеРешение = item.AcceptedDecision;
                // An empty ListNumber falls back to the item's 1-based position in tempQuestions.
                tempAgenda.номерВсписке = string.IsNullOrEmpty(item.ListNumber) ? i.ToString() : item.ListNumber;
                // Vote data is copied only when a vote exists; otherwise the vote fields of the
                // AgendaItem are left unset.
                if (item.Vote != null)
                {
                    tempAgenda.ГолосованиеПоВопросу = item.Vote;
                    tempAgenda.ГолосаПользователей = item.Vote.UserVotes;
                    tempAgenda.ВариантыГолосования = new List<VoteResult>();
                    if (item.Vote.VoteVariants != null)
                    {
                        foreach (VoteVariant variant in item.Vote.VoteVariants)// проверяем каждый вариант
                        {
                            VoteResult voteResult = new VoteResult();
                            voteResult.НазваниеВарианта = variant.VariantName;
                            voteResult.ЗначениеОтвета = variant.AnswerValue;
                            voteResult.КоличествоГолосов = variant.VoteCount;
                            voteResult.ТребованияСумма = variant.ClaimSum;
                            tempAgenda.ВариантыГолосования.Add(voteResult);
                        }
                    }
                }
                searchedAgenda.Add(tempAgenda);
            }
            return searchedAgenda;
        }

        /// <summary>
        /// Overwrites ListNumber with 1..n for additional questions and suggestions and leaves main
        /// and unknown kinds untouched. A null array throws in the foreach.
        /// </summary>
        private void _setNumberForQuestion(Question[] questionList, AgendaItemType agendaItemType = AgendaItemType.Unknown)
        {
            int i;
            switch (agendaItemType)
            {
                case AgendaItemType.Unknown:
                case AgendaItemType.MainQuestion:
                    return;
                case AgendaItemType.AdditionalQuestions:
                case AgendaItemType.RequestQuestion:
                    i = 1;
                    foreach (Question question in questionList)
                    {
                        question.ListNumber = i.ToString();
                        i++;
                    }
                    return;
            }
        }

        /// <summary>
        /// Assigns two independent 1-based sequences in list order: NumberInclude to voters and
        /// NumberNotInclude to everyone else. Example: [vote, no vote, vote] gets NumberInclude 1
        /// and 2 on the first and third entries and NumberNotInclude 1 on the second. The same list
        /// instance is changed and returned.
        /// </summary>
        private List<AssemblyParticipant> _incrementNumberAssemblyParticipants(List<AssemblyParticipant> listAssemblyParticipants)
        {
            int countInclude = 1; //участники с правом решающего голоса
            int countNotinclude = 1; //участники без права решающего голоса
            foreach (AssemblyParticipant assemblyParticipant in listAssemblyParticipants)
            {
                if (assemblyParticipant.CanVote)
                {
                    assemblyParticipant.NumberInclude = countInclude;
                    countInclude++;
                }
                else
                {
                    assemblyParticipant.NumberNotInclude = countNotinclude;
                    countNotinclude++;
                }
            }
            return listAssemblyParticipants;
        }
    
        /// <summary>
        /// Maps the stored bulletin name to the enum. Any unmatched or null name gives Bulletin1,
        /// the same result as "бюллетень1Простой".
        /// </summary>
        private OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes _setBulletinType(string type)
        {
            OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;
            switch (type)
            {
                case "бюллетень1Простой":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;
                    break;
                case "бюллетень2СВариантамиРешений":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin2;
                    break;
                case "бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin3;
                    break;
                case "бюллетеньОбИзбранииЧленовКомитетаКредиторов":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin4;
                    break;
                case "бюллетеньОСписанииДебиторскойЗадолженности":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin5;
                    break;
                case "бюллетень1ПростойЗастройщик":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinBuilder;
                    break;
                case "бюллетеньПоДопВопросам":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin8;
                    break;
                case "бюллетеньПоВключениюДопВопроса":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin9;
                    break;
                case "пользовательскийБюллетень":
                    typeResult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinUser;
                    break;
            }
            return typeResult;
        }

        /// <summary>
        /// Shortens known participant statuses for tables. Five statuses pass through unchanged,
        /// and anything else, null included, becomes an empty string.
        /// </summary>
        private string _setDescription(string status)
        {
            string returnedStatus = string.Empty;
            switch (status)
            {
                case "Конкурсный кредитор":
                    returnedStatus = "к.к.";
                    break;
                case "Уполномоченный орган":
                    returnedStatus = "уп.ор.";
                    break;
                case "Представитель собственника имущества должника – унитарного предприятия":
                    returnedStatus = "п.с.д.";
                    break;

                case "Представитель учредителей (участников) должника":
                    returnedStatus = "п.уч.д.";
                    break;

                case "Представитель работников должника":
                    returnedStatus = "п.р.д.";
                    break;

                case "СРО":
                case "Орган по контролю (надзору)":
                case "Участник строительства":
                case "Иной":
                case "Росреестр":
                    returnedStatus = status;
                    break;
            }
            return returnedStatus;
        }

        /// <summary>
        /// Appends a representative row for a member unless a row with the same repr_id already
        /// exists. Rows.Find needs a primary key on the table and returns null when nothing
        /// matches, and IndexOf gives -1 for that null. Members without an id get Guid.Empty, so
        /// only the first of them is kept. Address is dereferenced, so a member without one fails
        /// and the error is rethrown wrapped.
        /// </summary>
        private static void _fillRepresentativeDS(Guid manProcID, CreditorMember member,
            AssemblyRepresentativeDS ds)
        {
            try
            {
                AssemblyRepresentativeDS.AssemblyRepresentativeRow row = BO.AssemblyRepresentativeBO.NewAssemblyRepresentativeRow(ds);
                if (member.Passport != null && !string.IsNullOrEmpty(member.Passport.Serial) &&
                    !string.IsNullOrEmpty(member.Passport.Number) &&
                    !string.IsNullOrEmpty(member.Passport.GivenBy))
                {
                    row.passport = string.Format("{0}, {1}, {2}",
                        member.Passport.Serial, member.Passport.Number,
                        member.Passport.GivenBy);
                }
                else
                {
                    row.passport = string.Empty;
                }
                row.repr_id = member.Id ?? Guid.Empty;
                row.manproc_id = manProcID;
                row.name = member.FullName;
                if (member.RepresentativeName != null) row.party_name = member.RepresentativeName;
                row.document = member.Document;
                row.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(BO.StatusRepr),
                    member.Status);
                row.address = member.Address.AddressString;
                row._canvote = member.CanVote;
                DataRow f = null;
                int num = 0;
                f = ((DataTable)ds.AssemblyRepresentative).Rows.Find(row.repr_id);
                num = ((DataTable)ds.AssemblyRepresentative).Rows.IndexOf(f);
                if (num == -1)
                {
                    ds.AssemblyRepresentative.AddAssemblyRepresentativeRow(row);
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Ошибка при добавлении представителя", exc);
            }
        }

        private void _deserializedQuestions(String json)
        {
            // Replaces _meeting on every call, dropping any unsaved changes made to the previous
            // object.
            _meeting = JsonConvert.DeserializeObject<Meeting>(json);
        }

        private void _deserializedParametersForAbsenteeAssembly(String json)
        {
            _meetingForAbsenteeAssembly = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(json);
        }

        /// <summary>
        /// True when any main or additional question counts mortgage-creditor votes; suggestions
        /// are not checked. False when no meeting or no question set is parsed.
        /// </summary>
        public bool ЕстьВопросыДляЗалоговыхКредиторов()
        {
            if (_meeting == null || _meeting.Questions == null) return false;
            return _meeting.Questions.MainQuestions.Any(f => f.IsVoteCountingMortgageCreditor)
                   || _meeting.Questions.AdditionalQuestions.Any(f => f.IsVoteCountingMortgageCreditor);
        }

        /// <summary>
        /// Saves the dataset first. Appointments are updated only after that save returns, and only
        /// when a row exists.
        /// </summary>
        public void UpdateToDB()
        {
            BO.AssemblyBO.Update(_assemblyDS);
            if (_assemblyDS.Assembly.Count > 0)
            {
                BO.AssemblyAppointmentBO.UpdateAppoinmentsByAssembly(_assemblyDS.Assembly[0]);
            }
        }

        /// <summary>
        /// Inserts the dataset and returns its first row, or null when the table is empty.
        /// </summary>
        public AssemblyDS.AssemblyRow CreateToDB()
        {
            BO.AssemblyBO.Create(_assemblyDS);
            return _assemblyDS.Assembly.Count > 0 ? _assemblyDS.Assembly[0] : null;
        }

        /// <summary>
        /// Deletes the record, then re-points the procedure's reference for this assembly type and
        /// removes the appointments linked to this assembly id.
        /// </summary>
        public bool DeleteToDB()
        {
            bool isDeleted = BO.AssemblyBO.Delete(_assemblyRow, true);
            UpdateIdAssemblyInManagerProcedure(_assemblyRow.manproc_id, (AssemblyType)_assemblyRow.type, _assemblyRow.assembly_id);
            BO.AppointmentBO.DeleteByActionID(_assemblyRow.manproc_id, _assemblyRow.assembly_id, null);
            return isDeleted;
        }

        /// <summary>
        /// Acts only when the procedure's stored reference for this type equals assemblyId. It then
        /// points the reference at the first assembly returned by AssemblyBO.GetByID(manProcId,
        /// type), or at Guid.Empty when none is returned, and saves the procedure. Only the
        /// Creditors and BuilderCreditors branch also copies the date, cut to its date part; other
        /// types change nothing.
        /// </summary>
        public void UpdateIdAssemblyInManagerProcedure(Guid manProcId, AssemblyType type, Guid assemblyId)
        {
            var manProcDS = BO.ManagerProcedureBO.GetByManProcId(manProcId);
            // Indexes the first procedure row directly, so an unknown manProcId throws here.
            var manProcRow = manProcDS.ManagerProcedure[0];
            var assemblyDS = BO.AssemblyBO.GetByID(manProcId, type);
            switch (type)
            {
                case AssemblyType.Creditors:
                case AssemblyType.BuilderCreditors:
                    if (manProcRow.assembly_id.Equals(assemblyId))
                    {
                        if (assemblyDS.Assembly.Count > 0)
                        {
                            manProcRow.assembly_id = assemblyDS.Assembly[0].assembly_id;
                            manProcRow.assembly_date = assemblyDS.Assembly[0].assembly_date.Date;
                        }
                        else
                        {
                            manProcRow.assembly_id = Guid.Empty;
                        }
                        BO.ManagerProcedureBO.Update(manProcDS);
                    }
                    break;
                case AssemblyType.Committee:
                    if (manProcRow.comm_assembly_id.Equals(assemblyId))
                    {
                        if (assemblyDS.Assembly.Count > 0)
                        {
                            manProcRow.comm_assembly_id = assemblyDS.Assembly[0].assembly_id;
                        }
                        else
                        {
                            manProcRow.comm_assembly_id = Guid.Empty;
                        }
                        BO.ManagerProcedureBO.Update(manProcDS);
                    }
                    break;
                case AssemblyType.Workers:
                    if (manProcRow.worker_assembly_id.Equals(assemblyId))
                    {
                        if (assemblyDS.Assembly.Count > 0)
                        {
                            manProcRow.worker_assembly_id = assemblyDS.Assembly[0].assembly_id;
                        }
                        else
                        {
                            manProcRow.worker_assembly_id = Guid.Empty;
                        }
                        BO.ManagerProcedureBO.Update(manProcDS);
                    }
                    break;
                case AssemblyType.Builders:
                    if (manProcRow.builder_assembly_id.Equals(assemblyId))
                    {
                        if (assemblyDS.Assembly.Count > 0)
                        {
                            manProcRow.builder_assembly_id = assemblyDS.Assembly[0].assembly_id;
                        }
                        else
                        {
                            manProcRow.builder_assembly_id = Guid.Empty;
                        }
                        BO.ManagerProcedureBO.Update(manProcDS);
                    }
                    break;
            }
        }

        public override DataTable GetTable()
        {
            // Exposes the Assembly table to BaseAdapter consumers; the typed table converts
            // implicitly to DataTable.
            return _assemblyDS.Assembly;
        }
    }
}
