using System;
using System.Globalization;
using System.Runtime.Serialization;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    #region Класс создания нового события
    /// <summary>
    /// Класс создания нового события
    /// </summary>
    public class GoogleEventRequest
    {
        /// <summary>
        /// Every property name is lower-case to match the JSON keys of the calendar API, so
        /// renaming one changes what gets serialized.
        /// </summary>
        public string summary { get; set; }
        public string description { get; set; }
        public GoogleEventDate start { get; set; }
        public GoogleEventDate end { get; set; }
        public string iCalUID { get; set; }
        public bool locked { get; set; }
        public string location { get; set; }
        // Параметры для задания кол-ва напоминаний
        public GoogleReminderContainer reminders { get; set; }
        public GoogleExtendedPropertiesContainer extendedProperties { get; set; }

        /// <summary>
        /// Both dates are created up front so callers can set start.DateTimeRaw or end.DateTimeRaw
        /// without a null check.
        /// </summary>
        public GoogleEventRequest()
            : base()
        {
            this.start = new GoogleEventDate();
            this.end = new GoogleEventDate();
        }
    }
    #endregion

    #region Класс события
    /// <summary>
    /// Класс события
    /// </summary>
    public class GoogleEvent
    {
        public string id { get; set; }               // Идентификатор события в кубике Google
        public string status { get; set; }           // Статус события. Возможные значения: "confirmed" - событие подтверждено, "cancelled" - событие отменено
        public string summary { get; set; }          // Заголовок события
        public string description { get; set; }      // Описание события
        public GoogleEventDate start { get; set; }   // Дата начала события
        public GoogleEventDate end { get; set; }     // Дата окончания события
        public GoogleEventCreator creator { get; set; }          // Автор события
        public GoogleEventAttendee[] attendees { get; set; }     // Для встреч указывает на список участников
        public bool locked { get; set; }             // Запрещены ли редактирование/удаление события пользователями

        public string updated { get; set; }          // Дата последнего обновления
        [ScriptIgnore]
        public DateTime UpdatedRaw
        {
            /* Видимо JSON-сериализатор возвращает дату в локальном времени сервера, поэтому кастом */
            get
            {
                // Parse converts a value that carries an offset or "Z" into local time. The
                // rebuild then drops the fractional seconds and marks the result as Local.
                DateTime date = DateTime.Parse(this.updated);
                return new DateTime(date.Year, date.Month, date.Day, date.Hour, date.Minute, date.Second, DateTimeKind.Local);
            }
            // Writes the value back in the same RFC 3339 form that is used for event dates.
            set { this.updated = GoogleEventDate.GetDateTimeString(value); }
        }
        public string location { get; set; }          // Местопроведения 
        // Параметры для задания кол-ва напоминаний
        public GoogleReminderContainer reminders { get; set; }

        public GoogleExtendedPropertiesContainer extendedProperties { get; set; }

        public string iCalUID { get; set; }

        /// <summary>
        /// As with the request class, start and end always exist after construction.
        /// </summary>
        public GoogleEvent() : base()
        {
            this.start = new GoogleEventDate();
            this.end = new GoogleEventDate();
        }

        /// <summary>
        /// Проверка Name, Description и даты начала и конца события на равенство
        /// </summary>
        public static bool EqualsBySummaryDescriptionAndDate(GoogleEvent first, GoogleEvent second)
        {
            // Start and end are compared by their date and dateTime strings.
            return string.Equals(first.summary, second.summary)
                && string.Equals(first.description, second.description)
                && DatesEqual(first.start, second.start)
                && DatesEqual(first.end, second.end);
        }

        private static bool DatesEqual(GoogleEventDate a, GoogleEventDate b)
        {
            if (a == null || b == null)
                return a == b;
            return string.Equals(a.date, b.date) && string.Equals(a.dateTime, b.dateTime);
        }
    }
    #endregion

    /// <summary>
    /// Список для хранения событий
    /// </summary>
    public class ItemsContainer<T>
    {
        /// <summary>
        /// The array may be null when a page has no items.
        /// </summary>
        public T[] items { get; set; }              //  Массив событий
        /// <summary>
        /// Null or empty on the last page. A non-empty value means another request is needed to get
        /// the rest.
        /// </summary>
        public string nextPageToken { get; set; }   //  Токен следующей страницы
    }

    #region Класс использующийся при создании события в Google
    /// <summary>
    /// Класс использующийся при создании события в Google календаре
    /// </summary>
    public class GoogleEventDate
    {

        /// <summary>
        /// Only one of the two fields is ever set. Each setter clears the other, so an event is
        /// either all-day (date) or timed (dateTime), never both.
        /// </summary>
        private string _date;
        private string _dateTime;

        /// <summary>
        /// Свойство для сериализации даты
        /// </summary>
        public string date
        {
            get
            {
                // An empty string is returned as null, so an empty value is never sent as a blank
                // date.
                if (string.IsNullOrEmpty(this._date))
                    return null;
                else
                    return this._date;
            }
            set
            {
                this._date = value;
                // Setting an all-day date clears any time that was set before.
                this._dateTime = null;
            }
        }

        /// <summary>
        /// Свойство для сериализации даты и времени
        /// </summary>
        public string dateTime
        {
            get
            {
                if (string.IsNullOrEmpty(this._dateTime))
                    return null;
                else
                    return this._dateTime;
            }
            set
            {
                this._dateTime = value;
                // Setting a time clears any all-day date that was set before.
                this._date = null;
            }
        }

        /// <summary>
        /// Дата и время
        /// </summary>
        [ScriptIgnore]
        public DateTime DateTimeRaw
        {
            get
            {
                // Parsing uses a fixed culture, so the result does not depend on the machine's
                // regional settings.
                CultureInfo culture = CultureInfo.CreateSpecificCulture("en-US");
                // dateTime wins over date. An all-day date becomes local midnight, and a value
                // with neither throws.
                if (!String.IsNullOrEmpty(this.dateTime))
                    return DateTime.Parse(this.dateTime, culture);
                else if (!String.IsNullOrEmpty(this.date))
                {
                    DateTime date = DateTime.Parse(this.date, culture);
                    return new DateTime(date.Year, date.Month, date.Day, 0, 0, 0, DateTimeKind.Local);
                }
                else
                    throw new Exception("Дата не заполнена");
            }
            set
            {
                // An exact midnight is stored as an all-day date, and milliseconds are not
                // checked. A value of 00:00:00 becomes "yyyy-MM-dd", while 14:05:00 becomes a full
                // RFC 3339 dateTime.
                if (value.Hour == 0 && value.Minute == 0 && value.Second == 0)
                {
                    this.date = value.ToString("yyyy-MM-dd");
                }
                else
                    this.dateTime = GetDateTimeString(value);
            }
        }

        /// <summary>
        /// Formats to whole seconds and drops milliseconds. An Unspecified kind is treated as
        /// Local.
        /// </summary>
        public static string GetDateTimeString(DateTime date)
        {
            DateTime dt;
            // Without this step an Unspecified value would format with no offset, and "Z" below
            // would wrongly mark it as UTC.
            if (date.Kind == DateTimeKind.Unspecified)
                dt = new DateTime(date.Year, date.Month, date.Day, date.Hour, date.Minute, date.Second, DateTimeKind.Local);
            else
                dt = date;
            /*Время должно соответствовать требованиям стандарта RFC3339 — шестом разделе протокола интернета. 
             * Он определяет формат YYYY-MM-DDThh:mm:ssТZD. Эту дату мы и присваиваем его свойству DateTime:*/
            string offset = dt.ToString("%K");
            // "%K" gives "+03:00" for Local at UTC+3, "Z" for Utc, and "" only for Unspecified.
            // The fallback keeps the suffix from ever being empty. For example, Local 14:05:00 at
            // UTC+3 gives "...T14:05:00+03:00".
            if (string.IsNullOrEmpty(offset)) offset = "Z";
            return dt.ToString("yyyy-MM-ddTHH:mm:ss") + offset;

        }

        /// <summary>
        /// Valid means at least one of the two strings is filled, and every filled one passes
        /// DateStringIsValid.
        /// </summary>
        public static bool IsValid(GoogleEventDate gEventDate)
        {
            if (!String.IsNullOrEmpty(gEventDate.date) || !String.IsNullOrEmpty(gEventDate.dateTime))
            {
                if (DateStringIsValid(gEventDate.date) && DateStringIsValid(gEventDate.dateTime))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Rejects strings that start with "00" or with '-', such as a year of zero or a negative
        /// year. An empty string counts as valid.
        /// </summary>
        private static bool DateStringIsValid(string dateStr)
        {
            //строки дата и время не обязательно должны быть заполнены, но если они
            //заполнены, то должны содержать корректные данные
            if (string.IsNullOrEmpty(dateStr))
                return true;
            else
                if (
                    !string.IsNullOrEmpty(dateStr)
                    && (!(dateStr.Substring(0, 2).Equals("00")))
                    && (!(dateStr[0] == '-'))
                   )
                return true;
            else
                return false;
        }

    }
    #endregion

    #region Класс автора события
    /// <summary>
    /// Класс автора события
    /// </summary>
    public class GoogleEventCreator
    {
        /// <summary>
        /// Указывает, что данный участник является автором события
        /// </summary>
        public bool self { get; set; }
        /// <summary>
        ///  Указывает на адрес электронной почты автора события
        /// </summary>
        public string email { get; set; }
     
    }
    #endregion

    #region Класс организатора события
    /// <summary>
    /// Класс организатора события
    /// </summary>
    public class GoogleEventOrganizer
    {
        /// <summary>
        /// Указывает адрес электронной почты для организатора v3
        /// </summary>
        public string email { get; set; }
        /// <summary>
        /// Указывает имя для организатора
        /// </summary>
        public string displayName { get; set; }
        /// <summary>
        /// Указывает, что данный участник является организатором события
        /// </summary>
        public bool self { get; set; }
    }
    #endregion

    #region Класс для создания участников событий
    /// <summary>
    /// Класс для создания участников событий
    /// </summary>
    public class GoogleEventAttendee
    {
        /// <summary>
        ///  Указывает на адрес электронной почты участника события
        /// </summary>
        public string email { get; set; }
        /// <summary>
        ///  Указывает имя для участника
        /// </summary>
        public string displayName { get; set; }
        /// <summary>
        /// Указывает, что данный участник является владельцем календаря 
        /// </summary>
        public bool self { get; set; }
        /// <summary>
        /// Статус участника
        /// </summary>
        public string responseStatus { get; set; }
    }
    #endregion

    #region Класс календарь
    /// <summary>
    /// Класс календарь
    /// </summary>
    public class GoogleCalendar
    {
        public string id { get; set; }              //  Идентификатор календаря
        public string summary { get; set; }         //  Заголовок календаря
        public string description { get; set; }     //  Описание календаря
    }
    #endregion

    #region Доп. параметры создания события

    #region Класс задания времени напоминания
    /// <summary>
    ///  Класс задания времени напоминания
    /// </summary>
    public class GoogleReminder
    {
        /// <summary>
        /// Способ напоминания
        /// </summary>
        public string method { get; set; }

        /// <summary>
        ///  Количество минут за которое произойдет напоминание
        /// </summary>
        public int minutes { get; set; }      
    }
    #endregion

    #region Класс задания напоминаний
    /// <summary>
    /// Класс задания напоминаний
    /// </summary>
    public class GoogleReminderContainer
    {
        public GoogleReminder[] overrides { get; set; } // Переопределение

        public bool useDefault{ get; set; }             // Использовать ли напоминания по умолчанию
    }
    #endregion

    #region Класс описания дополнительных свойств
    /// <summary>
    /// Дополнительные свойства события для сопоставления с процедурой ЕФРСБ
    /// </summary>
    [DataContract]
    public class GoogleExtendedProperties
    {
        /// <summary>
        /// This is the single store behind both ManProcId (the string form) and ManProcIdVal.
        /// </summary>
        private Guid? _manprocId;
        /// <summary>
        /// Привязка к процедуре ЕФРСБ
        /// </summary>
        [DataMember(Name = "manprocId", EmitDefaultValue = false)]
        public string ManProcId
        {
            get
            {
                // Null while unset, so EmitDefaultValue = false leaves the key out of the output.
                return _manprocId == null ? null : _manprocId.Value.ToString();
            }
            set
            {
                // Null or empty input is ignored and the previous value is kept. Text that is not
                // a Guid clears the value.
                if (!string.IsNullOrEmpty(value))
                {
                    try
                    {
                        _manprocId = new Guid(value);
                    }
                    catch
                    {
                        _manprocId = null;
                    }
                }
            }
        }
        /// <summary>
        /// This property has no DataMember, so it is not serialized.
        /// </summary>
        public Guid? ManProcIdVal
        {
            get
            {
                return _manprocId;
            }
            set
            {
                _manprocId = value;
            }
        }


        /// <summary>
        /// Наименование реестра, которому принадлежит процедура
        /// </summary>
        [DataMember(Name = "procedureName", EmitDefaultValue = false)]
        public string ProcedureName { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        [DataMember(Name = "debtor_inn")]
        public string DebtorInn { get; set; }

        /// <summary>
        /// ОГРН должника
        /// </summary>
        [DataMember(Name = "debtor_ogrn")]
        public string DebtorOgrn { get; set; }

        /// <summary>
        /// СНИЛС должника
        /// </summary>
        [DataMember(Name = "debtor_snils")]
        public string DebtorSnils { get; set; }

        /// <summary>
        /// Наименование должника
        /// </summary>
        [DataMember(Name = "debtor_name")]
        public string DebtorName { get; set; }

        /// <summary>
        /// Вид события
        /// </summary>
        [DataMember(Name = "event_kind")]
        public string EventKind { get; set; }

        /// <summary>
        /// Источник события
        /// </summary>
        [DataMember(Name = "event_source")]
        public string EventSource { get; set; }

        /// <summary>
        /// Создана вручную или автоматически
        /// </summary>
        [DataMember(Name = "createdby")]
        public string CreatedBy { get; set; }


        /// <summary>
        /// Always held in UTC. DateTime.MinValue means "not set".
        /// </summary>
        private DateTime _efrsbPublishDate;
        /// <summary>
        /// Дата публикации в ЕФРСБ
        /// </summary>
        [DataMember(Name = "efrsb_publish_date", EmitDefaultValue = false)]
        public string EfrsbPublishDate
        { 
            get
            {
                // The UTC value is formatted to the minute with no zone marker, so a reader has to
                // know it is UTC.
                if (_efrsbPublishDate != DateTime.MinValue)
                    return _efrsbPublishDate.ToString("dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture);
                else
                    return null;
            }
            set 
            {
                DateTime dt = DateTime.MinValue;
                // Text in the getter's own format is read as UTC. Other text follows the current
                // culture; a value without an offset is taken as local, and then ToUniversalTime shifts it.
                if (DateTime.TryParseExact(value, "dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out dt))
                {
                    _efrsbPublishDate = dt;
                }
                else if (DateTime.TryParse(value, out dt))
                {
                    _efrsbPublishDate = dt.ToUniversalTime();
                }
                else
                {
                    // Unparseable or null input resets the value to "not set", so the key is left
                    // out on output.
                    _efrsbPublishDate = DateTime.MinValue;
                }
            }
        }

        public DateTime EfrsbPublishDateRaw
        {
            get
            {
                return _efrsbPublishDate;
            }
            set
            {
                // An Unspecified value is treated as local by ToUniversalTime.
                _efrsbPublishDate = value.ToUniversalTime();
            }
        }

        /// <summary>
        /// Номер сообщения ЕФРСБ
        /// </summary>
        [DataMember(Name = "efrsb_message_number", EmitDefaultValue = false)]
        public string EfrsbMessageNumber { get; set; }

        /// <summary>
        /// Номер дела на КАД
        /// </summary>
        [DataMember(Name = "kad_case_number", EmitDefaultValue = false)]
        public string KadCaseNumber { get; set; }

        /// <summary>
        /// Идентификатор торговой площадки
        /// </summary>
        [DataMember(Name = "tradetype", EmitDefaultValue = false)]
        public string TradeType { get; set; }

        /// <summary>
        /// Идентификатор сообщения ЕФРСБ
        /// </summary>
        [DataMember(Name = "url", EmitDefaultValue = false)]
        public string Url { get; set; }

        /// <summary>
        /// DataContractSerializer does not run constructors when deserializing. These empty
        /// defaults therefore apply only to objects built in code, and a deserialized object
        /// without these keys has null.
        /// </summary>
        public GoogleExtendedProperties()
            : base()
        {
            this.DebtorInn = String.Empty;
            this.DebtorOgrn = String.Empty;
            this.DebtorSnils = String.Empty;
            this.DebtorName = String.Empty;
        }

    }
    #endregion

    #endregion
}
