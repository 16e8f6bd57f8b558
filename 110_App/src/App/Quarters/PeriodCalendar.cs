/*
 * Moves dates forward or back by a count of flagged days, using per-year boolean arrays indexed by
 * day of year minus one. Each year's array is built from YearData on first use and cached in the
 * entries list. AddDays2 and SubtractDays turn a date into its day of year, walk across year ends,
 * and map the index back to a date. They give DateTime.MinValue when a year has no array.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using App.Items;


namespace App.Quarters
{
    public class PeriodCalendar
    {
        private List<YearCalendar> entries;

        private static ILog log = LogManager.GetLogger(typeof(PeriodCalendar));

        private readonly string dataPath = string.Empty;

        public PeriodCalendar()
        {
            Entries(new List<YearCalendar>());
        }

        public PeriodCalendar(string path): this()
        {
            dataPath = path;

            CalendarFacade.Initialize(dataPath);

            CalendarFacade.RefreshCalendars();
        }

        public bool IsLeapYear(int year)
        {
            // Any year divisible by 4 counts as leap, e.g. 2024 gives 366 days and 2023 gives 365.
            // The index ranges below follow this.
            return year % 4 == 0;
        }

        public int DaysInYear(int year)
        {
            if (!IsLeapYear(year))
            {
                return 365;
            }

            return 366;
        }

        public List<YearCalendar> Entries()
        {
            return entries;
        }

        public void Entries(List<YearCalendar> value)
        {
            entries = value;
        }

        /// <summary>
        /// Linear scan; a missing year is appended, and a null leap-day flag counts as false.
        /// </summary>
        public int FindOrAddEntry(int year)
        {
            int num = 0;

            foreach (YearCalendar item in Entries())
            {
                if (item.Year() == year)
                    return num;

                num++;
            }

            YearData obj = new YearData(year);

            Entries().Add(new YearCalendar(year, obj.Months(), obj.HasLeapDay().GetValueOrDefault()));

            return Entries().Count - 1;
        }

        /// <summary>
        /// Start is a 1-based day of year, so the first index tested is the day after the start
        /// date. The loop ends only when the count reaches zero, so offset must not be negative.
        /// E.g. Jan 1 with offset 1 and all days flagged counts index 1 and returns 2, which
        /// AddDays2 maps to Jan 2.
        /// </summary>
        public int AdvanceDays(int start, int offset, ref int curYear)
        {
            int num = offset;

            int i = start;

            while (num != 0)
            {
                bool[] year = GetYearDays(curYear);

                if (year == null)
                    return -1;

                if (IsValidDay(i, curYear) && year[i])
                {
                    num--;
                }

                i++;

                if (!IsValidDay(i, curYear))
                {
                    // If the count ended on Dec 31, the returned 0 maps to Jan 1 minus one day,
                    // which is that Dec 31.
                    i = MoveToNextYear(ref curYear);

                    year = GetYearDays(curYear);

                    if (year == null)
                        return -1;
                }
            }

            return i;
        }

        public DateTime AddDays2(DateTime startdate, int offset)
        {
            int num = startdate.DayOfYear;

            int year = startdate.Year;

            int num2 = AdvanceDays(num, offset, ref year);

            if (num2 == -1)
            {
                return DateTime.MinValue;
            }

            return new DateTime(year, 1, 1).AddDays(num2 - 1);
        }

        public int RetreatDays(int start, int offset, ref int curYear)
        {
            int num = offset;

            // Index start-1 is the start date itself; the first loop backs up to the nearest
            // flagged day at or before it.
            int i = start - 1;

            bool[] year = GetYearDays(curYear);

            if (year == null)
                return -1;

            while (!year[i])
            {
                i--;

                if (!IsValidDay(i, curYear))
                {
                    i = MoveToPreviousYear(ref curYear);

                    year = GetYearDays(curYear);

                    if (year == null)
                        return -1;
                }
            }

            // The count rises toward zero, so offset must not be positive. E.g. Jan 10 with offset
            // -1 and all days flagged counts index 9, leaves i at 8, and returns 9, which maps to
            // Jan 9.
            while (num != 0)
            {
                if (!IsValidDay(i, curYear))
                {
                    i = MoveToPreviousYear(ref curYear);

                    year = GetYearDays(curYear);

                    if (year == null)
                        return -1;

                    continue;
                }

                if (year[i])
                {
                    num++;
                }

                i--;
            }

            if (!IsValidDay(i, curYear))
                return -1;

            // Crossing into the previous year stops at its last index without checking its flag.
            while (!year[i])
            {
                i--;

                if (!IsValidDay(i, curYear))
                {
                    i = MoveToPreviousYear(ref curYear);

                    year = GetYearDays(curYear);

                    if (year == null)
                        return -1;

                    break;
                }
            }

            return i + 1;
        }

        private bool[] GetYearDays(int year)
        {
            int num = FindOrAddEntry(year);

            return Entries()[num].Days();
        }

        private bool IsValidDay(int day, int year)
        {
            if (day >= 0)
            {
                return day < DaysInYear(year);
            }

            return false;
        }

        public DateTime SubtractDays(DateTime startdate, int offset)
        {
            int num = startdate.DayOfYear;

            int year = startdate.Year;

            int num2 = RetreatDays(num, offset, ref year);

            if (num2 == -1)
            {
                return DateTime.MinValue;
            }

            return new DateTime(year, 1, 1).AddDays(num2 - 1);
        }

        private int MoveToPreviousYear(ref int year)
        {
            year--;

            if (!IsLeapYear(year))
            {
                return 364;
            }

            return 365;
        }

        private int MoveToNextYear(ref int year)
        {
            year++;

            return 0;
        }
    }
}
