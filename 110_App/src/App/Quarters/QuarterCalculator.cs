/*
 * Builds calendar quarters from dates and checks dates against them. GetQuarterOf picks a quarter
 * from the date's month, fixes its start and end dates, and formats a display name from
 * StringTable patterns and a StringTable culture. GetQuartersOfYear builds all four quarters by
 * calling GetQuarterOf on each quarter's first day, and GetQuartersContaining filters that list.
 * The class keeps no state, so its methods can be called in any order.
 */
using OBVEVO.Domain.MassReport;
using App.Resources;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace App.Quarters
{
    public static class QuarterCalculator
    {
        /// <summary>
        /// EndDate is midnight at the start of the quarter's last day, not its final moment; for 15
        /// May 2024 the bounds are 1 April and 30 June 2024. The quarter number shown in the name
        /// is the QuarterPart's underlying value plus one.
        /// </summary>
        public static Quarter GetQuarterOf(DateTime date)
        {
            int year = date.Year;
            QuarterPart part = GetQuarterPart(date);
            DateTime start;
            DateTime end;
            if (date.Month >= 1 && date.Month <= 3)
            {
                start = new DateTime(year, 1, 1);
                end = new DateTime(year, 3, DateTime.DaysInMonth(year, 3));
            }
            else if (date.Month >= 4 && date.Month <= 6)
            {
                start = new DateTime(year, 4, 1);
                end = new DateTime(year, 6, DateTime.DaysInMonth(year, 6));
            }
            else if (date.Month >= 7 && date.Month <= 9)
            {
                start = new DateTime(year, 7, 1);
                end = new DateTime(year, 9, DateTime.DaysInMonth(year, 9));
            }
            else
            {
                start = new DateTime(year, 10, 1);
                end = new DateTime(year, 12, DateTime.DaysInMonth(year, 12));
            }
            // Both dates are formatted with the same culture and pattern and then lower-cased, so
            // the month names in the name follow that culture.
            CultureInfo culture = new CultureInfo(StringTable.Pe());
            string startText = start.ToString(StringTable.BNI(), culture).ToLower();
            string endText = end.ToString(StringTable.BNI(), culture).ToLower();
            int number = (int)part + 1;
            string name = string.Format(
                string.Format(StringTable.BNi(), number, year, startText, endText)
            );
            return new Quarter
            {
                Year = year,
                StartDate = start,
                EndDate = end,
                QuarterName = name
            };
        }
        public static List<Quarter> GetQuartersOfYear(int year)
        {
            return new List<Quarter>
            {
                GetQuarterOf(new DateTime(year, 1, 1)),
                GetQuarterOf(new DateTime(year, 4, 1)),
                GetQuarterOf(new DateTime(year, 7, 1)),
                GetQuarterOf(new DateTime(year, 10, 1))
            };
        }
        /// <summary>
        /// Returns every quarter of the date's year that has already started, in calendar order.
        /// For 15 August it returns the first three quarters, and for 31 December it returns all
        /// four.
        /// </summary>
        public static List<Quarter> GetQuartersContaining(DateTime date)
        {
            // Inclusive comparison keeps a quarter whose start equals the date exactly, so
            // midnight on 1 April yields the first and second quarters.
            return (from quarter in GetQuartersOfYear(date.Year)
                    where quarter.StartDate <= date
                    select quarter).ToList();
        }
        /// <summary>
        /// The month ranges here match those in GetQuarterOf, so the part and the bounds of a
        /// quarter always agree.
        /// </summary>
        public static QuarterPart GetQuarterPart(DateTime date)
        {
            QuarterPart part;
            if (date.Month >= 1 && date.Month <= 3)
            {
                part = QuarterPart.First;
            }
            else if (date.Month >= 4 && date.Month <= 6)
            {
                part = QuarterPart.Second;
            }
            else if (date.Month >= 7 && date.Month <= 9)
            {
                part = QuarterPart.Third;
            }
            else
            {
                part = QuarterPart.Fourth;
            }
            return part;
        }
        public static bool ContainsDate(Quarter quarter, DateTime date)
        {
            // Both bounds are inclusive; EndDate is midnight of the quarter's last day, so only the
            // calendar day of the date is compared with it and any time on that last day is inside.
            return date >= quarter.StartDate && date.Date <= quarter.EndDate;
        }
        /// <summary>
        /// Returns true when the current local time is no earlier than 14 days before the given
        /// date, that is, when the date is at most 14 days ahead of now; any past date gives true.
        /// </summary>
        public static bool IsWithinRecentDays(DateTime date)
        {
            DateTime now = DateTime.Now;
            int offsetDays = -14;
            DateTime threshold = date.AddDays((double)offsetDays);
            return now >= threshold;
        }
    }
}
