/*
 * Extension helpers that read values off CreditorMeetingRow, Meeting and AbsenteeMeetingResult
 * objects and turn missing data into fixed defaults, so report code needs no checks of its own.
 * Row dates fall back to new DateTime(), which equals DateTime.MinValue, when the paired predicate
 * call returns true. Absentee-result dates also fall back to DateTime.MinValue, and a null result
 * address becomes a new empty MemberAddress. The workers count goes through Convert.ToInt32 with a
 * resource-string fallback when WorkersCount is null, so text that is not an integer raises an
 * exception instead of giving 0. RemoveMatches maps null or empty input to string.Empty and
 * otherwise deletes every match of a resource-held regex pattern.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using App.Resources;
using DataSync.t;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace App.Efrsb.CreditorReport
{
    static class MeetingExtensions
    {
        public static string GetNameOrNull(this CreditorMeetingRow emfData)
        {
            // Returns k unless af() returns true, in which case the caller gets null.
            return !emfData.af() ? emfData.k : null;
        }

        public static DateTime GetOpenedDate(this CreditorMeetingRow emfData)
        {
            // Every date getter below has this shape: each field is paired with its own predicate,
            // and a true result yields DateTime.MinValue instead of the field value.
            return emfData.n() ? new DateTime() : emfData.B;
        }

        public static DateTime GetClosedDate(this CreditorMeetingRow emfData)
        {
            return emfData.v() ? new DateTime() : emfData.F;
        }

        public static DateTime GetCreatedDate(this CreditorMeetingRow emfData)
        {
            return emfData.w() ? new DateTime() : emfData.f;
        }

        public static DateTime GetUpdatedDate(this CreditorMeetingRow emfData)
        {
            return emfData.t() ? new DateTime() : emfData.E;
        }

        public static DateTime GetDeletedDate(this CreditorMeetingRow emfData)
        {
            return emfData.u() ? new DateTime() : emfData.e;
        }
        /// <summary>
        /// Адрес места проведения  
        /// </summary>
        public static MemberAddress GetMeetingAddress(this Meeting meeting)
        {
            return meeting.MeetingAddress;
        }
        /// <summary>
        /// Количество работников конкурсного управляющего
        /// </summary>
        public static int GetWorkersCount(this Meeting meeting) => Convert.ToInt32(meeting.WorkersCount ?? StringTable.LocalText511());
        /// <summary>
        /// Количество зарегистрировавшихся кредиторов
        /// </summary>
        public static int CountCreditors(this Meeting meeting)
        {
            // A null Members yields 0; otherwise only creditors with IsRegistred set are counted,
            // so three creditors with two registered gives 2.
            return meeting.Members?.Creditors.Count(creditor => creditor.IsRegistred) ?? 0;
        }
        /// <summary>
        /// Дата окончания приема бюллетеней
        /// </summary>
        public static DateTime GetDate(this AbsenteeMeetingResult absenteeMeetingResult) => absenteeMeetingResult?.Date ?? DateTime.MinValue;
        /// <summary>
        /// Дата-время начала приема бюллетеней
        /// </summary>
        public static DateTime GetBegin(this AbsenteeMeetingResult absenteeMeetingResult) => absenteeMeetingResult?.Begin ?? DateTime.MinValue;

        /// <summary>
        /// A null result or a null End both give DateTime.MinValue, the same as GetDate and
        /// GetBegin.
        /// </summary>
        public static DateTime GetEnd(this AbsenteeMeetingResult absenteeMeetingResult) => absenteeMeetingResult?.End ?? DateTime.MinValue;
        /// <summary>
        /// Адрес проведения собрания
        /// </summary>
        public static MemberAddress GetResultAddress(this AbsenteeMeetingResult absenteeMeetingResult) => absenteeMeetingResult?.Address ?? new MemberAddress();
        /// <summary>
        /// Обработка строки: удаление совпадений с шаблоном
        /// </summary>
        /// <param name="line">Строка для обработки</param>
        public static string RemoveMatches(this string line) => string.IsNullOrEmpty(line)
            ? string.Empty
            : Regex.Replace(line, StringTable.bci(), string.Empty);
    }
}
