/*
 * Stores an event start or end as either a date-only string or a date-time string, never both,
 * since each setter clears the other. DateTimeRaw converts between these strings and DateTime and
 * is hidden from JavaScriptSerializer. When writing, it picks the string form by whether the time
 * is midnight. IsValid checks the stored strings before use.
 */
using System;
using System.Globalization;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEventDate
    {
        private string _date;
        private string _dateTime;

        /// <summary>
        /// Date-only value; empty reads back as null, and assigning anything, even null, clears
        /// dateTime.
        /// </summary>
        public string date
        {
            get
            {
                if (string.IsNullOrEmpty(_date)) return null;
                return _date;
            }
            set
            {
                _date = value;
                _dateTime = null;
            }
        }

        /// <summary>
        /// Full timestamp string; empty reads back as null, and assigning it clears date.
        /// </summary>
        public string dateTime
        {
            get
            {
                if (string.IsNullOrEmpty(_dateTime)) return null;
                return _dateTime;
            }
            set
            {
                _dateTime = value;
                _date = null;
            }
        }

        [ScriptIgnore]
        public DateTime DateTimeRaw
        {
            // Prefers dateTime; a date-only value becomes local midnight, and with neither set it
            // throws.
            get
            {
                var culture = CultureInfo.CreateSpecificCulture("en-US");

                if (!string.IsNullOrEmpty(dateTime))
                {
                    return DateTime.Parse(dateTime, culture);
                }
                else if (!string.IsNullOrEmpty(date))
                {
                    var d = DateTime.Parse(date, culture);

                    return new DateTime(d.Year, d.Month, d.Day, 0, 0, 0, DateTimeKind.Local);
                }
                else
                {
                    throw new Exception("Дата не заполнена");
                }
            }

            // Exact midnight (milliseconds unchecked) is stored date-only so all-day values
            // round-trip; any other time, such as 14:30:00, goes through GetDateTimeString.
            set
            {
                if (value.Hour == 0 && value.Minute == 0 && value.Second == 0)
                {
                    date = value.ToString("yyyy-MM-dd");
                }
                else
                {
                    dateTime = GetDateTimeString(value);
                }
            }
        }

        /// <summary>
        /// Empty passes; otherwise rejects text starting with "00", as a four-digit year below 100
        /// like DateTime.MinValue's gives, or with a minus sign.
        /// </summary>
        private static bool CheckCorrectDateString(string inputString)
        {
            if (string.IsNullOrEmpty(inputString)) return true;
            else if (!string.IsNullOrEmpty(inputString) && !inputString.Substring(0, 2).Equals("00") && !inputString[0].Equals('-')) return true;
            else return false;
        }

        public static string GetDateTimeString(DateTime date)
        {
            DateTime dateTemp;

            // Unspecified kind gives an empty %K, so it is relabelled Local to emit the machine's
            // offset, such as +03:00.
            if (date.Kind == DateTimeKind.Unspecified)
            {
                dateTemp = new DateTime(date.Year, date.Month, date.Day, date.Hour, date.Minute, date.Second, DateTimeKind.Local);
            }
            else
            {
                dateTemp = date;
            }

            string gmt = dateTemp.ToString("%K");
            if (string.IsNullOrEmpty(gmt))
                gmt = "Z";

            return dateTemp.ToString("yyyy-MM-ddTHH:mm:ss") + gmt;
        }

        public static bool IsValid(GoogleEventDate gEventDate)
        {
            if (string.IsNullOrEmpty(gEventDate.date) && string.IsNullOrEmpty(gEventDate.dateTime)) return false;
            else if (!CheckCorrectDateString(gEventDate.date)) return false;
            else if (!CheckCorrectDateString(gEventDate.dateTime)) return false;
            return true;
        }
    }
}
