using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.MassReport;

namespace OBVEVO.SharpUtils
{
    /// <summary>
    /// Calendar quarters of the manager's quarterly reports: the quarter of a date, the quarters of a
    /// year, and whether a report period is close to its end.
    /// </summary>
    public static class QuarterHelper
    {
        /// <summary>Zero-based number of the date's quarter (0 for January-March … 3 for October-December).</summary>
        public static int GetQuarterPart(DateTime date)
        {
            return (date.Month - 1) / 3;
        }

        public static Quarter GetQuarterByDate(DateTime date)
        {
            int part = GetQuarterPart(date);
            var start = new DateTime(date.Year, part * 3 + 1, 1);
            var end = start.AddMonths(3).AddDays(-1);
            return new Quarter
            {
                Year = date.Year,
                StartDate = start,
                EndDate = end,
                QuarterName = string.Format("{0} квартал {1} г. ({2:dd.MM.yyyy} - {3:dd.MM.yyyy})", part + 1, date.Year, start, end)
            };
        }

        public static List<Quarter> GetQuartersForYear(int year)
        {
            return Enumerable.Range(0, 4).Select(i => GetQuarterByDate(new DateTime(year, i * 3 + 1, 1))).ToList();
        }

        /// <summary>The quarters of the date's year that began on or before the date.</summary>
        public static List<Quarter> GetPastQuartersForCurrentDate(this DateTime date)
        {
            return GetQuartersForYear(date.Year).Where(q => q.StartDate <= date).ToList();
        }

        /// <summary>True from fourteen days before the given date (a period's end) on.</summary>
        public static bool IsDeadline(this DateTime date)
        {
            return DateTime.Now >= date.AddDays(-14);
        }
    }
}
