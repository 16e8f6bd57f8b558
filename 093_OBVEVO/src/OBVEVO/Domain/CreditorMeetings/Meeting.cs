using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Converters;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// One creditor meeting in the exchange format; property names are English while the JSON keys
    /// stay in Russian, so renaming a key breaks the format.
    /// </summary>
    public class Meeting
    {
        /// <summary>
        /// Идентификатор собрания
        /// </summary>
        [JsonProperty("idСобрания")]
        public Guid Id { get; set; }

        /// <summary>
        /// Вид собрания кредиторов
        /// </summary>
        [JsonProperty("видСобрания", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string MeetingKind { get; set; }

        /// <summary>
        /// Статус собрания    
        /// </summary>
        [JsonProperty("статусСобрания")]
        public MeetingStatus Status { get; set; }

        /// <summary>
        /// Дата, время собрания
        /// </summary>
        [JsonProperty("датаСобрания"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime MeetingDate { get; set; }

        /// <summary>
        /// Адрес проведения собрания
        /// </summary>
        [JsonProperty("адресСобрания")]
        public MemberAddress MeetingAddress { get; set; }

        /// <summary>
        /// Адрес ознакомление с материалами к собранию кредиторов
        /// </summary>
        [JsonProperty("адресОзнакомленияСМатериалами")]
        public MemberAddress AcquaintanceAddress { get; set; }

        /// <summary>
        /// Начало ознакомления с материалами к собранию кредиторов
        /// </summary>
        [JsonProperty("началоОзнакомленияСМатериалами"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime BeginAcquaintance { get; set; }

        /// <summary>
        /// Окончание ознакомления с материалами к собранию кредиторов
        /// </summary>
        [JsonProperty("окончаниеОзнакомленияСМатериалами"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime EndAcquaintance { get; set; }

        /// <summary>
        /// Дата, время ознакомление с результатами заочного собрания кредиторов
        /// </summary>
        [JsonProperty("ознакомлениеСРезультатами", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public AbsenteeMeetingResult ViewResult { get; set; }

        /// <summary>
        /// Начало регистрации
        /// </summary>
        [JsonProperty("началоРегистрации"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime BeginRegistration { get; set; }
        /// <summary>
        /// Окончание регистрации
        /// </summary>
        [JsonProperty("окончаниеРегистрации"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime EndRegistration { get; set; }

        /// <summary>
        /// Дата ЕФРСБ
        /// </summary>
        [JsonProperty("датаПубликацииЕФРСБ"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? PublicationDateEFRSB { get; set; }

        /// <summary>
        /// Номер ЕФРСБ
        /// </summary>
        [JsonProperty("номерСообщенияЕФРСБ")]
        public string NumberMessageEFRSB { get; set; }

        /// <summary>
        ///  Дата результатов
        /// </summary>
        [JsonProperty("датаПубликацииРезультатовЕФРСБ"), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? ResultsPublicationDateEFRSB { get; set; }

        /// <summary>
        ///  Номер сообщения результатов ЕФРСБ
        /// </summary>
        [JsonProperty("номерСообщенияОРезультатахЕФРСБ")]
        public string ResultsNumberMessageEFRSB { get; set; }

        /// <summary>
        /// Список вопросов повестки дня
        /// </summary>
        [JsonProperty("вопросы")]
        public SortedQuestions Questions { get; set; }

        /// <summary>
        /// Список участников собрания
        /// </summary>
        [JsonConverter(typeof(MemberArrayToSortedConverter<SortedMembers>))]
        [JsonProperty("участники")]
        public SortedMembers Members { get; set; }

        /// <summary>
        /// Список уведомленных участников собрания
        /// </summary>
        [JsonConverter(typeof(EmptyObjToDefaultObjectConverter<SortedNotifyMembers>))]
        [JsonProperty("уведомления")]
        public SortedNotifyMembers NotifyMembers { get; set; }

        /// <summary>
        /// Группа или список групп требований кредиторов для голосования совместно
        /// </summary>
        [JsonProperty("совместныеТребования")]
        public ClaimGroup[] ClaimGroup { get; set; }

        /// <summary>
        /// Объект строительства
        /// </summary>
        [JsonProperty("объектСтроительства", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public MeetingBuilding MeetingBuilding { get; set; }

        /// <summary>
        /// Состав комитета 
        /// </summary>
        [JsonProperty("составКомитета", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public CommCreditorMember[] CommCreditorMembers { get; set; }

        /// <summary>
        /// Текст уведомления
        /// </summary>
        [JsonProperty("уведомлениеТекст", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NotificationText { get; set; }

        /// <summary>
        /// Количество работников
        /// </summary>
        [JsonProperty("количествоРаботников", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string WorkersCount { get; set; }

        /// <summary>
        /// Номер газеты с объявлением о проведении собрания
        /// </summary>
        [JsonProperty("номерГазеты", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NewspaperNumber { get; set; }

        /// <summary>
        /// Номер объявления
        /// </summary>
        [JsonProperty("номерОбъявления", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NewspaperAdNumber { get; set; }

        /// <summary>
        /// Дата публикации о проведении собрания в газете
        /// </summary>
        [JsonProperty("датаПубликацииКоммерсант", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore), JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? CommersantPublicDate { get; set; }

        /// <summary>
        /// Телефон АУ
        /// </summary>
        [JsonProperty("телефонАУ", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ManagerPhoneNumber { get; set; }

        /// <summary>
        /// Адрес должника
        /// </summary>
        [JsonProperty("адресДолжника", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string DebtorAddress { get; set; }

        /// <summary>
        /// Идентификатор собрания на Витрине данных
        /// </summary>
        [JsonProperty("idСобранияНаВитрине", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string DatamartMeetingId { get; set; }

        /// <summary>
        /// Выбранный набор инициаторов собрания
        /// </summary>
        [JsonProperty("инициаторы", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public MeetingInitiator[] Initiators { get; set; }

        /// <summary>
        /// Признак первого собрания
        /// </summary>
        [JsonProperty("первоеСобрание")]
        public bool FirstMeeting { get; set; }

        /// <summary>
        /// Признак повторного собрания
        /// </summary>
        [JsonProperty("повторноеСобрание")]
        public bool IsRepeatedMeeting { get; set; }

        // A procedure's meeting as the list of all its meetings shows it (JsonDBFactory's
        // GetProcedureAgendaFull); absent from the exchange format when not set.
        [JsonProperty("дата", NullValueHandling = NullValueHandling.Ignore)]
        public DateTime? Date { get; set; }
        [JsonProperty("тип", NullValueHandling = NullValueHandling.Ignore)]
        public int? Type { get; set; }
        [JsonProperty("управляющий", NullValueHandling = NullValueHandling.Ignore)]
        public string ManagerName { get; set; }
        [JsonProperty("город", NullValueHandling = NullValueHandling.Ignore)]
        public string City { get; set; }
        [JsonProperty("idПлощадки", NullValueHandling = NullValueHandling.Ignore)]
        public int? AuctionHouseId { get; set; }
        [JsonProperty("адресПроведения", NullValueHandling = NullValueHandling.Ignore)]
        public string AuctionAddress { get; set; }
        [JsonProperty("индекс", NullValueHandling = NullValueHandling.Ignore)]
        public string PostIndex { get; set; }
        [JsonProperty("основание", NullValueHandling = NullValueHandling.Ignore)]
        public string Base { get; set; }
    }
}
