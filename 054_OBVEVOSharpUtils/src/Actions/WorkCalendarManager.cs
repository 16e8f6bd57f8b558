/*
 * Finds the date that lies a given number of work days after, or before, a start date by walking
 * per-year boolean day arrays in which true marks a day that counts. Calendars are fetched lazily
 * through GetCalendarIndexByYear, which caches one WorkCalendarBase per year in Years. The walks
 * cross year boundaries by moving the shared year reference and restarting the day index at the
 * other end of the year. The DateTime methods convert to and from a day of year plus year, and map
 * a -1 result to DateTime.MinValue.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.SharpUtils.Actions
{
    public class WorkCalendarManager
    {
        /// <summary>
        /// Cache of loaded calendars in insertion order, searched linearly by year; each year
        /// appears once as long as additions go through GetCalendarIndexByYear.
        /// </summary>
        private List<WorkCalendarBase> _years;
        private readonly string _fm_root = string.Empty;

        public WorkCalendarManager()
        {
            Years = new List<WorkCalendarBase>();
        }

        public WorkCalendarManager(string fmRoot) : this()
        {
            _fm_root = fmRoot;
            // The root is handed to the datamart first and the parameterless call follows; both
            // run inside the constructor, before any calendar lookup.
            gartaro.datamart.Рабочие_календари.Использовать_путь_к_файловому_хранилищу(_fm_root);
            gartaro.datamart.Рабочие_календари.Загрузить_из_папки();
        }

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(WorkCalendarManager));

        public bool IsLongYear(int year)
        {
            // A year divisible by 4 counts as 366 days; this also sets the valid index range in
            // m_IsVDay and the last index chosen by Previous.
            return year%4 == 0;
        }

        public int DaysInYear(int year)
        {
            return IsLongYear(year) ? 366 : 365;
        }

        public List<WorkCalendarBase> Years
        {
            get
            {
                return _years;
            }

            set
            {
                _years = value;
            }
        }

        /// <summary>
        /// Returns the position of year in Years; on a miss it builds a WorkCalendar for that year,
        /// appends its days and datamart flag, and returns the new last index, so a miss grows the
        /// cache.
        /// </summary>
        public int GetCalendarIndexByYear(int year)
        {
            int index = 0;
            foreach (var year1 in Years)
            {
                if (year1.Year == year)
                {
                    return index;
                }
                index++;
            }

            var calendar = new WorkCalendar(year);
            Years.Add(new WorkCalendarBase(year, calendar.Days, calendar.IsDownloadedFromDatamart.GetValueOrDefault()));
            return Years.Count - 1;
        }

        /// <summary>
        /// Counts period work days forward from index currentDay, including that index, and returns
        /// the index just past the last one counted, which the caller reads as a 1-based day of
        /// year; yearNo moves forward whenever the walk leaves a year. Example: period 2,
        /// currentDay 10, true at 10 and 11: n reaches 0 after index 11 and 12 is returned. Period
        /// 0 returns currentDay unchanged; -1 means a year had no day array.
        /// </summary>
        public int GetLastWorkDayForPeriod(int currentDay, int period, ref int yearNo)
        {
            int n = period;
            int day = currentDay;
            while (n != 0)
            {
                bool[] ad = GetCalendarByYear(yearNo);

                if (ad == null)
                {
                    return -1;
                }
                if (m_IsVDay(day, yearNo) && ad[day])
                {
                    n--;
                }

                day++;

                // Past the last valid index: move to the next year and restart at index 0.
                if (!m_IsVDay(day, yearNo))
                {
                    day = Next(ref yearNo);
                    ad = GetCalendarByYear(yearNo);

                    if (ad == null)
                    {
                        return -1;
                    }
                }
            }

            return day;
        }

        public DateTime GetLastWorkDateForPeriod(DateTime startDateTime, int period)
        {
            int day = startDateTime.DayOfYear;
            int year = startDateTime.Year;
            var result = GetLastWorkDayForPeriod(day, period, ref year);

            if (result == -1)
            {
                return DateTime.MinValue;
            }

            // The result is 1-based, hence result-1 days after 1 January; year may differ from the
            // start year if the walk crossed into another year.
            var dt = new DateTime(year, 1, 1);
            return dt.AddDays(result-1);
        }

        /// <summary>
        /// Walks backward to the closest work day before index currentDay, then over -period work
        /// days, then back to a work day again, and returns that index plus one as a 1-based day of
        /// yearNo. -1 means a missing day array or, after the count, a day index left below 0.
        /// </summary>
        public int GetFirstWorkDayForPeriod(int currentDay, int period, ref int yearNo)
        {
            int n = period;
            int day = currentDay - 1;
            bool[] ad = GetCalendarByYear(yearNo);

            if (ad == null)
            {
                return -1;
            }

            // Step back to the nearest index marked true; crossing index 0 moves to the previous
            // year's last index.
            while (!ad[day])
            {
                day--;
                if (!m_IsVDay(day, yearNo))
                {
                    day = Previous(ref yearNo);
                    ad = GetCalendarByYear(yearNo);

                    if (ad == null)
                    {
                        return -1;
                    }
                }                
            }

            // Each work day met adds one to n, so the count ends after -period work days when
            // period is negative; a period of 0 skips it.
            while (n != 0)
            {
                if (!m_IsVDay(day, yearNo))
                {
                    day = Previous(ref yearNo);
                    ad = GetCalendarByYear(yearNo);
                    if (ad == null)
                    {
                        return -1;
                    }
                    continue;
                }
                if (ad[day])
                {
                    n++;
                }
                day--;
            }

            // The last decrement leaves day at -1 when the count ended on index 0 of a year.
            if (!m_IsVDay(day, yearNo))
            {
                return -1;
            }

            // Step back again to a work day; if this crosses into the previous year, the loop
            // stops at that year's last index without checking it.
            while (!ad[day])
            {
                day--;
                if (!m_IsVDay(day, yearNo))
                {
                    day = Previous(ref yearNo);
                    ad = GetCalendarByYear(yearNo);

                    if (ad == null)
                    {
                        return -1;
                    }
                    break;
                }
            }

            return day + 1;
        }

        private bool[] GetCalendarByYear(int year)
        {
            int calIndex = GetCalendarIndexByYear(year);
            return Years[calIndex].AllDays;
        }

        /// <summary>
        /// True when day is a valid index into the year's array: 0 up to DaysInYear(year)-1.
        /// </summary>
        private bool m_IsVDay(int day, int year)
        {
            return day >= 0 && day < DaysInYear(year);
        }

        public DateTime GetFirstWorkDateForPeriod(DateTime startDateTime, int period)
        {
            int day = startDateTime.DayOfYear;
            int year = startDateTime.Year;
            var result = GetFirstWorkDayForPeriod(day, period, ref year);

            if (result == -1)
            {
                return DateTime.MinValue;
            }

            var dt = new DateTime(year, 1, 1);
            return dt.AddDays(result-1);
        }

        /// <summary>
        /// Moves to the previous year and returns its last index, 365 for a 366-day year and 364
        /// otherwise; IsLongYear runs after the decrement, so it sees the new year.
        /// </summary>
        private int Previous(ref int year)
        {
            year--;
            return IsLongYear(year) ? 365 : 364;
        }

        private int Next(ref int year)
        {
            year++;
            return 0;
        }
    }
}
