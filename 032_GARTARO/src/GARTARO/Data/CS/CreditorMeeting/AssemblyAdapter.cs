/*
 * Wraps one assembly row of an AssemblyDS and keeps it in step with two parsed objects: a Meeting
 * read from the row's json column and an AbsenteeMeetingResult read from absent_params.
 * Constructors load or create the row and parse both. Date setters write a column, copy it into
 * the Meeting and re-serialize the json, so the columns and the JSON agree. Getters build
 * participant lists, claim totals and agenda lists from the Meeting, and several lists share four
 * running claim totals that AssemblyParticipantList recomputes. Text builders turn these values
 * into notice and result messages, and UpdateToDB, CreateToDB and DeleteToDB persist the row
 * through AssemblyBO.
 */
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.CreditorMeetings.Core;
using GARTARO.Data.CS.CreditorMeeting.Interface;
using GARTARO.EFRSB.DB.Datasets;
using GARTARO.NameDeclension.Core;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Deptor;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using static OBVEVO.Data.DBCommon;

namespace GARTARO.Data.CS.CreditorMeeting
{
    /// <summary>
    /// Адаптер для доступа к данным собрания в стабильном формате
    /// </summary>
    public class AssemblyAdapter : BaseAdapter
    {
        /// <summary>
        /// Serializer settings used each time a date setter rewrites the row's json. Dates are
        /// written as year/month/day followed by an unpadded hour and two-digit minutes, with the
        /// invariant culture, so seconds are dropped from the stored text. The field is public,
        /// static and not readonly, so an assignment anywhere changes the format for every adapter
        /// instance.
        /// </summary>
        public static JsonSerializerSettings JsonDateSettings = new JsonSerializerSettings()
        {
            DateFormatString = "yyyy/MM/dd H:mm",
            Culture = CultureInfo.InvariantCulture
        };

        #region поля

        protected ILog _log = LogManager.GetLogger(typeof(AssemblyAdapter));

        /// <summary>
        /// Датасет с собранием
        /// </summary>
        private readonly AssemblyDS _assemblyDS;

        /// <summary>
        /// Данные собрания
        /// </summary>
        private Meeting _dataMeeting;

        /// <summary>
        /// Параметры заочного голосования
        /// </summary>
        private AbsenteeMeetingResult _absenteeMeetingResult;
        #endregion

        #region Конструкторы

        /// <summary>
        /// Runs the parameterless constructor first, then replaces its blank dataset with the one
        /// loaded by id. When the lookup returns rows, both JSON columns are parsed from the first
        /// row. When it returns none, _assemblyDS is the empty result and _assemblyRow is null. The
        /// Meeting and absentee data then stay as parsed from the discarded blank row, and members
        /// that dereference _assemblyRow throw a NullReferenceException.
        /// </summary>
        public AssemblyAdapter(Guid assemblyId)
            : this()
        {
            _assemblyDS = AssemblyBO.GetByID(assemblyId);
            if (_assemblyDS.Assembly.Count > 0)
            {
                _dataMeeting = JsonConvert.DeserializeObject<Meeting>(_assemblyRow.json);
                _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(_assemblyRow.absent_params);
            }
        }

        /// <summary>
        /// Resolves the current assembly of the given type for the procedure through
        /// AssemblyBO.GetCurrentAssemblyDS and hands that dataset to the AssemblyDS constructor;
        /// the type defaults to Creditors, as it does in the procedure-row overload below.
        /// </summary>
        public AssemblyAdapter(Guid manProcId, AssemblyType assemblyType = AssemblyType.Creditors)
            : this(AssemblyBO.GetCurrentAssemblyDS(manProcId, assemblyType))
        { }

        public AssemblyAdapter(ManagerProcedureDS.ManagerProcedureRow procRow, AssemblyType assemblyType = AssemblyType.Creditors)
            : this(AssemblyBO.GetCurrentAssemblyDS(procRow, assemblyType))
        {
        }
        /// <summary>
        /// Wraps an existing dataset. A null dataset keeps the blank row built by the parameterless
        /// constructor. An empty dataset makes _assemblyRow null, so reading its json throws. Only
        /// the Meeting is reparsed here. _absenteeMeetingResult keeps the value parsed from the
        /// blank row until the Json setter or AssemblyDateAsqWithSolutions reloads it from
        /// absent_params for a row flagged absentee.
        /// </summary>
        public AssemblyAdapter(AssemblyDS assemblyDS)
            : this()
        {
            if (assemblyDS != null)
            {
                _assemblyDS = assemblyDS;
                _dataMeeting = JsonConvert.DeserializeObject<Meeting>(_assemblyRow.json);
            }
        }

        /// <summary>
        /// DataTable.ImportRow copies the row's values and row state into a fresh dataset, so the
        /// adapter works on its own copy and changes made here do not reach the caller's table. As
        /// with the dataset constructor, absent_params is not reparsed at this point.
        /// </summary>
        public AssemblyAdapter(AssemblyDS.AssemblyRow assemblyRow)
            : this()
        {
            _assemblyDS = new AssemblyDS();
            _assemblyDS.Assembly.ImportRow(assemblyRow);
            _dataMeeting = JsonConvert.DeserializeObject<Meeting>(_assemblyRow.json);
        }

        /// <summary>
        /// Для внутренней инициализации данных
        /// </summary>
        public AssemblyAdapter()
        {
            // Builds a one-row dataset from AssemblyBO.NewAssemblyDatesRow and normalises it: not
            // done, marked incomplete, no inspection address, and author, publication data and all
            // four document and registration date columns set to null. The Meeting and absentee
            // result are then parsed from whatever json and absent_params the new row carries, so
            // both fields are set before any property is read.
            _assemblyDS = new AssemblyDS();
            _assemblyDS.Assembly.AddAssemblyRow(AssemblyBO.NewAssemblyDatesRow(_assemblyDS));
            _assemblyRow.done = false;
            _assemblyRow.incomplete = true;
            _assemblyRow.inspection_address = false;
            _assemblyRow.SetauthorNull();
            _assemblyRow.SetmsgInFedresursDateNull();
            _assemblyRow.SetmsgInFedresursNumberNull();
            _assemblyRow.Setassembly_doc_beginNull();
            _assemblyRow.Setassembly_doc_endNull();
            _assemblyRow.Setassembly_reg_beginNull();
            _assemblyRow.Setassembly_reg_endNull();

            _dataMeeting = JsonConvert.DeserializeObject<Meeting>(_assemblyRow.json);
            _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(_assemblyRow.absent_params);
        }
        #endregion

        #region Свойства
        /// <summary>
        /// Recomputed on every access as the first row of the Assembly table, or null when the
        /// dataset is null or the table is empty. Every member of the adapter treats this first row
        /// as the assembly.
        /// </summary>
        private AssemblyDS.AssemblyRow _assemblyRow
        {
            get
            {
                return _assemblyDS?.Assembly.FirstOrDefault();
            }
        }

        /// <summary>
        /// Hands out the same first row. Edits made directly on it skip the row-to-Meeting
        /// synchronisation that the property setters perform, so the json column and _dataMeeting
        /// can drift apart.
        /// </summary>
        public AssemblyDS.AssemblyRow GetAssemblyRow
        {
            get
            {
                return this._assemblyRow;
            }
        }
        /// <summary>
        /// Кэш запроса к БД с рабочей таблицей ЕФРСБ
        /// </summary>
        public EfrsbDemandDS CacheEfrsbDemandDS { get; set; }
        /// <summary>
        /// Кэш запроса к БД с результирующей таблицей ЕФРСБ
        /// </summary>
        public EfrsbDemandDS CacheResultEfrsbDemandDS { get; set; }
        public Guid AssemblyID
        {
            get { return _assemblyRow.assembly_id; }
        }

        /// <summary>
        /// Состояние собрания
        /// </summary>
        public bool Done
        {
            // Filled from Status.IsCompleted by the Json setter; the parameterless constructor
            // starts it at false.
            get { return _assemblyRow.done; }
        }

        /// <summary>
        /// Состояние собрания
        /// </summary>
        public bool Incomplete
        {
            // Filled from Status.IsIncomplited by the Json setter; the parameterless constructor
            // starts it at true.
            get { return _assemblyRow.incomplete; }
        }

        public bool IsFirsMeeting
        {
            // Filled from Meeting.FirstMeeting by the Json setter, as is_repeated is filled from
            // IsRepeatedMeeting.
            get { return _assemblyRow.is_first_assembly; }
        }

        public bool IsRepeatedMeeting
        {
            get { return _assemblyRow.is_repeated; }
        }

        public string InitiatorsJson
        {
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    this._assemblyRow.Setinitiators_infoNull();
                }
                this._assemblyRow.initiators_info = value;
            }
            get
            {
                // Returns null instead of throwing when the column is null. GetInitiatorsText and
                // GetInitiatorsText2 check the result for null or empty before parsing the
                // initiator array.
                return this._assemblyRow.Isinitiators_infoNull() ? null : this._assemblyRow.initiators_info;
            }
        }
        /// <summary>
        /// Данные в формате Json
        /// </summary>
        public string Json
        {
            set
            {
                // Parses the new JSON first, then pushes its dates through the date setters. Each
                // of those setters re-serializes _dataMeeting into the json column with
                // JsonDateSettings, but the final assignment stores the caller's original string,
                // so the raw text is what remains. The Meeting must carry a Status object, because
                // IsCompleted and IsIncomplited are read from it without a null check.
                _dataMeeting = JsonConvert.DeserializeObject<Meeting>(value);

                AssemblyDate = _dataMeeting.MeetingDate;
                // Type is read from the row, so for a workers assembly the type must be set before
                // Json; otherwise the acquaintance dates are copied as well. A workers assembly
                // keeps whatever document dates the row already holds.
                if (Type != AssemblyType.Workers)
                {
                    AssemblyDocBegin = _dataMeeting.BeginAcquaintance;
                    AssemblyDocEnd = _dataMeeting.EndAcquaintance;
                }
                AssemblyRegBegin = _dataMeeting.BeginRegistration;
                AssemblyRegEnd = _dataMeeting.EndRegistration;
                this._assemblyRow.done = _dataMeeting.Status.IsCompleted;
                this._assemblyRow.incomplete = _dataMeeting.Status.IsIncomplited;
                this._assemblyRow.is_first_assembly = _dataMeeting.FirstMeeting;
                this._assemblyRow.is_repeated = _dataMeeting.IsRepeatedMeeting;
                // For a row flagged absentee, absent_params is reparsed so that
                // _absenteeMeetingResult matches the row rather than the value parsed at
                // construction.
                if (!this._assemblyRow.Isis_absenteeNull() && IsAbsentee)
                {
                    _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(this._assemblyRow.absent_params);
                }
                // The assembly_id column is overwritten with the Meeting Id whenever the two
                // differ, so assigning the JSON of another meeting re-keys this row.
                Guid currentId = _dataMeeting.Id;
                if (this._assemblyRow.assembly_id != currentId)
                {
                    this._assemblyRow.assembly_id = currentId;
                }
                this._assemblyRow.json = value;
            }
            get
            {
                // Returns null for an empty table or a null json column, instead of throwing.
                return (_assemblyDS.Assembly.Count > 0 && !_assemblyRow.IsjsonNull()) ? _assemblyRow.json : null;
            }
        }
        /// <summary>
        /// Параметры Json для заочного голосования
        /// </summary>
        public string JsonParametersForAbsenteeAssembly
        {
            set
            {
                // Parses before storing. A malformed string throws a Newtonsoft JsonException and
                // leaves both the cached result and the column unchanged.
                _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(value);
                this._assemblyRow.absent_params = value;
            }
            get
            {
                return (_assemblyDS.Assembly.Count > 0 && !_assemblyRow.Isabsent_paramsNull()) ? _assemblyRow.absent_params : null;
            }
        }
        /// <summary>
        /// Номер сообщения о результатах
        /// </summary>
        public string номерСообщенияОРезультатахЕФРСБ { get { return _dataMeeting.ResultsNumberMessageEFRSB; } }
        /// <summary>
        /// Дата публикации результатов
        /// </summary>
        public string датаПубликацииРезультатовЕФРСБ { get { return _dataMeeting.ResultsPublicationDateEFRSB?.ToShortDateString(); } }
        /// <summary>
        /// Дата публикации на ефрсб
        /// </summary>
        public string датаПубликацииЕФРСБ { get { return _dataMeeting.PublicationDateEFRSB?.ToShortDateString(); } }
        /// <summary>
        /// Номер газеты
        /// </summary>
        public string номерГазеты { get { return _dataMeeting.NewspaperNumber; } }
        /// <summary>
        /// Номер объявления
        /// </summary>
        public string номерОбъявления { get { return _dataMeeting.NewspaperAdNumber; } }
        /// <summary>
        /// Дата публикации объявления
        /// </summary>
        public string датаПубликацииОбъявления { get { return _dataMeeting.CommersantPublicDate?.ToShortDateString(); } }
        /// <summary>
        /// Номер сообщения ЕФРСБ
        /// </summary>
        public string номерСообщенияЕФРСБ { get { return _dataMeeting?.NumberMessageEFRSB; } }

        public DateTime AssemblyDate
        {
            set
            {
                // Writes the column, copies the column value back into the Meeting and
                // re-serializes the whole Meeting into json, so the column, _dataMeeting and the
                // json text agree. The stored text uses JsonDateSettings and therefore keeps only
                // hours and minutes.
                _assemblyRow.assembly_date = value;
                _dataMeeting.MeetingDate = _assemblyRow.assembly_date;
                _assemblyRow.json = JsonConvert.SerializeObject(_dataMeeting, JsonDateSettings);
            }
            get
            {
                // Returns default(DateTime) when there is no row or the column is null; the
                // message builders then print DateTime.MinValue as the date.
                return _assemblyDS.Assembly.Count > 0 && _assemblyRow != null && !_assemblyRow.Isassembly_dateNull() ? _assemblyRow.assembly_date : default(DateTime);
            }
        }

        public DateTime AssemblyDocBegin
        {
            set
            {
                // Same write, copy-back and re-serialize order as AssemblyDate, for the start of
                // document acquaintance. The getter reads the column directly, with no fallback
                // for an empty table or a null column.
                _assemblyRow.assembly_doc_begin = value;
                _dataMeeting.BeginAcquaintance = _assemblyRow.assembly_doc_begin;
                _assemblyRow.json = JsonConvert.SerializeObject(_dataMeeting, JsonDateSettings);
            }
            get
            {
                return _assemblyRow.assembly_doc_begin;
            }
        }

        public DateTime AssemblyDocEnd
        {
            set
            {
                // End of document acquaintance; same write, copy-back and re-serialize sequence as
                // AssemblyDate.
                _assemblyRow.assembly_doc_end = value;
                _dataMeeting.EndAcquaintance = _assemblyRow.assembly_doc_end;
                _assemblyRow.json = JsonConvert.SerializeObject(_dataMeeting, JsonDateSettings);
            }
            get
            {
                return _assemblyRow.assembly_doc_end;
            }
        }

        public DateTime AssemblyRegBegin
        {
            set
            {
                // Start of registration; same write, copy-back and re-serialize sequence as
                // AssemblyDate.
                _assemblyRow.assembly_reg_begin = value;
                _dataMeeting.BeginRegistration = _assemblyRow.assembly_reg_begin;
                _assemblyRow.json = JsonConvert.SerializeObject(_dataMeeting, JsonDateSettings);
            }
            get
            {
                return _assemblyRow.assembly_reg_begin;
            }
        }

        public DateTime AssemblyRegEnd
        {
            set
            {
                // End of registration; same write, copy-back and re-serialize sequence as
                // AssemblyDate.
                _assemblyRow.assembly_reg_end = value;
                _dataMeeting.EndRegistration = _assemblyRow.assembly_reg_end;
                _assemblyRow.json = JsonConvert.SerializeObject(_dataMeeting, JsonDateSettings);
            }
            get
            {
                return _assemblyRow.assembly_reg_end;
            }
        }
        /// <summary>
        /// Дата решений в заочном голосовании
        /// </summary>
        public DateTime AssemblyDateAsqWithSolutions
        {
            get
            {
                // Each read reparses absent_params when the row is flagged absentee, which
                // refreshes the cached _absenteeMeetingResult as a side effect. The begin and end
                // time getters below read that cache without reparsing, so reading this date first
                // makes them reflect the current column. With no result loaded, the date is
                // default(DateTime).
                if (!this._assemblyRow.Isis_absenteeNull() && IsAbsentee)
                {
                    _absenteeMeetingResult = JsonConvert.DeserializeObject<AbsenteeMeetingResult>(this._assemblyRow.absent_params);
                }
                return _absenteeMeetingResult?.Date ?? default(DateTime);
            }
        }
        /// <summary>
        /// Время начала только для решений в заочном голосовании
        /// </summary>
        public DateTime AssemblyBeginTimeAsqWithSolutions
        {
            get
            {
                // Reads the cached absentee result as last parsed. A null result yields
                // default(DateTime), whose Hour and Minute are both 0, so the message text prints
                // "0 часов 00 минут".
                return _absenteeMeetingResult?.Begin ?? default(DateTime);
            }
        }
        /// <summary>
        /// Время окончания только для решений в заочном голосовании
        /// </summary>
        public DateTime AssemblyEndTimeAsqWithSolutions
        {
            get
            {
                return _absenteeMeetingResult?.End ?? default(DateTime);
            }
        }

        public Guid ManProcId
        {
            set
            {
                this._assemblyRow.manproc_id = value;
            }
            get
            {
                return this._assemblyRow.manproc_id;
            }
        }

        public AssemblyType Type
        {
            get
            {
                // Stored as an int column and cast to AssemblyType. The same int is cast to
                // MeetingType when the meeting controller is built for
                // AssemblyParticipantNotRegisteredList.
                return (AssemblyType)this._assemblyRow.type;
            }
            set
            {
                this._assemblyRow.type = (int)value;
            }

        }

        /// <summary>
        /// Признак заочного собрания
        /// </summary>
        public bool IsAbsentee
        {
            set
            {
                // Setting this flag alone does not reparse absent_params. The cache is refreshed
                // on the next Json assignment or the next read of AssemblyDateAsqWithSolutions.
                this._assemblyRow.is_absentee = value;
            }
            get
            {
                return this._assemblyRow.is_absentee;
            }
        }

        public bool ShowInManagerReport
        {
            set
            {
                this._assemblyRow.show_in_manager_report = value;
            }
            get
            {
                return this._assemblyRow.show_in_manager_report;
            }
        }

        public MemberAddress АдресСобрания { get { return _dataMeeting.MeetingAddress; } }

        /// <summary>
        /// Falls back to a new empty MemberAddress when no absentee result is loaded, so message
        /// text can read AddressString without a null check. АдресСобрания above returns the
        /// Meeting's address as stored, with no such fallback.
        /// </summary>
        public MemberAddress АдресОзнакомленияСРезультатами { get { return _absenteeMeetingResult?.Address ?? new MemberAddress(); } }

        /// <summary>
        /// Количество работников в ед
        /// </summary>
        public int КоличествоРаботников { get { return Convert.ToInt32(_dataMeeting.WorkersCount ?? "0"); } }

        public int КоличествоЗарегистрированных
        {
            get
            {
                // Counts registered creditors only; representatives, SRO, Rosreestr and other
                // members are not included, and a missing Members block gives 0.
                return _dataMeeting.Members?.Creditors.Count(h => h.IsRegistred) ?? 0;
            }
        }

        /// <summary>
        /// Количество зарегистрированных участников собрания с правом голоса
        /// </summary>
        public int КоличествоЗарегистрированныхУчастниковСПравомГолоса
        {
            get
            {
                int сount = 0;
                // GetAgendaItems returns null when the meeting has no questions at all. Otherwise
                // only the first agenda item's secured-vote flag decides which branch runs.
                var agendaItems = GetAgendaItems();
                if (agendaItems != null)
                {
                    bool securedVotes = agendaItems.Select(x => x.IsWithSecuredCreditorVotes).FirstOrDefault();
                    // With the flag set, the count comes from the Участники rows that may vote,
                    // which include registered representatives, SRO, Rosreestr and, for
                    // non-absentee meetings, other members. Otherwise AssemblyParticipantList is
                    // counted; it resets the shared claim totals. Its ClaimSum is only the
                    // unsecured part, so a voter holding Deposit 500 and no NotDeposit has
                    // ClaimSum 0 and is not counted.
                    if (securedVotes)
                    {
                        сount = this.Участники.AssemblyRepresentative.Count(h => h._canvote);
                    }
                    else
                        сount = this.AssemblyParticipantList.Count(h => h.CanVote && h.ClaimSum > 0);
                }
                else
                    сount = this.AssemblyParticipantList.Count(h => h.CanVote && h.ClaimSum > 0);

                return сount;
            }
        }

        /// <summary>
        /// Текст уведомления
        /// </summary>
        public string УведомлениеТекст { get { return _dataMeeting.NotificationText ?? string.Empty; } }
        /// <summary>
        /// Количество кредиторов в составе комитета кредиторов
        /// </summary>
        public int CommCreditorsCount { get { return _dataMeeting.CommCreditorMembers?.Length ?? 0; } }
        /// <summary>
        /// Число: по статусу собрания
        /// </summary>
        public int СтатусСобрания
        {
            get
            {
                // The checks run in a fixed order and the first matching flag decides, so a status
                // reporting both incomplete and completed yields 3, not 4. Codes: 0 not scheduled,
                // 1 scheduled, 2 notice sent, 3 incomplete, 4 completed, and -1 when none of the
                // flags is set.
                var status = _dataMeeting.Status;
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
        }

        /// <summary>
        /// Адрес для ознакомления с материалами собрания
        /// </summary>
        public MemberAddress AcquaintanceAddress
        {
            get { return _dataMeeting.AcquaintanceAddress; }
        }
        /// <summary>
        /// Повестка дня собрания основные вопросы
        /// </summary>
        public List<AgendaItem> ОсновныеВопросы
        {
            get
            {
                // Each read builds a fresh list of new AgendaItem objects from the Meeting, so
                // changes to the item fields are not written back. The list is null only when no
                // Meeting is loaded.
                return GetAgendaItemsByType(AgendaItemType.MainQuestion);
            }
        }
        /// <summary>
        /// Повестка дня собрания дополнительные вопросы
        /// </summary>
        public List<AgendaItem> ДополнительныеВопросы
        {
            get
            {
                // Reading this property renumbers the additional questions inside the Meeting to
                // 1..n through AddNumber, as a side effect.
                return GetAgendaItemsByType(AgendaItemType.AdditionalQuestions);
            }
        }
        /// <summary>
        /// Повестка дня собрания заявки
        /// </summary>
        public List<AgendaItem> Заявки
        {
            get
            {
                // Reading this property renumbers the suggestions inside the Meeting to 1..n
                // through AddNumber, as a side effect.
                return GetAgendaItemsByType(AgendaItemType.RequestQuestion);
            }
        }
        /// <summary>
        /// Все вопросы . Заявки в нумерации идут после доп вопросов
        /// </summary>
        public List<AgendaItem> Вопросы
        {
            get
            {
                // Main questions first, then additional questions, then suggestions. The
                // additional and suggestion groups are each renumbered from 1 inside the Meeting
                // before they are copied.
                return GetAgendaItemsByType();
            }
        }
        /// <summary>
        /// Данные списка участников
        /// </summary>
        public AssemblyRepresentativeDS Участники
        {
            get
            {
                // Builds a new AssemblyRepresentativeDS on every read and adds only registered
                // members, in this order: creditors, representatives, SRO, Rosreestr, other
                // members. AddMemberToDataSet skips a member whose Id is already in the table, so
                // a person listed both as a creditor and as a representative appears once, with
                // the data from the first group.
                var sortedMembers = _dataMeeting.Members;

                AssemblyRepresentativeDS ds = new AssemblyRepresentativeDS();
                foreach (var cMember in sortedMembers.Creditors)
                {
                    // Во вкладку Участники включаются и представители участников собрания
                    if (cMember.IsRegistred)
                    {
                        AddMemberToDataSet(ManProcId, cMember, ds);
                    }
                }

                foreach (var cMember in sortedMembers.Representatives)
                {
                    if (cMember.IsRegistred)
                    {
                        AddMemberToDataSet(ManProcId, cMember, ds);
                    }
                }

                var sro = sortedMembers.SRO;
                // SRO and Rosreestr are added only when present, registered and carrying an Id
                // other than Guid.Empty.
                if (sro?.Id != null && sro?.Id != Guid.Empty && sro.IsRegistred)
                {
                    AddMemberToDataSet(ManProcId, sro, ds);
                }

                var rosr = sortedMembers.Rosreestr;
                if (rosr?.Id != null && rosr?.Id != Guid.Empty && rosr.IsRegistred)
                {
                    AddMemberToDataSet(ManProcId, rosr, ds);
                }

                // Other members are skipped when MeetingKind is null, empty or equal to "заочное";
                // they are added only for any other non-empty kind.
                if (!string.IsNullOrEmpty(_dataMeeting.MeetingKind) && !_dataMeeting.MeetingKind.Equals("заочное"))
                {
                    foreach (var cMember in sortedMembers.AnyMembers)
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToDataSet(ManProcId, cMember, ds);
                        }
                    }
                }

                return ds;
            }
        }

        /// <summary>
        /// Список не зарегистрированных участников собрания
        /// </summary>
        public List<AssemblyParticipant> AssemblyParticipantNotRegisteredList
        {
            get
            {
                try
                {

                    List<AssemblyParticipant> participantList = new List<AssemblyParticipant>();
                    // The meeting controller is built for this procedure, the assembly date and
                    // the type column cast to MeetingType. Every CreditorMember among its vote
                    // members for this assembly is listed under its full name. The row percentages
                    // use the shared claim totals as they stand, which are zero until
                    // AssemblyParticipantList or CalculateAssemblyParticipantSumWithPenalty has
                    // run.
                    var meetingControllerLocal = new MeetingFactory(DB.g_Connection, ManProcId, _assemblyRow.assembly_date).CreateMeetingController((MeetingType)_assemblyRow.type);

                    var creditorMembers = meetingControllerLocal.GetVoteMembers(_assemblyRow.assembly_id, null).Where(x => x is CreditorMember);
                    foreach (CreditorMember cMember in creditorMembers)
                    {
                        AddMemberToList(ManProcId, cMember, participantList, false);
                    }

                    return participantList;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении незарегистрированых участников собрания", ex);
                }
            }
        }


        /// <summary>
        /// Список участников собрания
        /// </summary>
        public List<AssemblyParticipant> AssemblyParticipantList
        {
            get
            {
                try
                {
                    // The four totals are reset first because AssemblyClaim only adds to them;
                    // without the reset, each read would count the same claims again. The totals
                    // must be complete before any row is built, because AddMemberToList divides
                    // each member's sums by them.
                    AssemblyParticipantClaimSum = 0;
                    AssemblyPresentParticipantClaimSum = 0;
                    AssemblyParticipantUnsecuredClaimSum = 0;
                    AssemblyPresentParticipantUnsecuredClaimSum = 0;

                    SortedMembers sortedMembers = _dataMeeting.Members;
                    // The totals cover voting creditors whether or not they are registered, plus
                    // voting claim groups when there are any. Registration only decides whether
                    // the present totals grow as well.
                    AssemblyClaim(sortedMembers.Creditors);
                    if (_dataMeeting.ClaimGroup != null && _dataMeeting.ClaimGroup.Any())
                    {
                        AssemblyClaim(_dataMeeting.ClaimGroup);
                    }

                    List<AssemblyParticipant> list = new List<AssemblyParticipant>();
                    // Creditors are listed with their short name where one exists.
                    // Representatives, SRO, Rosreestr and other members use their full name and do
                    // not feed the totals, yet each of their rows still gets percentages computed
                    // from its own ClaimSum.
                    foreach (CreditorMember cMember in sortedMembers.Creditors.Where(h => h.IsRegistred))
                    {
                        AddMemberToList(ManProcId, cMember, list, true);
                    }

                    foreach (CreditorMember cMember in sortedMembers.Representatives.Where(h => h.IsRegistred))
                    {
                        AddMemberToList(ManProcId, cMember, list, false);
                    }

                    if (sortedMembers.SRO != null && sortedMembers.SRO.IsRegistred)
                    {
                        AddMemberToList(ManProcId, sortedMembers.SRO, list, false);
                    }
                    if (sortedMembers.Rosreestr != null && sortedMembers.Rosreestr.IsRegistred)
                    {
                        AddMemberToList(ManProcId, sortedMembers.Rosreestr, list, false);
                    }

                    foreach (var cMember in sortedMembers.AnyMembers.Where(h => h.IsRegistred))
                    {
                        AddMemberToList(ManProcId, cMember, list, false);
                    }

                    // SetNumber gives voters and non-voters two separate 1-based sequences, in the
                    // order the rows were added above.
                    list = SetNumber(list);

                    return list;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания", ex);
                }
            }
        }

        /// <summary>
        ///  Список участников собрания, имеющих совместные требования
        /// </summary>
        public List<AssemblyParticipant> AssemblyCoCoreditorParticipantList
        {
            get
            {
                try
                {
                    SortedMembers sortedMembers = _dataMeeting.Members;
                    // Collects the distinct creditor Ids of all registered claim groups, then
                    // lists the creditors whose Id is in that set, in Members.Creditors order.
                    // Creditors without an Id are skipped. Rows use full names, and their
                    // percentages come from whatever shared totals were last computed.
                    var groupList = AssemblyGroupClaimList;
                    List<Guid> creditorIdList = new List<Guid>();
                    foreach (var group in groupList)
                    {
                        foreach (var id in group.CreditorsIdArray)
                        {
                            if (!creditorIdList.Contains(id))
                                creditorIdList.Add(id);
                        }
                    }
                    List<AssemblyParticipant> list = new List<AssemblyParticipant>();
                    foreach (var cred in sortedMembers.Creditors)
                    {
                        var id = cred.Id;
                        if (id != null && creditorIdList.Contains(id.Value))
                            AddMemberToList(ManProcId, cred, list, false);
                    }
                    list = SetNumber(list);
                    return list;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания", ex);
                }
            }
        }


        /// <summary>
        /// Список участников собрания комитета кредиторов
        /// </summary>
        public List<AssemblyParticipant> CommAssemblyParticipantList
        {
            get
            {
                try
                {
                    // Committee members come from CommCreditorMembers and from the non-voting
                    // committee creditors in Members; either source may be null and is then
                    // treated as empty. Both passes resolve to the three-argument AddMemberToList
                    // overload, which fills no claim sums or percentages, so SetNumber splits the
                    // numbering on CanVote alone.
                    var commCreditorMembers = _dataMeeting.CommCreditorMembers;
                    var commCreditorList = _dataMeeting.Members?.CommCreditorsWithoutVote;

                    List<AssemblyParticipant> list = new List<AssemblyParticipant>();
                    foreach (CommCreditorMember cMember in commCreditorMembers ?? new CommCreditorMember[0])
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToList(ManProcId, cMember, list);
                        }
                    }
                    foreach (CreditorMember cMember in commCreditorList ?? new CreditorMember[0])
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToList(ManProcId, cMember, list);
                        }
                    }

                    list = SetNumber(list);

                    return list;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания", ex);
                }
            }
        }

        /// <summary>
        /// Список участников собрания работников
        /// </summary>
        public List<AssemblyParticipant> WorkerAssemblyParticipantList
        {
            get
            {
                try
                {
                    // Lists registered creditors and then registered other members through the
                    // committee-style overload, so no claim sums, percentages or status
                    // abbreviations are filled. Representatives are not listed.
                    SortedMembers sortedMembers = _dataMeeting.Members;

                    List<AssemblyParticipant> list = new List<AssemblyParticipant>();
                    foreach (var cMember in sortedMembers.Creditors)
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToList(ManProcId, cMember, list);
                        }
                    }
                    foreach (var cMember in sortedMembers.AnyMembers)
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToList(ManProcId, cMember, list);
                        }
                    }

                    list = SetNumber(list);

                    return list;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания работников", ex);
                }
            }
        }

        /// <summary>
        /// Список совместных требований собрания
        /// </summary>
        public List<AssemblyGroupClaim> AssemblyGroupClaimList
        {
            get
            {
                try
                {
                    // Lists only registered claim groups; a null ClaimGroup array gives an empty
                    // list. Percentages use the shared totals as last computed.
                    List<AssemblyGroupClaim> list = new List<AssemblyGroupClaim>();
                    foreach (var cMember in _dataMeeting.ClaimGroup ?? Enumerable.Empty<ClaimGroup>())
                    {
                        if (cMember.IsRegistred)
                        {
                            AddMemberToList(ManProcId, cMember, list);
                        }
                    }

                    return list;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания, имеющих совместные требования", ex);
                }
            }
        }

        /// <summary>
        ///Сумма требований всех участников
        /// </summary>
        public decimal AssemblyParticipantClaimSum { set; get; }

        /// <summary>
        ///Сумма требований зарегистрированных участников
        /// </summary>
        public decimal AssemblyPresentParticipantClaimSum { set; get; }

        /// <summary>
        ///Сумма требований, не обеспеченных залогом, всех участников
        /// </summary>
        public decimal AssemblyParticipantUnsecuredClaimSum { set; get; }

        /// <summary>
        ///Сумма требований, не обеспеченных залогом, зарегистрированных участников
        /// </summary>
        public decimal AssemblyPresentParticipantUnsecuredClaimSum { set; get; }
        /// <summary>
        /// Получить строку ЕФРСБ
        /// </summary>
        /// <returns></returns>
        public EfrsbDemandDS.EfrsbDemandRow GetEfrsbDemandRow()
        {
            // The first call queries the EFRSB demand table for this procedure, this assembly and
            // the notice message type derived from Type. Later calls reuse CacheEfrsbDemandDS
            // until it is assigned null from outside. Returns null when the query finds no row.
            if (CacheEfrsbDemandDS == null)
            {
                CacheEfrsbDemandDS = EfrsbDemandController.SelectRowByManProcIdItemIdAndMessageTypeFromDB(ManProcId, AssemblyID, (short)DataAboutMessageEfrsbController.GetMessageType(Type, false), DB.g_Connection, null, null);
            }
            return CacheEfrsbDemandDS.EfrsbDemand.FirstOrDefault();
        }
        /// <summary>
        /// Получить строку результирующей таблицы ЕФРСБ
        /// </summary>
        public EfrsbDemandDS.EfrsbDemandRow GetResultEfrsbDemandRow()
        {
            // Same caching scheme, but for the result message type (GetMessageType with true) and
            // in its own cache, so the notice lookup and the result lookup never share a dataset.
            if (CacheResultEfrsbDemandDS == null)
            {
                CacheResultEfrsbDemandDS = EfrsbDemandController.SelectRowByManProcIdItemIdAndMessageTypeFromDB(ManProcId, AssemblyID, (short)DataAboutMessageEfrsbController.GetMessageType(Type, true), DB.g_Connection, null, null);
            }
            return CacheResultEfrsbDemandDS.EfrsbDemand.FirstOrDefault();
        }
        /// <summary>
        /// Суммирование требований
        /// </summary>
        /// <param name="voteMembers"></param>
        private void AssemblyClaim(CreditorMember[] voteMembers)
        {
            // Only members that may vote and carry a ClaimSum are summed. A failure on any member
            // aborts the loop with a wrapped exception and leaves the totals partly accumulated.
            foreach (CreditorMember cMember in voteMembers)
            {
                try
                {
                    if (cMember.CanVote && cMember.ClaimSum != null)
                    {
                        AssemblyClaim(cMember.ClaimSum, cMember.IsRegistred);
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", ex);
                }
            }
        }

        /// <summary>
        /// Суммирование требований для групповых требований
        /// </summary>
        /// <param name="claimGroups"></param>
        private void AssemblyClaim(ClaimGroup[] claimGroups)
        {
            // Claim groups follow the same rule as creditors: only groups that may vote and carry
            // a ClaimSum are added.
            foreach (var claimGroup in claimGroups)
            {
                try
                {
                    if (claimGroup.CanVote && claimGroup.ClaimSum != null)
                    {
                        AssemblyClaim(claimGroup.ClaimSum, claimGroup.IsRegistred);
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", ex);
                }
            }
        }

        private void AssemblyClaim(ClaimSum claimSum, bool IsRegistred)
        {
            // Unsecured (NotDeposit) amounts go to both the overall and the unsecured totals;
            // secured (Deposit) amounts go only to the overall ones. The present totals grow only
            // for registered entries. Example: a registered member with NotDeposit 600 and Deposit
            // 400 adds 1000 to AssemblyParticipantClaimSum and AssemblyPresentParticipantClaimSum,
            // and 600 to each of the two unsecured totals.
            if (claimSum.NotDeposit.HasValue)
            {
                var claimCount = claimSum.NotDeposit.Value;
                AssemblyParticipantClaimSum += claimCount;
                AssemblyParticipantUnsecuredClaimSum += claimCount;
                if (IsRegistred)
                {
                    AssemblyPresentParticipantClaimSum += claimCount;
                    AssemblyPresentParticipantUnsecuredClaimSum += claimCount;
                }
            }

            if (claimSum.Deposit.HasValue)
            {
                var claimCount = claimSum.Deposit.Value;
                AssemblyParticipantClaimSum += claimCount;
                if (IsRegistred)
                {
                    AssemblyPresentParticipantClaimSum += claimCount;
                }
            }
        }

        /// <summary>
        /// Returns the voting claims of registered creditors and claim groups, plus, for qualifying
        /// registered entries, the claim_sum of their registry claims still in force at the meeting
        /// date. It also adds onto AssemblyParticipantClaimSum and
        /// AssemblyPresentParticipantClaimSum without resetting them, and it does not touch the
        /// unsecured totals. The next read of AssemblyParticipantList resets all four.
        /// </summary>
        public decimal CalculateAssemblyParticipantSumWithPenalty(Guid manProcId)
        {
            decimal ressult = 0;
            SortedMembers sortedMembers = _dataMeeting.Members;
            var assemblyDate = _dataMeeting.MeetingDate;

            var CreditorClaims = new CreditorRegistryDS();
            // All claims of the procedure are loaded once, with the included and excluded status
            // values passed in, and this one dataset is reused for every creditor and group below.
            CreditorClaimBO.GetList(manProcId, (byte)RegistryStatusType.Включен, (byte)RegistryStatusType.Исключен, CreditorClaims);

            foreach (CreditorMember cMember in sortedMembers.Creditors)
            {
                try
                {
                    if (cMember.CanVote == true && cMember.ClaimSum != null)
                    {
                        if (cMember.ClaimSum.NotDeposit.HasValue)
                        {
                            var claimCount = cMember.ClaimSum.NotDeposit.Value;
                            AssemblyParticipantClaimSum += claimCount;

                            if (cMember.IsRegistred == true)
                            {
                                AssemblyPresentParticipantClaimSum += claimCount;
                                ressult += claimCount;
                            }
                        }

                        if (cMember.ClaimSum.Deposit.HasValue)
                        {
                            var claimCount = cMember.ClaimSum.Deposit.Value;
                            AssemblyParticipantClaimSum += claimCount;

                            if (cMember.IsRegistred == true)
                            {
                                ressult += claimCount;
                            }
                        }

                        // Обработка участия в собрании кредиторов кредитора с совместным требованием - выдача доверенности одному из СК
                        if (cMember.IsRegistred == true
                            && (cMember.ClaimSum.NotDeposit ?? 0) + (cMember.ClaimSum.Deposit ?? 0) != 0
                            && cMember.JointClaimId == null)
                        {
                            // Registry claims are added only for a registered creditor with a
                            // nonzero voting sum and no JointClaimId; creditors that belong to a
                            // joint claim are covered by the claim-group loop. Every registry row
                            // of the contact is compared by registry_id with every loaded claim,
                            // so the work grows with the product of the two row counts.
                            if (cMember.Id.HasValue == true)
                            {
                                CreditorRegistryDS CreditorRegistries = CreditorRegistryBO.GetRegistryByContactId(manProcId, (Guid)cMember.Id, (byte)RegistryStatusType.Включен,
                                    (byte)RegistryStatusType.Исключен);
                                for (var i = 0; i < CreditorRegistries.CreditorRegistry.Count; i++)
                                {
                                    for (var j = 0; j < CreditorClaims.CreditorClaim.Count; j++)
                                    {
                                        // A claim counts when it is included and not excluded, or
                                        // when it is excluded with an exclude date later than the
                                        // meeting date. Example: a claim excluded the day after
                                        // the meeting still counts; one excluded the day before
                                        // does not.
                                        if (CreditorClaims.CreditorClaim[j].include && !CreditorClaims.CreditorClaim[j]._exclude ||
                                            (CreditorClaims.CreditorClaim[j]._exclude && CreditorClaims.CreditorClaim[j].exclude_date > assemblyDate))
                                        {
                                            if (CreditorClaims.CreditorClaim[j].registry_id.Equals(CreditorRegistries.CreditorRegistry[i].registry_id))
                                            {
                                                ressult += CreditorClaims.CreditorClaim[j].claim_sum;
                                            }
                                        }
                                    }
                                }

                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", ex);
                }
            }

            // Claim groups are summed the same way. Their in-force test accepts any claim that is
            // not excluded, or one excluded after the meeting date, without checking include.
            foreach (var claimGroup in _dataMeeting.ClaimGroup ?? Enumerable.Empty<ClaimGroup>())
            {
                try
                {
                    if (claimGroup.CanVote == true)
                    {
                        if (claimGroup.ClaimSum.NotDeposit.HasValue)
                        {
                            var claimCount = claimGroup.ClaimSum.NotDeposit.Value;
                            AssemblyParticipantClaimSum += claimCount;

                            if (claimGroup.IsRegistred == true)
                            {
                                AssemblyPresentParticipantClaimSum += claimCount;
                                ressult += claimCount;
                            }
                        }

                        if (claimGroup.ClaimSum.Deposit.HasValue)
                        {
                            var claimCount = claimGroup.ClaimSum.Deposit.Value;
                            AssemblyParticipantClaimSum += claimCount;
                            if (claimGroup.IsRegistred == true)
                            {
                                ressult += claimCount;
                            }
                        }

                        // Обработка участия в собрании кредиторов кредитора с совместным требованием - выдача доверенности одному из СК
                        if (claimGroup.IsRegistred == true
                            && claimGroup.CoCreditorIds != null
                            && claimGroup.CoCreditorIds.Any())
                        {
                            // Only the first co-creditor Id is used for the registry lookup, so
                            // registry claims of the other co-creditors in the group are not
                            // added.
                            Guid id = claimGroup.CoCreditorIds.First();
                            CreditorRegistryDS CreditorRegistries = CreditorRegistryBO.GetRegistryByContactId(manProcId, id, (byte)RegistryStatusType.Включен,
                                (byte)RegistryStatusType.Исключен);
                            for (var i = 0; i < CreditorRegistries.CreditorRegistry.Count; i++)
                            {
                                for (var j = 0; j < CreditorClaims.CreditorClaim.Count; j++)
                                {
                                    if (CreditorClaims.CreditorClaim[j]._exclude && CreditorClaims.CreditorClaim[j].exclude_date > assemblyDate ||
                                        !CreditorClaims.CreditorClaim[j]._exclude)
                                    {
                                        if (CreditorClaims.CreditorClaim[j].registry_id.Equals(CreditorRegistries.CreditorRegistry[i].registry_id))
                                        {
                                            ressult += CreditorClaims.CreditorClaim[j].claim_sum;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", ex);
                }
            }

            return ressult;
        }

        /// <summary>
        /// Посчитать сумму
        /// </summary>
        /// <param name="manProcId"></param>
        /// <returns>Значение суммы</returns>
        public decimal GetClaimSumAssemblyParticipant(Guid manProcId)
        {
            // Delegates to AssemblyDocService. The result depends on manProcId and the two flags
            // passed, not on the meeting held by this adapter.
            IAssemblyDocService service = new AssemblyDocService();
            return service.GetAssemblyParticipantSum(manProcId, true, true);
        }

        /// <summary>
        /// общее количество кредиторов
        /// </summary>
        /// <param name="ManProcID"></param>
        /// <param name="ManagerID"></param>
        /// <param name="ProcedureID"></param>
        /// <param name="DeptorID"></param>
        /// <returns></returns>
        public string GetAssemblyParticipantListCount(Guid ManProcID, Guid ManagerID, Guid ProcedureID, Guid DeptorID)
        {
            // Delegates to AssemblyDocService and returns its text. None of this adapter's own
            // data is used.
            IAssemblyDocService service = new AssemblyDocService();
            return service.GetAssemblyParticipantListCount(ManProcID, ManagerID, ProcedureID, DeptorID, true);
        }

        /// <summary>
        /// посчитать сумму
        /// </summary>
        /// <param name="listAssemblyParticipants">Список кредиторов</param>
        /// <returns>Значение суммы</returns>
        public decimal GetClaimSumAssemblyParticipantWithVote(List<AssemblyParticipant> listAssemblyParticipants)
        {
            // Starts from zero with scale 2, so the result keeps at least two decimal places:
            // adding 5 and 7.5 gives 12.50, and an empty list gives 0.00. For each participant
            // with a vote, both the secured and the unsecured parts are added.
            var ressult = new decimal(0, 0, 0, false, 2);
            foreach (AssemblyParticipant assemblyParticipant in listAssemblyParticipants)
            {
                if (assemblyParticipant.CanVote)
                {
                    ressult += assemblyParticipant.ClaimPawnSum;
                    ressult += assemblyParticipant.ClaimSum;
                }
            }

            return ressult;
        }

        public decimal GetClaimSumAssemblyParticipantWithoutVote(List<AssemblyParticipant> listAssemblyParticipants)
        {
            // Mirror of the voting sum, for participants without a vote, with the same two-decimal
            // starting value.
            var ressult = new decimal(0, 0, 0, false, 2);
            foreach (AssemblyParticipant assemblyParticipant in listAssemblyParticipants)
            {
                if (!assemblyParticipant.CanVote)
                {
                    ressult += assemblyParticipant.ClaimPawnSum;
                    ressult += assemblyParticipant.ClaimSum;
                }
            }

            return ressult;
        }

        /// <summary>
        /// Добавляем участников в список для показа в таблице участников
        /// </summary>
        /// <param name="idManProc">Id процедуры</param>
        /// <param name="member"></param>
        /// <param name="list"></param>
        /// <param name="useShortName">Использовать краткое наименование</param>
        private void AddMemberToList(Guid idManProc, CreditorMember member, List<AssemblyParticipant> list, bool useShortName = false)
        {
            try
            {
                AssemblyParticipant row = new AssemblyParticipant();
                row.ID = member.Id ?? Guid.Empty;
                // With useShortName, the short name is used only when it is non-empty; otherwise
                // the full name is used. A null representative name, document or registration time
                // becomes an empty string.
                row.Name = useShortName && !string.IsNullOrEmpty(member.ShortName) ? member.ShortName : member.FullName;
                row.Registred = member.IsRegistred;
                row.RepresentativeName = member.RepresentativeName ?? string.Empty;
                row.Document = member.Document ?? string.Empty;
                row.CanVote = member.CanVote;
                row.RegistrationTime = member.RegistrationTime ?? string.Empty;
                row.ClaimSum = 0;
                row.ClaimPawnSum = 0;

                var sum = default(decimal);
                row.VoteNotAllClaims = false;
                // A member without ClaimSum keeps both sums and the total at 0, so all four of its
                // percentages are 0. ClaimSum holds only the unsecured part and ClaimPawnSum only
                // the secured part.
                if (member.ClaimSum != null)
                {
                    if (member.ClaimSum.NotDeposit.HasValue)
                    {
                        row.ClaimSum = member.ClaimSum.NotDeposit.Value;
                    }
                    if (member.ClaimSum.Deposit.HasValue)
                    {
                        row.ClaimPawnSum = member.ClaimSum.Deposit.Value;
                    }
                    row.VoteNotAllClaims = member.ClaimSum.NotAllVote;
                    sum = row.ClaimSum + row.ClaimPawnSum;
                }

                // Percentages are fractions of 1, not multiplied by 100, and a zero total gives 0
                // instead of a division by zero. Example: with totals 2000 overall, 1000 present,
                // 1600 unsecured and 600 present unsecured, a member with 600 unsecured and 400
                // secured gets 0.5, 1, 0.375 and 1.
                row.VotePercent = AssemblyParticipantClaimSum > 0 ? sum / AssemblyParticipantClaimSum : 0;
                row.PresentVotePercent = AssemblyPresentParticipantClaimSum > 0 ? sum / AssemblyPresentParticipantClaimSum : 0;

                row.VoteUnsecuredPercent = AssemblyParticipantUnsecuredClaimSum > 0 ? row.ClaimSum / AssemblyParticipantUnsecuredClaimSum : 0;
                row.PresentVoteUnsecuredPercent = AssemblyPresentParticipantUnsecuredClaimSum > 0 ? row.ClaimSum / AssemblyPresentParticipantUnsecuredClaimSum : 0;

                row.Address = member.Address?.AddressString ?? string.Empty;
                var series = member.Passport?.Serial;
                var number = member.Passport?.Number;
                var issued = member.Passport?.GivenBy;
                // Passport text is filled only when series, number and issuer are all non-empty,
                // joined by commas; otherwise it is an empty string.
                if (!string.IsNullOrEmpty(series) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
                {
                    row.PassportData = string.Format("{0}, {1}, {2}", series, number, issued);
                }
                else
                {
                    row.PassportData = string.Empty;
                }

                // GetMemberRole shortens the status description; a status it does not list yields
                // an empty string.
                row.Status = GetMemberRole(member.Status);
                row.ManProcID = idManProc;
                // JointClaimId is copied only when it is set, so otherwise ClaimGroupIdArray keeps
                // its initial value.
                if (member.JointClaimId != null)
                {
                    row.ClaimGroupIdArray = member.JointClaimId;
                }

                list.Add(row);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при добавлении участников собрания", ex);
            }
        }

        /// <summary>
        /// Добавляем совместные требования в список для показа
        /// </summary>
        /// <param name="idManProc">Id процедуры</param>
        /// <param name="claimGroup"></param>
        /// <param name="list"></param>
        private void AddMemberToList(Guid idManProc, ClaimGroup claimGroup, List<AssemblyGroupClaim> list)
        {
            try
            {
                AssemblyGroupClaim row = new AssemblyGroupClaim();
                // Sums and percentages are computed exactly as in the member overload, from the
                // group's ClaimSum.
                row.ID = claimGroup.Id;
                row.CanVote = claimGroup.CanVote;

                row.ClaimSum = 0;
                row.ClaimPawnSum = 0;
                decimal sum = 0;
                if (claimGroup.ClaimSum != null)
                {
                    if (claimGroup.ClaimSum.NotDeposit.HasValue)
                    {
                        row.ClaimSum = claimGroup.ClaimSum.NotDeposit.Value;
                    }
                    if (claimGroup.ClaimSum.Deposit.HasValue)
                    {
                        row.ClaimPawnSum = claimGroup.ClaimSum.Deposit.Value;
                    }
                    sum = row.ClaimSum + row.ClaimPawnSum;
                }

                row.VotePercent = AssemblyParticipantClaimSum > 0 ? sum / AssemblyParticipantClaimSum : 0;
                row.PresentVotePercent = AssemblyPresentParticipantClaimSum > 0 ? sum / AssemblyPresentParticipantClaimSum : 0;

                row.VoteUnsecuredPercent = AssemblyParticipantUnsecuredClaimSum > 0 ? row.ClaimSum / AssemblyParticipantUnsecuredClaimSum : 0;
                row.PresentVoteUnsecuredPercent = AssemblyPresentParticipantUnsecuredClaimSum > 0 ? row.ClaimSum / AssemblyPresentParticipantUnsecuredClaimSum : 0;

                row.ManProcID = idManProc;
                // CreditorsIdArray carries the co-creditor Ids that
                // AssemblyCoCoreditorParticipantList uses to pick which creditors to list.
                row.CreditorsIdArray = claimGroup.CoCreditorIds;
                row.RepresentativeName = claimGroup.RepresentativeName;
                row.Document = claimGroup.Document;
                list.Add(row);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при добавлении участников собрания с совместными требованиями", ex);
            }
        }

        /// <summary>
        /// Добавляем участников заседания комитета кредиторов в список для показа в таблице участников
        /// </summary>
        /// <param name="idManProc">Id процедуры</param>
        /// <param name="member"></param>
        /// <param name="list"></param>
        private void AddMemberToList(Guid idManProc, CreditorMember member, List<AssemblyParticipant> list)
        {
            try
            {
                // Used for the committee and workers lists. It fills identity, representative,
                // document, vote right and address, but no claim sums, percentages, status or
                // registration time. Unlike the other member overload, a null representative,
                // document or address stays null.
                AssemblyParticipant row = new AssemblyParticipant();
                row.ID = member.Id ?? Guid.Empty;
                row.Name = member.FullName;
                row.Registred = member.IsRegistred;
                row.RepresentativeName = member.RepresentativeName;
                row.Document = member.Document;
                row.CanVote = member.CanVote;

                row.Address = member.Address?.AddressString;
                var series = member.Passport?.Serial;
                var number = member.Passport?.Number;
                var issued = member.Passport?.GivenBy;
                var date = member.Passport?.GivenDate;
                var code = member.Passport?.GivenCode;
                if (!string.IsNullOrEmpty(series) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
                {
                    // The passport line reads series, number, "выдан" and issuer. The division
                    // code and then the issue date are appended when each differs from the empty
                    // string. Example: a series, number and issuer with an empty code and a set
                    // date give "<series> <number> выдан <issuer> от <date>".
                    row.PassportData = string.Format("{0} {1} выдан {2}", series, number, issued);
                    if (code != string.Empty)
                    {
                        row.PassportData = string.Format("{0} код подразделения {1}", row.PassportData, code);
                    }
                    if (date != string.Empty)
                    {
                        row.PassportData = string.Format("{0} от {1}", row.PassportData, date);
                    }
                }
                else
                {
                    row.PassportData = string.Empty;
                }

                row.ManProcID = idManProc;
                list.Add(row);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при добавлении участников заседания комитета кредиторов", ex);
            }
        }
        /// <summary>
        /// Сообшение о собрании
        /// </summary>
        /// <param name="managerProc"></param>
        /// <param name="manager"></param>
        /// <param name="deptor"></param>
        /// <param name="isRepeated"></param>
        /// <returns></returns>
        [Obsolete("Use GetMessageAgenda2(...).", false)]
        public string GetMessageAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, bool isRepeated = false)
        {
            // Builds the in-person meeting notice in this order: the foundation text, the manager
            // title and the debtor name in the dative, the meeting date and address, the
            // initiators, the agenda, the registration window and the document acquaintance
            // window. Each time is printed as a short date, an unpadded hour and two-digit
            // minutes.
            StringBuilder text = new StringBuilder();
            string managerTitle = string.Empty;

            // The manager title depends on the procedure type; any type not listed leaves it
            // empty.
            var proceduteType = GetProcedureType(managerProc.procedure_id);
            switch (proceduteType)
            {
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    managerTitle = "конкурсный управляющий";
                    break;
                case ManagerProcedureType.Observation:
                case ManagerProcedureType.ObservationNew:
                    managerTitle = "временный управляющий";
                    break;
                case ManagerProcedureType.ExternalManagement:
                case ManagerProcedureType.ExternalManagementNew:
                    managerTitle = "внешний управляющий";
                    break;
                case ManagerProcedureType.DebtRestructuring:
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    managerTitle = "финансовый управляющий";
                    break;
                default:
                    break;
            }

            var deptorname = string.Empty;
            // An individual debtor gets a declined full name; an organisation gets its stored name
            // declined through DeclensionUtils.GetTextToPadezh.
            if (DeptorBO.IsPhysical(deptor))
            {
                var deptorDeclension = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(deptor);
                deptorname = DeclensionUtils.GetFullName(deptorDeclension, Padezh.Dative);
            }
            else
            {
                deptorname = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.Dative);
            }

            text.Append(ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));

            text.Append(Environment.NewLine);

            text.Append(Environment.NewLine + "Настоящим " + managerTitle + " уведомляет о проведении собрания кредиторов " +
                deptorname + ". ");

            // Every run of six digits followed by a comma and whitespace is removed from the
            // address. If the result already ends with a period, the initiators text follows it
            // directly; otherwise ". " is placed in front of the initiators text.
            var address = РосреестрInspectionAddress(АдресСобрания.AddressString);

            // Текст с инициаторами собрания
            string meetingPlace = address.EndsWith(".")
                ? GetInitiatorsText(managerProc, manager, deptor)
                : ". " + GetInitiatorsText(managerProc, manager, deptor);

            //Текст о датах
            text.Append("Собрание кредиторов состоится " +
                    AssemblyDate.ToShortDateString() + " г. в " +
                    AssemblyDate.Hour.ToString() + " часов " +
                    AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " +
                    address);

            // В случае повторного собрания разместить текст насчет этого факта.
            if (isRepeated)
            {
                // The repeat sentence is inserted between the address and the initiators text.
                text.Append(@". Собрание кредиторов созывается повторно");
            }

            text.Append(meetingPlace);

            text.Append(Environment.NewLine + "Повестка дня собрания кредиторов:" + Environment.NewLine);

            string managerPhone = "________";

            // The mobile phone takes priority. The landline is used only when the mobile is null
            // and the landline is not; with neither, the underscore placeholder stays. The single
            // & evaluates both null checks, which have no side effects here.
            if (!manager.IscelphoneNull())
            {
                managerPhone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                managerPhone = manager.phone;
            }

            // The acquaintance address is trimmed the same way as the meeting address. All times
            // follow the hour plus padded-minute pattern, so 9:05 prints as "9 часов 05 минут".
            text.Append(GetAgendaText() + Environment.NewLine +
                "Начало регистрации участников собрания кредиторов: " +
                        AssemblyRegBegin.ToShortDateString() + " г. в " +
                        AssemblyRegBegin.Hour.ToString() + " часов " +
                        AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') + " минут по местному времени. " +
                        "Окончание регистрации участников собрания кредиторов: " +
                        AssemblyRegEnd.ToShortDateString() + " г. в " +
                        AssemblyRegEnd.Hour.ToString() + " часов " +
                        AssemblyRegEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени. " +
                "Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом " +
                        "оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании кредиторов, а также " +
                        "надлежащим образом заверенные копии указанных документов. " +
                        "Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку)." +
                Environment.NewLine + Environment.NewLine +
                "С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c " +
                AssemblyDocBegin.ToShortDateString() + " г. и до даты проведения собрания кредиторов включительно, по адресу: " +
                РосреестрInspectionAddress(AcquaintanceAddress.AddressString) + ", с " +
                AssemblyDocBegin.Hour.ToString() + " часов " +
                AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                AssemblyDocEnd.Hour.ToString() + " часов " +
                AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и " +
                "нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: " +
                managerPhone + ". ");

            return text.ToString();
        }


        /// <summary>
        /// Сообщение о собрании в заочной форме
        /// </summary>
        /// <param name="managerProc"></param>
        /// <param name="manager"></param>
        /// <param name="deptor"></param>
        /// <param name="isRepeated"></param>
        /// <returns></returns>
        [Obsolete("Use GetMessageAgendaForAbsent2(...).", false)]
        public string GetMessageAgendaForAbsent(ManagerProcedureDS.ManagerProcedureRow managerProc,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, bool isRepeated = false)
        {
            // Builds the absentee-voting notice: the foundation, a fixed legal reference, an
            // optional repeat sentence, the agenda, where to send ballots, the ballot deadline
            // taken from AssemblyDate, the acquaintance window and where to read the results.
            // Unlike GetMessageAgenda, addresses are printed without removing six-digit runs, and
            // the phone sentence names the financial manager whatever the procedure type.
            StringBuilder text = new StringBuilder();
            text.Append(ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false, true));
            text.Append(Environment.NewLine + @"В соответствии с абз. 3 п. 7 ст. 213.8 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)» настоящим " +
                @"уведомляю Вас о проведении собрания кредиторов в форме заочного голосования. ");
            if (isRepeated)
            {
                text.Append(@"Собрание кредиторов созывается повторно.");
            }
            text.Append(Environment.NewLine + Environment.NewLine + @"Повестка дня собрания кредиторов: " + Environment.NewLine);

            string managerPhone = "________";
            if (!manager.IscelphoneNull())
            {
                managerPhone = manager.celphone;
            }
            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                managerPhone = manager.phone;
            }

            // GetAgendaText ends every item with a line break, so the ballot instructions start on
            // a new line.
            text.Append(GetAgendaText());
            text.Append("Для участия в голосовании необходимо заполнить приложенные к настоящему уведомлению " +
                        @"бюллетени для голосования по правилам, " +
                        @"описанным в заполняемом бюллетене, и направить по адресу: ");
            text.Append(@АдресСобрания.AddressString + @" заполненные бюллетени для голосования с приложением копий " +
                        @"следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, " +
                        @"надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих " +
                        @"полномочия на участие в собрании кредиторов. Дата и время окончания приема бюллетеней: " +
                        AssemblyDate.ToShortDateString() + " г. в " +
                        AssemblyDate.Hour.ToString() + " часов " +
                        AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени." +
                                        Environment.NewLine + @"С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с " +
                                        AssemblyDocBegin.ToShortDateString() + " г. и до даты приёма бюллетеней, " +
                                        @"по адресу " + AcquaintanceAddress.AddressString + @", с " +
                                        AssemblyDocBegin.Hour.ToString() + " часов " +
                                        AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                                        AssemblyDocEnd.Hour.ToString() + " часов " +
                                        AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут " +
                                        @"по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), " +
                                        "предварительно согласовав время с финансовым управляющим по телефону: " + managerPhone + ".");
            // AssemblyDateAsqWithSolutions is evaluated first in this concatenation and reparses
            // absent_params for absentee rows, so the begin and end times read right after it come
            // from the current column.
            text.Append(Environment.NewLine + "С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет " +
                        "ознакомиться с " + AssemblyDateAsqWithSolutions.ToShortDateString() + " по адресу " + АдресОзнакомленияСРезультатами.AddressString + " " +
                        "с " + AssemblyBeginTimeAsqWithSolutions.Hour.ToString() + " часов " +
                        AssemblyBeginTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                        AssemblyEndTimeAsqWithSolutions.Hour.ToString() + " часов " +
                        AssemblyEndTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, " +
                        @"воскресенья и нерабочих праздничных дней), предварительно согласовав время с финансовым управляющим по телефону " + managerPhone + ".");
            return text.ToString();
        }

        /// <summary>
        /// Получить название арбитражного управляющего для вставки его в текст сообщений
        /// Без должности
        /// </summary>
        /// <returns>Наименование арбитражного управляющего</returns>
        [Obsolete("Use ManagerTitleController.GetTitle(...)")]
        private string GetTypeAU(Guid manprocId)
        {
            // Returns the manager kind as an adjective for the procedure type resolved from the
            // given id. Absent-debtor procedures and any type not listed fall back to
            // "конкурсный".
            var manProcType = GetProcedureType(manprocId);
            switch (manProcType)
            {
                case ManagerProcedureType.Observation:
                case ManagerProcedureType.ObservationNew:
                    return "временный";
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.CompetitiveProceedingsNew:
                    return "конкурсный";
                case ManagerProcedureType.ExternalManagement:
                case ManagerProcedureType.ExternalManagementNew:
                    return "внешний";
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    return "конкурсный";
                case ManagerProcedureType.DebtRestructuring:
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    return "финансовый";
                default: break;
            }

            return "конкурсный";
        }


        /// <summary>
        /// Сообщение о собрании в заочной форме юр. лиц.
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <param name="manager"></param>
        /// <param name="debtorRow"></param>
        /// <param name="isRepeated"></param>
        /// <returns></returns>
        [Obsolete("Use GetMessageAgendaForAbsentJuradical2", false)]
        public string GetMessageAgendaForAbsentJuradical(ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow, bool isRepeated = false)
        {
            // Legal-entity variant of the absentee notice: the manager kind comes from GetTypeAU,
            // and the debtor name is printed as stored, without declension. The ballot deadline,
            // acquaintance window and results window follow the same order as
            // GetMessageAgendaForAbsent, including the results date being read before the begin
            // and end times.
            StringBuilder text = new StringBuilder();
            text.Append(ManagerProcedureBO.GetLongFoundation(manProcRow.manproc_id, debtorRow.deptor_id, manager.manager_id, false, true));
            text.Append(Environment.NewLine);
            text.AppendFormat(@"Настоящим {0} управляющий уведомляет о проведении собрания кредиторов ",
               GetTypeAU(manProcRow.procedure_id));
            text.Append(debtorRow.name);
            text.Append(" в форме заочного голосования.");
            if (isRepeated)
            {
                text.Append(" Собрание кредиторов созывается повторно.");
            }
            text.Append(Environment.NewLine);
            text.Append("Повестка дня собрания кредиторов: ");
            text.Append(Environment.NewLine);

            string managerPhone = "________";
            if (!manager.IscelphoneNull())
            {
                managerPhone = manager.celphone;
            }
            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                managerPhone = manager.phone;
            }

            text.Append(GetAgendaText());
            text.Append(Environment.NewLine);
            text.Append("Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению " +
                        "бюллетени для голосования по правилам, " +
                        "описанным в заполняемом бюллетене, и направить по адресу: ");
            text.Append(АдресСобрания.AddressString + @" заполненные бюллетени для голосования с приложением надлежащим образом " +
                        @"заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, " +
                        @"надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих " +
                        @"полномочия на участие в собрании кредиторов. ");
            text.Append(@"Дата и время окончания приема бюллетеней: " +
                        AssemblyDate.ToShortDateString() + " г. в " +
                        AssemblyDate.Hour.ToString() + " часов " +
                        AssemblyDate.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени.");
            text.Append(Environment.NewLine + @"С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с " +
                              AssemblyDocBegin.ToShortDateString() + " г. и до даты окончания приема бюллетеней, " +
                                    @"по адресу " + AcquaintanceAddress.AddressString + @", с " +
                                    AssemblyDocBegin.Hour.ToString() + " часов " +
                                    AssemblyDocBegin.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                                    AssemblyDocEnd.Hour.ToString() + " часов " +
                                    AssemblyDocEnd.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени " +
                                    "(кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время " +
                                    "ознакомления по телефону: " + managerPhone + "." +
                                    Environment.NewLine + "С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет " +
                                    "ознакомиться с " + AssemblyDateAsqWithSolutions.ToShortDateString() +
                                    " по адресу " + АдресОзнакомленияСРезультатами.AddressString + " " +
                                    "с " + AssemblyBeginTimeAsqWithSolutions.Hour.ToString() + " часов " +
                                    AssemblyBeginTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут до " +
                                    AssemblyEndTimeAsqWithSolutions.Hour.ToString() + " часов " +
                                    AssemblyEndTimeAsqWithSolutions.Minute.ToString().ToString().PadLeft(2, '0') + " минут по местному времени " +
                                    "(кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время " +
                                    "ознакомления по телефону " + managerPhone + ".");
            return text.ToString();
        }


        private string РосреестрInspectionAddress(string Address)
        {
            // Null or empty input gives an empty string. Otherwise every run of six digits
            // followed by a comma and whitespace is removed, so "123456, X" becomes "X" and an
            // address without such a run is returned unchanged.
            if (String.IsNullOrEmpty(Address))
            {
                return String.Empty;
            }
            string str = string.Empty;
            Regex rgx = new Regex("\\d{6}\\,\\s");
            return rgx.Replace(Address, str);
        }

        /// <summary>
        /// Повестка дня
        /// </summary>
        /// <returns></returns>
        public string GetAgendaText()
        {
            StringBuilder strBuilder = new StringBuilder();
            var primaryItems = ОсновныеВопросы;
            int i = 0;
            // Lists only the main questions included in the agenda, one per line. The number is
            // номерВсписке, which GetAgendaItemsByType fills with ListNumber or the 1-based
            // position among all main questions. Excluded questions can therefore leave gaps: with
            // positions 1 and 3 included and no ListNumber, the lines start "1." and "3.". The i+1
            // count over included items applies only when that number is empty.
            for (int j = 0; j < primaryItems.Count(); j++)
            {
                if (primaryItems[j].включенВповестку)
                {
                    var voprosBezGolosovaniya = string.Empty;
                    // The not-put-to-vote note is added only when the flag is set and
                    // вопросБезГолосованияУстановлен equals "свойстваВопроса"; otherwise the line
                    // just ends with a period.
                    if (primaryItems[j].вопросБезГолосования && primaryItems[j].вопросБезГолосованияУстановлен == "свойстваВопроса")
                    {
                        voprosBezGolosovaniya = " (вопрос не ставится на голосование).";
                    }
                    else
                    {
                        voprosBezGolosovaniya = ".";
                    }

                    var listNumber = (primaryItems[j].номерВсписке != "" && primaryItems[j].номерВсписке != null)
                        ? primaryItems[j].номерВсписке : (i + 1).ToString();
                    strBuilder.AppendLine(listNumber + ". " +
                                                primaryItems[j].названиеВопроса + voprosBezGolosovaniya);
                    i++;
                }
            }
            return strBuilder.ToString();
        }

        /// <summary>
        /// Текст инициаторов для процессуальных документов
        /// </summary>
        /// <returns></returns>
        [Obsolete("Use GetInitiatorsText2", false)]
        public string GetInitiatorsText(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow)
        {
            // Passes the row's procedure_id column, not manproc_id, on to the Guid overload.
            return GetInitiatorsText(managerProc.procedure_id, manager, debtorRow);
        }

        /// <summary>
        /// Текст инициаторов для процессуальных документов
        /// </summary>
        /// <returns></returns>
        public string GetInitiatorsText2(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow)
        {
            return GetInitiatorsText2(managerProc.procedure_id, manager, debtorRow);
        }

        /// <summary>
        /// Текст инициаторов для процессуальных документов
        /// </summary>
        /// <returns></returns>
        [Obsolete("Use GetInitiatorsText2")]
        public string GetInitiatorsText(Guid procedureId, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow)
        {
            // Returns an empty string unless initiator JSON exists, procedureId is non-empty, both
            // the manager and debtor rows are given, and at least one initiator is not the
            // manager. A list made only of the manager therefore produces no text.
            if (!String.IsNullOrEmpty(this.InitiatorsJson) &&
                procedureId != Guid.Empty && manager != null && debtorRow != null)
            {
                var initiatorList = JsonConvert.DeserializeObject<MeetingInitiator[]>(this.InitiatorsJson);

                if (initiatorList.Any(row => row.InitiatorType != InitiatorType.Manager))
                {
                    string retval = "Инициатор собрания ";
                    // The singular or plural lead-in depends on the total number of initiators,
                    // the manager included. Example: the manager plus the committee gives
                    // "Инициаторы собрания <manager text>, комитет кредиторов.".
                    if (initiatorList.Length > 1)
                    {
                        retval = "Инициаторы собрания ";
                    }

                    retval += String.Join(", ", initiatorList.Select(row =>
                    {
                        switch (row.InitiatorType)
                        {
                            case InitiatorType.Manager:
                                string msg = string.Empty;
                                var managerProcType = GetProcedureType(procedureId);
                                switch (managerProcType)
                                {
                                    case ManagerProcedureType.CompetitiveProceedings:
                                    case ManagerProcedureType.CompetitiveProceedingsNew:
                                    case ManagerProcedureType.AbsentDebtorNew:
                                    case ManagerProcedureType.AbsentDebtor:
                                        msg = "конкурсный управляющий";
                                        break;
                                    case ManagerProcedureType.Observation:
                                    case ManagerProcedureType.ObservationNew:
                                        msg = "временный управляющий";
                                        break;
                                    case ManagerProcedureType.ExternalManagement:
                                    case ManagerProcedureType.ExternalManagementNew:
                                        msg = "внешний управляющий";
                                        break;
                                    case ManagerProcedureType.DebtRestructuring:
                                    case ManagerProcedureType.PropertyRealization:
                                    case ManagerProcedureType.DeceasedDebtor:
                                        msg = "финансовый управляющий";
                                        break;
                                    default:
                                        break;
                                }

                                var debt = string.Empty;
                                if (DeptorBO.IsPhysical(debtorRow))
                                {
                                    var debtorDeclension = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(debtorRow);
                                    debt = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Dative);
                                }
                                else
                                {
                                    debt = (debtorRow.IsnameNull() || String.IsNullOrEmpty(debtorRow.name) ?
                                             debtorRow.fullname : debtorRow.name);
                                }

                                // The manager entry consists of the title, the debtor name (dative
                                // for individuals; for organisations the short name, or the full
                                // name when the short name is null or empty), then the manager's
                                // last, first and middle names, with empty parts skipped.
                                return String.Join(" ", (new string[] { msg, debt, manager.lastname, manager.firstname,
                                    manager.middlename }).Where(part => !String.IsNullOrEmpty(part)));

                            case InitiatorType.CommCreditors:
                                return "комитет кредиторов";
                            case InitiatorType.CreditorPerson:
                                List<string> nameParts = new List<string>();
                                if (!String.IsNullOrEmpty(row.LastName))
                                    nameParts.Add(row.LastName);
                                if (!String.IsNullOrEmpty(row.FirstName))
                                    nameParts.Add(row.FirstName);
                                if (!String.IsNullOrEmpty(row.MiddleName))
                                    nameParts.Add(row.MiddleName);
                                // A person is named by last, first and middle name joined by
                                // spaces, with empty parts dropped. A company is named by its
                                // short name, or its full name when the short name is empty.
                                return String.Join(" ", nameParts);
                            case InitiatorType.CreditorCompany:
                                return String.IsNullOrEmpty(row.ShortName) ? row.FullName : row.ShortName;
                            default:
                                // An initiator type outside the four handled here throws
                                // ArgumentException, which aborts the whole text.
                                throw new ArgumentException("Неизвестный тип инициатора собрания");
                        }
                    }));
                    retval += ".";

                    return retval;
                }
            }

            return "";
        }
        /// <summary>
        /// Текст инициаторов для процессуальных документов
        /// </summary>
        /// <returns></returns>
        public string GetInitiatorsText2(Guid procedureId, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow)
        {
            // Same conditions, lead-in and per-type text as GetInitiatorsText; only the manager
            // title is obtained differently.
            if (!String.IsNullOrEmpty(this.InitiatorsJson) &&
                procedureId != Guid.Empty && manager != null && debtorRow != null)
            {
                var initiatorList = JsonConvert.DeserializeObject<MeetingInitiator[]>(this.InitiatorsJson);

                if (initiatorList.Any(row => row.InitiatorType != InitiatorType.Manager))
                {
                    string retval = "Инициатор собрания ";
                    if (initiatorList.Length > 1)
                    {
                        retval = "Инициаторы собрания ";
                    }

                    retval += String.Join(", ", initiatorList.Select(row =>
                    {
                        switch (row.InitiatorType)
                        {
                            case InitiatorType.Manager:
                                // The title comes from ManagerTitleController for the first
                                // procedure row found by procedureId. The query runs once per
                                // manager initiator, and an empty result makes the index 0 access
                                // throw.
                                var managerProcRow = ManagerProcedureBO.GetByProcedureId(procedureId).ManagerProcedure[0];
                                string msg = ManagerTitleController.GetTitle(managerProcRow, Padezh.Nominative, false, false, true);

                                var debt = string.Empty;
                                if (DeptorBO.IsPhysical(debtorRow))
                                {
                                    var debtorDeclension = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(debtorRow);
                                    debt = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Dative);
                                }
                                else
                                {
                                    debt = (debtorRow.IsnameNull() || String.IsNullOrEmpty(debtorRow.name) ?
                                             debtorRow.fullname : debtorRow.name);
                                }
                                return String.Join(" ", (new string[] { msg, debt, manager.lastname, manager.firstname,
                                    manager.middlename }).Where(part => !String.IsNullOrEmpty(part)));

                            case InitiatorType.CommCreditors:
                                return "комитет кредиторов";

                            case InitiatorType.CreditorPerson:
                                List<string> reti = new List<string>();
                                if (!String.IsNullOrEmpty(row.LastName))
                                    reti.Add(row.LastName);
                                if (!String.IsNullOrEmpty(row.FirstName))
                                    reti.Add(row.FirstName);
                                if (!String.IsNullOrEmpty(row.MiddleName))
                                    reti.Add(row.MiddleName);
                                return String.Join(" ", reti);

                            case InitiatorType.CreditorCompany:
                                return String.IsNullOrEmpty(row.ShortName) ? row.FullName : row.ShortName;

                            default:
                                throw new ArgumentException("Неизвестный тип инициатора собрания");
                        }
                    }));
                    retval += ".";

                    return retval;
                }
            }

            return String.Empty;
        }

        /// <summary>
        /// Упрощенный текст повестки дня
        /// </summary>
        /// <returns></returns>
        public string GetAgendaSimpleForNotificationInPDF()
        {
            // Produces an HTML fragment for the PDF notice: included main questions separated by
            // "<br/>". The counter i advances for every question, included or not, so the fallback
            // number is the position among all main questions. With no Meeting loaded,
            // ОсновныеВопросы is null and four empty <li> elements are emitted instead.
            StringBuilder strBuilder = new StringBuilder();
            var primaryItems = ОсновныеВопросы;
            if (primaryItems != null)
            {
                int i = 0;
                foreach (var a in primaryItems)
                {
                    i++;
                    if (a.включенВповестку)
                    {
                        if ((a.номерВсписке != "" && a.номерВсписке != null))
                        {
                            strBuilder.Append(a.номерВсписке + ". " +
                           a.названиеВопроса);
                        }
                        else
                        {
                            strBuilder.Append(i.ToString() + ". " +
                            a.названиеВопроса);
                        }

                        if (a.вопросБезГолосования && a.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        {
                            strBuilder.Append(" (вопрос не ставится на голосование)");
                        }

                        strBuilder.Append(".<br/>");
                    }
                }
            }
            else
            {
                strBuilder.Append("<li></li>");
                strBuilder.Append("<li></li>");
                strBuilder.Append("<li></li>");
                strBuilder.Append("<li></li>");
            }
            return strBuilder.ToString();
        }

        /// <summary>
        /// Сообшение о результатах собрания креиторов
        /// </summary>
        /// <param name="managerProc"></param>
        /// <param name="manager"></param>
        /// <param name="deptor"></param>
        /// <returns></returns>
        [Obsolete("Use GetMessageCredClaimResult2", false)]
        public string GetMessageCredClaimResult(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            // Builds the result message: the case foundation, the debtor identity block, the
            // manager appointment block with SRO data, then either the decisions taken or a notice
            // that there was no quorum. Missing columns are replaced by underscore placeholders.
            StringBuilder text = new StringBuilder();
            GetFoundation(managerProc, text);

            string name = deptor.IsnameNull() ? "____________" : deptor.name;
            string ogrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string inn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string address = "____________";
            // The address is built only when at least one of address, postal index, region and
            // city is non-null; the single & operators evaluate all four null checks.
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
            {
                address = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.OnlyPost);
            }

            string fioManager = "____________";
            // The manager's name is built only when at least one of the three name parts is
            // non-null.
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
            {
                fioManager = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            }

            string innUpr = manager.IsinnNull() ? "____________" : manager.inn;
            string snils = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string adressUpr = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string sroName;
            // The SRO name prefers shortsro and falls back to memberof, and is declined to the
            // dative either way.
            if (manager.IsshortsroNull())
            {
                sroName = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, Padezh.Dative);
            }
            else
            {
                sroName = ManagerBO.GetSroNameToPadezh(manager.shortsro, Padezh.Dative);
            }

            string ogrnsro = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string innSro = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string sroAdress = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            // sroDate holds the assembly_date column as a short date, or a placeholder when the
            // column is null. It is printed later as the date the meeting was held or scheduled.
            string sroDate = _assemblyRow.Isassembly_dateNull() ? "____________" : _assemblyRow.assembly_date.ToShortDateString();

            string firstLine = string.Empty;
            string typeAU = string.Empty;
            string managerTitle = string.Empty;
            string relationText = " ";

            StringBuilder au = new StringBuilder();
            // GetManagerFoundation writes the appointment foundation into au, or nothing when it
            // matches the procedure foundation. The title appended later starts in lowercase when
            // au already has text and is capitalised when au is empty.
            GetManagerFoundation(managerProc, au);

            string aboutManagerAssignment;
            String nameDat = string.Empty;
            var debtorDeclension = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(deptor);
            var nameImen = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Nominative);
            var nameDatel = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Dative);
            var manProcType = GetProcedureType(managerProc.procedure_id);

            // For individual-debtor procedures, name is replaced by the declined full name:
            // nominative for property realization and deceased debtor, dative for debt
            // restructuring. An empty result becomes a placeholder.
            if (manProcType == ManagerProcedureType.DebtRestructuring ||
                manProcType == ManagerProcedureType.PropertyRealization ||
                manProcType == ManagerProcedureType.DeceasedDebtor)
            {
                if (manProcType == ManagerProcedureType.PropertyRealization ||
                    manProcType == ManagerProcedureType.DeceasedDebtor)
                {
                    name = nameImen;
                }
                if (manProcType.Equals(ManagerProcedureType.DebtRestructuring))
                {
                    name = nameDatel;
                }

                if (name == string.Empty)
                {
                    name = "____________";
                }

                string additionalInfoRI;

                // When all four registration address parts are empty strings, region2 is printed
                // as the actual residence. In either branch, a deregistered debtor gets the
                // deregistration-by-death text instead of the address.
                if (deptor.post_index == string.Empty &&
                    deptor.region1 == string.Empty && deptor.city == string.Empty && deptor.a_address == string.Empty)
                {
                    additionalInfoRI = ", фактическое место жительства: " + (!deptor.deregistred ? deptor.region2 : "снят с регистрации в связи со смертью");
                }
                else
                {
                    additionalInfoRI = ", адрес регистрации по месту жительства: " + (!deptor.deregistred
                        ? StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.OnlyPost)
                        : "снят с регистрации в связи со смертью");
                }

                // Previous names are added, with a leading comma, only when the list column is set
                // and the resulting formulation is non-empty.
                var prevFIO = String.Empty;
                if (!deptor.Isprevious_fio_listNull())
                {
                    prevFIO = PreviousFIOFormulation.GetFullFormulation(deptor, true);
                    if (!String.IsNullOrEmpty(prevFIO))
                    {
                        prevFIO = ", " + prevFIO;
                    }
                }

                // The identity block lists birth date, birth place, death date (for a deceased
                // debtor only), SNILS, INN, the address text and previous names. CheckDBNull
                // substitutes a placeholder for each null column.
                nameDat = name + " (дата рождения: " +
                    ManagerProcedureBO.CheckDBNull(deptor, "date_birth", "____________") + " г., " +
                    "место рождения: " + ManagerProcedureBO.CheckDBNull(deptor, "place_birth", "____________") +
                    (manProcType == ManagerProcedureType.DeceasedDebtor ? ", дата смерти: " +
                    ManagerProcedureBO.CheckDBNull(deptor, "date_death", "____________") : "") + ", " +
                    "СНИЛС " + ManagerProcedureBO.CheckDBNull(deptor, "snils", "________________") + ", " +
                    "ИНН " + ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________") + additionalInfoRI + prevFIO + ") ";
            }
            else
            {
                // An organisation gets its OGRN, INN and address, each of which may be a
                // placeholder.
                nameDat = name + " (ОГРН " + ogrn + ", " +
                    "ИНН " + inn + ", " +
                    "адрес: " + address + ") ";
            }

            // Each procedure type sets the opening clause, the appointed title (ending in "а" when
            // manager.sex is false), the dative title and the nominative title. relationText
            // becomes " в отношении " only for external management, observation and debt
            // restructuring; for the others it stays a single space.
            if (manProcType.Equals(ManagerProcedureType.ExternalManagement) ||
                manProcType.Equals(ManagerProcedureType.ExternalManagementNew))
            {
                firstLine = "введена процедура внешнего управления. ";
                au.AppendFormat("{0}нешним управляющим утвержден{1} ", au.Length > 0 ? "в" : "В", manager.sex ? string.Empty : "а");
                typeAU = "внешнему управляющему";
                managerTitle = "внешний управляющий";
                relationText = " в отношении ";
            }
            else if (manProcType.Equals(ManagerProcedureType.Observation) ||
                     manProcType.Equals(ManagerProcedureType.ObservationNew))
            {
                firstLine = "введена процедура наблюдения. ";
                au.AppendFormat("{0}ременным управляющим утвержден{1} ", au.Length > 0 ? "в" : "В", manager.sex ? string.Empty : "а");
                typeAU = "временному управляющему";
                managerTitle = "временный управляющий";
                relationText = " в отношении ";
            }
            else if (manProcType.Equals(ManagerProcedureType.DebtRestructuring))
            {
                firstLine = "введена процедура реструктуризации долгов. ";
                au.AppendFormat("{0}инансовым управляющим утвержден{1} ", au.Length > 0 ? "ф" : "Ф", manager.sex ? string.Empty : "а");
                typeAU = "финансовому управляющему";
                managerTitle = "финансовый управляющий";
                relationText = " в отношении ";
            }
            else if (manProcType.Equals(ManagerProcedureType.PropertyRealization))
            {
                // For property realization, the debtor's sex picks the feminine or the masculine
                // form of the insolvency phrase.
                firstLine = (!deptor.sex ? "признана несостоятельной" : "признан несостоятельным") + " (банкротом)" + " и введена процедура реализации имущества гражданина. ";
                au.AppendFormat("{0}инансовым управляющим утвержден{1} ", au.Length > 0 ? "ф" : "Ф", manager.sex ? string.Empty : "а");
                typeAU = "финансовому управляющему";
                managerTitle = "финансовый управляющий";
            }
            else if (manProcType == ManagerProcedureType.DeceasedDebtor)
            {
                firstLine = ManagerProcedureBO.GetDeceasedFoundation(managerProc, deptor) + ". ";
                au.Append(string.Format("{0}инансовым управляющим утвержден{1} ", (au.Length > 0 ? "ф" : "Ф"), (manager.sex ? string.Empty : "а")));
                typeAU = "финансовому управляющему";
                managerTitle = "финансовый управляющий";
            }
            else if (manProcType.Equals(ManagerProcedureType.AbsentDebtorNew))
            {
                firstLine = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                au.AppendFormat("{0}онкурсным управляющим утвержден{1} ", au.Length > 0 ? "к" : "К", manager.sex ? string.Empty : "а");
                typeAU = "конкурсному управляющему";
                managerTitle = "конкурсный управляющий";
            }
            else
            {
                // Any type not matched above, plain competitive proceedings included, uses the
                // competitive-proceedings wording.
                firstLine = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                au.AppendFormat("{0}онкурсным управляющим утвержден{1} ", au.Length > 0 ? "к" : "К", manager.sex ? string.Empty : "а");
                typeAU = "конкурсному управляющему";
                managerTitle = "конкурсный управляющий";
            }

            // Joins the relation text, debtor block, opening clause, appointment foundation and
            // title, manager name, INN, SNILS, correspondence address and SRO details, followed by
            // a blank line.
            aboutManagerAssignment = relationText + nameDat + firstLine + au + fioManager + " " +
                                "(ИНН " + innUpr + ", СНИЛС " + snils + ", " +
                                "адрес для направления корреспонденции " + typeAU + ": " + adressUpr + ") - " +
                                "член " + sroName + " (ОГРН " + ogrnsro + ", " +
                                "ИНН " + innSro + ", адрес: " + sroAdress + "). " + Environment.NewLine + Environment.NewLine;

            text.Append(aboutManagerAssignment + "Настоящим " + managerTitle + " сообщает, что ");

            // Done selects the grammatical form: "собранием" before the list of decisions,
            // "собрание" before the no-quorum sentence.
            if (Done)
            {
                text.Append("собранием кредиторов ");
            }
            else
            {
                text.Append("собрание кредиторов ");
            }
            // For these procedure short names, the debtor name is replaced by its dative
            // declension before it is printed.
            if (managerProc.p_shortname == "РИ" || managerProc.p_shortname == "РД" || managerProc.p_shortname == "УД")
            {
                name = nameDatel;
            }
            text.Append(name + ", ");
            if (Done)
            {
                text.Append(@"проведенным " + sroDate + " г.");
                if (IsAbsentee)
                {
                    text.Append(" в форме заочного голосования, приняты следующие решения: ");
                }
                else
                {
                    text.Append(", приняты следующие решения: ");
                }
                text.Append(Environment.NewLine);

                // Decisions are listed with isEFRSB set, so every question flagged as without vote
                // is reported as not voted on, whatever set the flag.
                text.Append(GetNumeratedAgendaText(true));
            }
            else
            {
                // A meeting that is not done is reported as failed for lack of quorum; no other
                // outcome is written in this branch.
                text.Append(@"назначенное на " + sroDate + " г. ");
                if (IsAbsentee)
                {
                    text.Append(@"в форме заочного голосования, ");
                }
                else
                {
                    text.Append(@", ");
                }
                text.Append(@"признано несостоявшимся из-за отсутствия кворума.");
            }

            return text.ToString();
        }

        /// <summary>
        /// Нумерованная повестка дня для уведомления о результатах
        /// </summary>
        /// <returns></returns>
        public string GetNumeratedAgendaText(bool isEFRSB = false)
        {
            // Lists decisions in the order main questions, suggestions, additional questions, with
            // one running counter used only when a question has no list number. Reading Заявки and
            // ДополнительныеВопросы renumbers those groups to 1..n inside the Meeting, so their
            // printed numbers restart at 1 rather than continuing from the main questions.
            StringBuilder text = new StringBuilder();
            var primaryItems = ОсновныеВопросы;
            var solutionsItems = Заявки;
            var additionalItems = ДополнительныеВопросы;
            int numberingOfAgenda = 1;

            foreach (var primaryItem in primaryItems)
            {
                var voprosBezGolosovaniya = primaryItem.номерВсписке != "" && primaryItem.номерВсписке != null
                        ? primaryItem.номерВсписке
                        : numberingOfAgenda.ToString();

                if (primaryItem.включенВповестку)
                {
                    // A question is reported as not voted on when its without-vote flag was set
                    // through the question properties, or, for EFRSB output, whenever the flag is
                    // set. Otherwise the accepted decision is printed, followed by a period for
                    // main questions.
                    if ((primaryItem.вопросБезГолосования && primaryItem.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        || (isEFRSB && primaryItem.вопросБезГолосования))
                    {
                        text.AppendLine(string.Format("{0}. {1}", voprosBezGolosovaniya,
                                           "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        text.AppendLine(string.Format("{0}. {1}.", voprosBezGolosovaniya,
                                               primaryItem.принятоеРешение));
                    }

                    numberingOfAgenda++;
                }
            }

            // Every suggestion is listed, with no agenda-inclusion check and no without-vote
            // handling, and its line has no trailing period.
            foreach (var solutionsItem in solutionsItems)
            {
                var voprosBezGolosovaniya = solutionsItem.номерВсписке != "" && solutionsItem.номерВсписке != null
                       ? solutionsItem.номерВсписке
                       : numberingOfAgenda.ToString();
                text.AppendLine(string.Format("{0}. {1}", voprosBezGolosovaniya,
                                               solutionsItem.принятоеРешение));
                numberingOfAgenda++;
            }


            // Only included additional questions are printed, and the counter advances only for
            // printed items.
            foreach (var additionalItem in additionalItems)
            {
                if (additionalItem.включенВповестку)
                {
                    var voprosBezGolosovaniya = additionalItem.номерВсписке != "" && additionalItem.номерВсписке != null
                        ? additionalItem.номерВсписке
                        : numberingOfAgenda.ToString();

                    if ((additionalItem.вопросБезГолосования && additionalItem.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        || (isEFRSB && additionalItem.вопросБезГолосования))
                    {
                        text.AppendLine(string.Format("{0}. {1}", voprosBezGolosovaniya,
                                           "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        text.AppendLine(string.Format("{0}. {1}", voprosBezGolosovaniya,
                                               additionalItem.принятоеРешение));
                    }

                    numberingOfAgenda++;
                }
            }
            return text.ToString();
        }

        public void GetFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            // Appends nothing when the procedure's contact is not found. Otherwise it writes the
            // begin-foundation document text (using the contact's last name or a placeholder), the
            // start date, the resolution date when one is set, and the case number.
            var row = managerProc;
            var authorsInfo = ContactBO.GetById(row.contact_id);
            if (authorsInfo.Contact.Count > 0)
            {
                var author = authorsInfo.Contact[0];
                string bdfond = ManagerProcedureExtension.GetFoundationTextForEFRSB((OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)(int)managerProc.beginFoundation, ManagerProcedureBO.CheckDBNull(author, "lastname", "____________"), managerProc.begin_foundation_court, true);
                foundation.Append(bdfond);
                foundation.AppendFormat(" от {0} г. ", row.procedure_start.ToShortDateString());
                if (!row.Isproc_start_resoluteNull())
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.proc_start_resolute.ToShortDateString());
                foundation.Append("по делу ");
                // The number sign is added only when the case number does not already contain it,
                // so it is not doubled.
                if (row.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                foundation.Append(row.verdict_def_id);
            }
        }

        public void GetManagerFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            var row = managerProc;

            // Returns without writing when the appointment and begin foundations match, leaving
            // the builder as it was passed in; in GetMessageCredClaimResult that builder is empty.
            if (ManagerProcedureExtension.IsAppointFondationMatchWithBeginFoundation(managerProc))
            {
                return;
            }

            var authorsInfo = ContactBO.GetById(row.contact_id);
            if (authorsInfo.Contact.Count > 0)
            {
                var author = authorsInfo.Contact[0];
                string bdfond = ManagerProcedureExtension.GetFoundationTextForEFRSB((OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)(int)managerProc.appointFoundation, ManagerProcedureBO.CheckDBNull(author, "lastname", "____________"), managerProc.appoint_foundation_court, false);

                foundation.Append(bdfond);
                foundation.AppendFormat(" от {0} г. ", row.assigned_manager_date.ToShortDateString());
                if (!row.Isassigned_manager_resoluteNull())
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.assigned_manager_resolute.ToShortDateString());
                foundation.Append("по делу ");
                if (row.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                // The trailing space separates the case number from the appointment title that
                // GetMessageCredClaimResult appends next.
                foundation.Append(row.verdict_def_id).Append(" ");
            }
        }

        /// <summary>
        /// Вспомогательный метод для AddRepresentative и Участники
        /// </summary>
        /// <param name="idManProc"></param>
        /// <param name="member"></param>
        /// <param name="ds"></param>
        private static void AddMemberToDataSet(Guid idManProc, CreditorMember member, AssemblyRepresentativeDS ds)
        {
            try
            {
                // Fills a new representative row from the member. A missing Id is stored as
                // Guid.Empty, party_name is set only when a representative name exists, and the
                // status description is converted to its StatusRepr code.
                var row = AssemblyRepresentativeBO.NewAssemblyRepresentativeRow(ds);

                if (member.Passport != null && !string.IsNullOrEmpty(member.Passport.Serial) && !string.IsNullOrEmpty(member.Passport.Number) && !string.IsNullOrEmpty(member.Passport.GivenBy))
                {
                    row.passport = string.Format("{0}, {1}, {2}", member.Passport.Serial, member.Passport.Number, member.Passport.GivenBy);
                }
                else
                {
                    row.passport = string.Empty;
                }
                row.repr_id = member.Id.HasValue ? member.Id.Value : Guid.Empty;
                row.manproc_id = idManProc;
                row.name = member.FullName;
                if (member.RepresentativeName != null)
                    row.party_name = member.RepresentativeName;
                row.document = member.Document;
                row.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(StatusRepr), member.Status);
                row.address = member.Address.AddressString;
                row._canvote = member.CanVote;

                DataRow dFind;
                // Rows.Find searches the table's primary key. When no row matches, Find returns
                // null and IndexOf(null) returns -1, so the new row is added. A later member with
                // the same Id, including any further member without an Id, is dropped, and the
                // first one is kept.
                dFind = ds.AssemblyRepresentative.Rows.Find(row.repr_id);
                if (ds.AssemblyRepresentative.Rows.IndexOf(dFind) == -1)
                {
                    ds.AssemblyRepresentative.AddAssemblyRepresentativeRow(row);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавлении представителя", ex);
            }
        }

        /// <summary>
        /// Добавление представителя
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="reprData"></param>
        public static void AddRepresentative(Guid manProcID, CreditorMember reprData)
        {
            // Persists one member as a new representative row through
            // AssemblyRepresentativeBO.Create, independent of any adapter instance.
            AssemblyRepresentativeDS ds = new AssemblyRepresentativeDS();

            AddMemberToDataSet(manProcID, reprData, ds);
            AssemblyRepresentativeBO.Create(ds);
        }
        /// <summary>
        /// Редактирование представителя
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="reprData"></param>
        public static void EditRepresentative(Guid manProcID, IDictionary<string, object> reprData)
        {
            // reprData is a dictionary keyed by Russian field names, with nested dictionaries for
            // the address and passport. Every key read here must be present and hold the type it
            // is cast to, or the lookup or the cast throws. Only the first row loaded for the
            // given id is edited.
            IDictionary<string, object> reprAddress = (IDictionary<string, object>)reprData["адрес"];
            AssemblyRepresentativeDS ds = AssemblyRepresentativeBO.GetByID(new Guid((string)reprData["id"]));
            var row = ds.AssemblyRepresentative[0];

            #region Добавление к представителю паспортных данных
            IDictionary<string, object> reprObDoc = (IDictionary<string, object>)reprData["паспортныеДанные"];
            string series, number, issued;
            series = (string)reprObDoc["серия"];
            number = (string)reprObDoc["номер"];
            issued = (string)reprObDoc["выдан"];
            if (!string.IsNullOrEmpty(series) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
            {
                row.passport = string.Format("{0}, {1}, {2}", series, number, issued);
            }
            else
            {
                row.passport = string.Empty;
            }
            #endregion

            // Only procedure, name, document, status, address and passport are updated; the
            // representative name and the vote flag keep their stored values.
            row.manproc_id = manProcID;
            row.name = (string)reprData["наименованиеУчастника"];
            row.document = (string)reprData["реквизитыДокумента"];
            row.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(StatusRepr), (string)reprData["статус"]);
            row.address = (string)reprAddress["полныйАдрес"];
            AssemblyRepresentativeBO.Update(ds);
        }
        /// <summary>
        /// Получение вопросов повестки дня по типу
        /// </summary>
        /// <returns></returns>
        public AssemblyBO.AgendaItem[] GetAgendaItems()
        {
            // Flattens main questions, suggestions and additional questions, in that order, into
            // AssemblyBO.AgendaItem values. It returns null rather than an empty array when there
            // are none, and КоличествоЗарегистрированныхУчастниковСПравомГолоса tests for that
            // null.
            var primaryItems = ОсновныеВопросы;
            var solutionsItems = Заявки;
            var additionalItems = ДополнительныеВопросы;

            List<AssemblyBO.AgendaItem> agendaItems = new List<AssemblyBO.AgendaItem>();

            if (primaryItems != null && primaryItems.Count > 0)
            {
                foreach (var pi in primaryItems)
                {
                    AssemblyBO.AgendaItem item = new AssemblyBO.AgendaItem();

                    item.BulletinType = pi.типБюллетеня;
                    item.Title = pi.названиеВопроса;
                    item.InAgenda = pi.включенВповестку;
                    item.IsWithSecuredCreditorVotes = pi.учетГолосовЗалогКредиторов;
                    item.Number = pi.номерВсписке;

                    agendaItems.Add(item);
                }
            }

            if (solutionsItems != null && solutionsItems.Count > 0)
            {
                foreach (var si in solutionsItems)
                {
                    AssemblyBO.AgendaItem item = new AssemblyBO.AgendaItem();

                    // Every suggestion gets ballot type Bulletin8 and counts as included,
                    // regardless of its own settings.
                    item.BulletinType = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin8;
                    item.Title = si.названиеВопроса;
                    item.InAgenda = true;
                    item.IsWithSecuredCreditorVotes = si.учетГолосовЗалогКредиторов;
                    item.Number = si.номерВсписке;

                    agendaItems.Add(item);
                }
            }
            if (additionalItems != null && additionalItems.Count > 0)
            {
                // Included additional questions are renumbered 1, 2, ... in order, while excluded
                // ones keep their stored list number. Example: included, excluded, included gives
                // "1", the stored number, "2".
                int i = 1;
                foreach (var pi in additionalItems)
                {
                    AssemblyBO.AgendaItem item = new AssemblyBO.AgendaItem();

                    item.BulletinType = pi.типБюллетеня;
                    item.Title = pi.названиеВопроса;
                    item.InAgenda = pi.включенВповестку;
                    item.IsWithSecuredCreditorVotes = pi.учетГолосовЗалогКредиторов;
                    item.Number = (pi.включенВповестку) ? i.ToString() : pi.номерВсписке;

                    agendaItems.Add(item);

                    if (pi.включенВповестку)
                        i++;
                }

            }

            if (agendaItems.Count == 0)
                return null;
            else
                return agendaItems.ToArray();
        }


        private System.Collections.Generic.List<AgendaItem> GetAgendaItemsByType(AgendaItemType itemType = AgendaItemType.Unknown)
        {
            // Returns null when no Meeting is loaded. Unknown means all questions: main, then
            // additional, then suggestions.
            if (this._dataMeeting == null)
            {
                return null;
            }

            SortedQuestions questions = _dataMeeting.Questions;

            List<Question> questionList = new List<Question>();
            switch (itemType)
            {
                case AgendaItemType.Unknown:
                    questionList.AddRange(questions.MainQuestions);

                    // AddNumber overwrites ListNumber on the Meeting's own Question objects, so
                    // the renumbering stays in _dataMeeting and reaches the json column the next
                    // time a date setter re-serializes it.
                    AddNumber(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questionList.AddRange(questions.AdditionalQuestions);

                    AddNumber(questions.Suggestions, AgendaItemType.RequestQuestion);
                    questionList.AddRange(questions.Suggestions);
                    break;
                case AgendaItemType.MainQuestion:
                    questionList.AddRange(questions.MainQuestions);
                    break;
                case AgendaItemType.AdditionalQuestions:
                    AddNumber(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questionList.AddRange(questions.AdditionalQuestions);
                    break;
                case AgendaItemType.RequestQuestion:
                    AddNumber(questions.Suggestions, AgendaItemType.RequestQuestion);
                    questionList.AddRange(questions.Suggestions);
                    break;
            }

            List<AgendaItem> listAgendaItems = new List<AgendaItem>();
            // cont counts every copied question, so a question without a ListNumber is numbered by
            // its 1-based position in questionList; in the combined list that position runs across
            // the groups.
            int cont = 0;
            foreach (var question in questionList)
            {
                AgendaItem line = new AgendaItem();
                cont++;

                line.названиеВопроса = question.Title;
                line.статусВопроса = question.Status;
                line.типРасчетаГолосов = question.VoteCalculationType;
                line.учетГолосовЗалогКредиторов = question.IsVoteCountingMortgageCreditor;
                line.типБюллетеня = GetBulletinType(question.BulletinType);
                line.формулировкаРешения = question.Decision;
                line.формулировкаОтвета = question.Answer;
                line.включенВповестку = question.IsInAgenda;
                line.вопросБезГолосования = question.IsWithoutVote;
                line.вопросБезГолосованияУстановлен = question.WithoutVoteSelected;
                line.принятоеРешение = question.AcceptedDecision;
                if (question.LinkSuggestionToAdditional != null)
                {
                    // The link to an additional question is stored as text and left unset when
                    // there is none.
                    line.привязкаЗаявкиКдопВопросу = question.LinkSuggestionToAdditional.ToString();
                }
                line.номерВсписке = (string.IsNullOrEmpty(question.ListNumber) ? cont.ToString() : question.ListNumber);

                //поля голосования
                if (question.Vote != null)
                {
                    // The vote object and the user votes are shared by reference, while each vote
                    // variant is copied into a new VoteResult. A vote with no variants gets an
                    // empty list.
                    line.ГолосованиеПоВопросу = question.Vote;
                    line.ГолосаПользователей = question.Vote.UserVotes;
                    line.ВариантыГолосования = new List<VoteResult>();
                    if (question.Vote.VoteVariants != null)
                    {
                        foreach (var varitant in question.Vote.VoteVariants)
                        {
                            var voteResult = new VoteResult()
                            {
                                НазваниеВарианта = varitant.VariantName,
                                ЗначениеОтвета = varitant.AnswerValue,
                                КоличествоГолосов = varitant.VoteCount,
                                ТребованияСумма = varitant.ClaimSum
                            };
                            line.ВариантыГолосования.Add(voteResult);
                        }
                    }
                }

                listAgendaItems.Add(line);
            }

            return listAgendaItems;
        }

        private void AddNumber(Question[] questions, AgendaItemType itemType = AgendaItemType.Unknown)
        {
            // Only additional questions and suggestions are renumbered; for any other type the
            // array is left untouched. Numbers are 1-based strings in array order and replace any
            // earlier ListNumber.
            if (itemType == AgendaItemType.AdditionalQuestions || itemType == AgendaItemType.RequestQuestion)
            {
                int i = 1;
                foreach (var m in questions)
                {
                    m.ListNumber = i.ToString();
                    i++;
                }
            }
        }

        private List<AssemblyParticipant> SetNumber(List<AssemblyParticipant> list)
        {
            // Voters and non-voters get independent 1-based sequences in list order. Example:
            // vote, no vote, vote gives NumberInclude 1, NumberNotInclude 1, NumberInclude 2. The
            // rows are changed in place and the same list is returned.
            int numberInclude = 1;
            int numberNotInclude = 1;
            foreach (var a in list)
            {
                if (a.CanVote)
                {
                    a.NumberInclude = numberInclude;
                    numberInclude++;
                }
                else
                {
                    a.NumberNotInclude = numberNotInclude;
                    numberNotInclude++;
                }
            }

            return list;
        }


        private BulletinTypes GetBulletinType(string bulletinName)
        {
            // Maps the stored bulletin name to BulletinTypes; a null or unknown name falls back to
            // Bulletin1.
            BulletinTypes ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;
            switch (bulletinName)
            {
                case "бюллетень1Простой": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1; break;
                case "бюллетень2СВариантамиРешений": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin2; break;
                case "бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin3; break;
                case "бюллетеньОбИзбранииЧленовКомитетаКредиторов": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin4; break;
                case "бюллетеньОСписанииДебиторскойЗадолженности": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin5; break;
                case "бюллетень1ПростойЗастройщик": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinBuilder; break;
                case "бюллетеньПоДопВопросам": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin9; break;
                case "бюллетеньПоВключениюДопВопроса": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin8; break;
                case "пользовательскийБюллетень": ressult = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinUser; break;
            }

            return ressult;
        }

        private string GetMemberRole(string status)
        {
            // Five statuses are abbreviated, seven more are returned unchanged, and any other
            // value, null included, yields an empty string.
            string ressult = string.Empty;
            switch (status)
            {
                case "Конкурсный кредитор": ressult = "к.к."; break;
                case "Уполномоченный орган": ressult = "уп.ор."; break;
                case "Представитель собственника имущества должника – унитарного предприятия": ressult = "п.с.д."; break;
                case "Представитель учредителей (участников) должника": ressult = "п.уч.д."; break;
                case "Представитель работников должника": ressult = "п.р.д."; break;
                case "СРО": ressult = status; break;
                case "Орган по контролю (надзору)": ressult = status; break;
                case "Участник строительства": ressult = status; break;
                case "Иной": ressult = status; break;
                case "Наследник": ressult = status; break;
                case "Росреестр": ressult = status; break;
                case "должник": ressult = status; break;
            }

            return ressult;
        }

        /// <summary>
        /// Есть ли в повестке собрания вопросы для залоговых кредиторов
        /// </summary>
        /// <returns></returns>
        public bool ЕстьВопросыДляЗалоговыхКредиторов()
        {
            // Checks main and additional questions only; suggestions are not considered. A missing
            // Meeting or Questions gives false.
            if (this._dataMeeting?.Questions == null)
            {
                return false;
            }
            return this._dataMeeting.Questions.MainQuestions.Any(h => h.IsVoteCountingMortgageCreditor) ||
                   this._dataMeeting.Questions.AdditionalQuestions.Any(h => h.IsVoteCountingMortgageCreditor);
        }
        #endregion


        /// <summary>
        /// записываем в БД 
        /// </summary>
        public void UpdateToDB()
        {
            // Saves the assembly dataset first, then updates appointments from the first row.
            // Appointments are left alone when the table is empty.
            AssemblyBO.Update(_assemblyDS);
            if (_assemblyDS.Assembly.Count > 0)
            {
                AssemblyAppointmentBO.UpdateAppoinmentsByAssembly(
                _assemblyDS.Assembly[0]
            );
            }
        }
        /// <summary>
        /// записываем в БД 
        /// </summary>
        public AssemblyDS.AssemblyRow CreateToDB()
        {
            // Inserts the dataset through AssemblyBO.Create and returns the row it gives back.
            return AssemblyBO.Create(this._assemblyDS);
        }

        /// <summary>
        /// Удаляем в БД 
        /// </summary>
        public bool DeleteToDB()
        {
            // Deletes the row, then repoints the procedure's current assembly of this type, then
            // removes the appointments for this assembly. The repointing and the appointment
            // removal run regardless of the delete result; the EFRSB demands are removed only when
            // the delete reports success.
            bool delRet = AssemblyBO.Delete(this._assemblyRow, true);
            UpdateIdAssemblyInManagerProcedure(this._assemblyRow.manproc_id, (AssemblyType)this._assemblyRow.type, this._assemblyRow.assembly_id);
            AppointmentBO.DeleteByActionID(this._assemblyRow.manproc_id, this._assemblyRow.assembly_id);
            if (delRet)
            {
                EfrsbDemandController.DeleteByItemIdAndManProcId(this._assemblyRow.assembly_id, this._assemblyRow.manproc_id, DB.g_Connection, null);
            }
            return delRet;
        }

        /// <summary>
        /// Обновляет данные о "текущем собрание" в процедуре.
        /// Вызывается из DeleteToDB()
        /// </summary>
        /// <param name="manProcId"></param>
        /// <param name="type"></param>
        /// <param name="assemblyId"></param>
        public void UpdateIdAssemblyInManagerProcedure(Guid manProcId, AssemblyType type, Guid assemblyId)
        {
            // Takes the first procedure row and the assemblies of this type returned for the
            // procedure. A row is changed and saved only when the procedure currently points at
            // the given assembly.
            ManagerProcedureDS dSet = ManagerProcedureBO.GetByManProcId(manProcId);
            ManagerProcedureDS.ManagerProcedureRow row = dSet.ManagerProcedure[0];
            AssemblyDS ds = AssemblyBO.GetByID(manProcId, type);

            switch (type)
            {
                case AssemblyType.Creditors:
                case AssemblyType.BuilderCreditors:
                    // Creditor and builder-creditor assemblies share the assembly_id column. The
                    // replacement is the first assembly returned, and its date with the time
                    // stripped is copied too. With none left, the id becomes Guid.Empty and the
                    // stored date is left as it was.
                    if (row.assembly_id.Equals(assemblyId))
                    {
                        if (ds.Assembly.Count > 0)
                        {
                            row.assembly_id = ds.Assembly[0].assembly_id;
                            row.assembly_date = ds.Assembly[0].assembly_date.Date;
                        }
                        else
                        {
                            row.assembly_id = Guid.Empty;
                        }

                        ManagerProcedureBO.Update(dSet);
                    }

                    break;
                // Committee, workers and builders assemblies each have their own column, updated
                // the same way but without a date; any other type changes nothing.
                case AssemblyType.Committee:

                    if (row.comm_assembly_id.Equals(assemblyId))
                    {
                        if (ds.Assembly.Count > 0)
                        {
                            row.comm_assembly_id = ds.Assembly[0].assembly_id;
                        }
                        else
                        {
                            row.comm_assembly_id = Guid.Empty;
                        }

                        ManagerProcedureBO.Update(dSet);
                    }

                    break;
                case AssemblyType.Workers:

                    if (row.worker_assembly_id.Equals(assemblyId))
                    {
                        if (ds.Assembly.Count > 0)
                        {
                            row.worker_assembly_id = ds.Assembly[0].assembly_id;
                        }
                        else
                        {
                            row.worker_assembly_id = Guid.Empty;
                        }

                        ManagerProcedureBO.Update(dSet);
                    }
                    break;
                case AssemblyType.Builders:
                    if (row.builder_assembly_id.Equals(assemblyId))
                    {
                        if (ds.Assembly.Count > 0)
                        {
                            row.builder_assembly_id = ds.Assembly[0].assembly_id;
                        }
                        else
                        {
                            row.builder_assembly_id = Guid.Empty;
                        }

                        ManagerProcedureBO.Update(dSet);
                    }

                    break;
            }
        }

        /// <summary>
        /// Получение источника данных
        /// </summary>
        /// <returns></returns>
        public override DataTable GetTable()
        {
            // Returns the live Assembly table, so edits made through it skip the JSON
            // synchronisation that the setters perform.
            return _assemblyDS.Assembly;
        }
    }
}
