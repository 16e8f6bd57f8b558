using System;
using System.Collections.Generic;

namespace OBVEVO.SharpUtils.Actions
{
    /// <summary>
    /// Рабочий календарь года: с Витрины данных, если он загружен, иначе пятидневная неделя.
    /// </summary>
    public class WorkCalendar
    {
        public WorkCalendar(int year)
        {
            Year = year;
            Days = gartaro.datamart.Рабочие_календари.Дни_года(year);
            IsDownloadedFromDatamart = Days != null;
            if (Days == null)
            {
                Days = new bool[DateTime.IsLeapYear(year) ? 366 : 365];
                for (int i = 0; i < Days.Length; i++)
                {
                    var day = new DateTime(year, 1, 1).AddDays(i).DayOfWeek;
                    Days[i] = day != DayOfWeek.Saturday && day != DayOfWeek.Sunday;
                }
            }
        }

        public int Year { get; }

        /// <summary>
        /// Признак рабочего дня по порядку с 1 января.
        /// </summary>
        public bool[] Days { get; }

        public bool? IsDownloadedFromDatamart { get; }
    }

    /// <summary>
    /// Календарь года в том виде, в каком его хранит WorkCalendarManager и получает страница календаря.
    /// </summary>
    public class WorkCalendarBase
    {
        public WorkCalendarBase(int year, bool[] allDays, bool isDownloadedFromDatamart)
        {
            Year = year;
            AllDays = allDays;
            IsDownloadedFromDatamart = isDownloadedFromDatamart;
        }

        public int Year { get; }

        public bool[] AllDays { get; }

        public bool IsDownloadedFromDatamart { get; }

        /// <summary>
        /// Нерабочие дни месяца (числа месяца).
        /// </summary>
        public int[] GetHolidaysInMonth(int month)
        {
            var holidays = new List<int>();
            int first = new DateTime(Year, month, 1).DayOfYear - 1;
            for (int day = 1; day <= DateTime.DaysInMonth(Year, month); day++)
            {
                if (first + day - 1 < AllDays.Length && !AllDays[first + day - 1])
                    holidays.Add(day);
            }
            return holidays.ToArray();
        }

        /// <summary>
        /// Признаки рабочего дня месяца: элемент day - 1 относится к числу day.
        /// </summary>
        public bool[] GetDaysForMonth(int month)
        {
            var days = new bool[DateTime.DaysInMonth(Year, month)];
            Array.Copy(AllDays, new DateTime(Year, month, 1).DayOfYear - 1, days, 0, days.Length);
            return days;
        }
    }
}
