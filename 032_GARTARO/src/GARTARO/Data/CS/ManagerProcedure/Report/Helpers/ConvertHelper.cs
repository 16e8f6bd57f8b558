/*
 * Turns report text into a nullable date, returning null instead of throwing for null, blank or
 * unparsable input; parsing follows the current culture.
 */
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
{
    public static class ConvertHelper
    {
        public static DateTime? ConvertStringToDate (string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return null;

            DateTime date;

            if (DateTime.TryParse(value, out date))
                return date;
            else
                return null;
        }
    }
}
