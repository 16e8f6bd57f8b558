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
    /// Root model of one creditor meeting, exchanged as JSON under Russian keys; the date fields go
    /// through InvariantRevertDateConverter so their text format is fixed by that converter, not by
    /// the current culture.
    /// </summary>
    public class Meeting
    {

        /// <summary>
        /// Идентификатор собрания
        /// </summary>
        [JsonProperty("idСобрания")]
        public Guid Id {get; set;}

        /// <summary>
        /// вид собрания
        /// </summary>
        [JsonProperty("видСобрания", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string MeetingKind { get; set; }

        /// <summary>
        /// Статус собрания
        /// </summary>
        [JsonProperty("статусСобрания")]
        public MeetingStatus Status {get; set;}

        /// <summary>
        /// Дата проведения собрания
        /// </summary>
        [JsonProperty("датаСобрания")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime MeetingDate {get; set;}

        /// <summary>
        /// Адрес проведения собрания
        /// </summary>
        [JsonProperty("адресСобрания")]
        public MemberAddress MeetingAddress {get; set;}

        /// <summary>
        /// Адрес ознакомления с материалами
        /// </summary>
        [JsonProperty("адресОзнакомленияСМатериалами")]
        public MemberAddress AcquaintanceAddress {get; set;}

        /// <summary>
        /// Начало ознакомления с материалами
        /// </summary>
        [JsonProperty("началоОзнакомленияСМатериалами")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime BeginAcquaintance {get; set;}

        /// <summary>
        /// Окончание ознакомления с материалами
        /// </summary>
        [JsonProperty("окончаниеОзнакомленияСМатериалами")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime EndAcquaintance { get; set; }

        /// <summary>
        /// Время ознакомления с результатами собрания(Заочное собрание)
        /// </summary>
        [JsonProperty("ознакомлениеСРезультатами", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public AbsenteeMeetingResult ViewResult {get; set;}

        /// <summary>
        /// Начало регистрации
        /// </summary>
        [JsonProperty("началоРегистрации")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime BeginRegistration {get; set;}

        /// <summary>
        /// Окончание регистрации
        /// </summary>
        [JsonProperty("окончаниеРегистрации")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime EndRegistration {get; set;}

        /// <summary>
        /// Дата публикации в ЕФРСБ
        /// </summary>
        [JsonProperty("датаПубликацииЕФРСБ")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? PublicationDateEFRSB {get; set;}

        /// <summary>
        /// Номер сообщения в ЕФРСБ(Почтовый trackID, считается после отправки сообщения).
        /// </summary>
        [JsonProperty("номерСообщенияЕФРСБ")]
        public string NumberMessageEFRSB { get; set; }

        /// <summary>
        /// Дата публикации результатов в ЕФРСБ
        /// </summary>
        [JsonProperty("датаПубликацииРезультатовЕФРСБ")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? ResultsPublicationDateEFRSB {get; set;}

        /// <summary>
        /// Номер сообщения об итогах собрания в ЕФРСБ(Почтовый trackID, считается после отправки сообщения).
        /// </summary>
        [JsonProperty("номерСообщенияОРезультатахЕФРСБ")]
        public string ResultsNumberMessageEFRSB {get; set;}

        /// <summary>
        /// Вопросы
        /// </summary>
        [JsonProperty("вопросы")]
        public SortedQuestions Questions {get; set;}

        /// <summary>
        /// Участники собрания
        /// </summary>
        [JsonConverter(typeof(MemberArrayToSortedConverter<SortedMembers>))]
        [JsonProperty("участники")]
        public SortedMembers Members { get; set; }
        
        /// <summary>
        /// Уведомления
        /// </summary>
        [JsonConverter(typeof(EmptyObjToDefaultObjectConverter<SortedNotifyMembers>))]
        [JsonProperty("уведомления")]
        public SortedNotifyMembers NotifyMembers { get; set; }

        /// <summary>
        /// Совместные требования
        /// </summary>
        [JsonProperty("совместныеТребования")]
        public ClaimGroup[] ClaimGroup { get; set; }

        /// <summary>
        /// Объекты строительства
        /// </summary>
        [JsonProperty("объектСтроительства", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public MeetingBuilding MeetingBuilding { get; set; }
        
        /// <summary>
        /// Состав комитета кредиторов(заочное собрание)
        /// </summary>
        [JsonProperty("составКомитета", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public CommCreditorMember[] CommCreditorMembers { get; set; }

        /// <summary>
        /// Текст уведомлений
        /// </summary>
        [JsonProperty("уведомлениеТекст", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NotificationText { get; set; }

        /// <summary>
        /// Количество работников должника
        /// </summary>
        [JsonProperty("количествоРаботников", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string WorkersCount { get; set; }

        /// <summary>
        /// Номер газеты с публикацией
        /// </summary>
        [JsonProperty("номерГазеты", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NewspaperNumber { get; set; }

        /// <summary>
        /// Номер объявления с публикацией Коммерсант
        /// </summary>
        [JsonProperty("номерОбъявления", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string NewspaperAdNumber { get; set; }

        /// <summary>
        /// Nullable, so a missing publication date stays null instead of becoming
        /// DateTime.MinValue; with IgnoreAndPopulate a null value is left out of the output JSON.
        /// </summary>
        [JsonProperty("датаПубликацииКоммерсант", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? CommersantPublicDate { get; set; }

        /// <summary>
        /// Номер телефона АУ
        /// </summary>
        [JsonProperty("телефонАУ", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ManagerPhoneNumber { get; set; }

        /// <summary>
        /// Адрес проживания(местонахождения) должника
        /// </summary>
        [JsonProperty("адресДолжника", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string DebtorAddress { get; set; }

        /// <summary>
        /// Held as a string rather than a Guid, so any identifier text is accepted; when it is null
        /// the key is left out of the JSON.
        /// </summary>
        [JsonProperty("idСобранияНаВитрине", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string DatamartMeetingId { get; set; }
        
        /// <summary>
        /// When null the key is left out entirely rather than written as null, so readers must
        /// treat a missing key and an empty list alike.
        /// </summary>
        [JsonProperty("инициаторы", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public MeetingInitiator[] Initiators { get; set; }

        /// <summary>
        /// Not nullable and has no ignore handling, so it is always written; an input without this
        /// key reads as false.
        /// </summary>
        [JsonProperty("первоеСобрание")]
        public bool FirstMeeting { get; set; }//первое собрание

        /// <summary>
        /// Like FirstMeeting, an absent key reads as false and the value is always written.
        /// </summary>
        [JsonProperty("повторноеСобрание")]
        public bool IsRepeatedMeeting { get; set; }//повторное собрание
    }
}
