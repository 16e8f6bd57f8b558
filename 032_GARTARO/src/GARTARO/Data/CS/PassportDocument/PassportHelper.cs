/*
 * Fills an existing PassportInfo from a contact row and returns the same instance, so the call can
 * be chained. The free-text passport_given field is split into an issue date, a code of the form
 * ddd-ddd and whatever issuer text remains. Birth date, series and number are copied across as
 * they are.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Domain.PassportDocument;

namespace GARTARO.Data.CS.PassportDocument
{
    public static class PassportHelper
    {
        public static PassportInfo FillByContact(this PassportInfo passport, ContactDS.ContactRow contactRow)
        {
            var data = string.Empty;
            if (!contactRow.Ispassport_givenNull() && !string.IsNullOrWhiteSpace(contactRow.passport_given))
            {
                data = Parser.GetData(contactRow.passport_given);
                // The date text is parsed with the ru-RU culture, so the day comes before the
                // month; if parsing fails, GivenDate keeps its prior value.
                if (!string.IsNullOrEmpty(data) && DateTime.TryParse(data, new CultureInfo("ru-RU"), DateTimeStyles.None, out var datetime))
                {
                    passport.GivenDate = datetime;
                }
                passport.GivenCode = Parser.GetTextEntry(contactRow.passport_given, @"\d{3}-\d{3}", RegexOptions.IgnoreCase);
                // GivenBy starts as the whole field, and then the date text and the code are cut
                // out of it.
                passport.GivenBy = contactRow.passport_given;
                if (!string.IsNullOrWhiteSpace(data))
                {
                    passport.GivenBy = passport.GivenBy.Replace(data, "").Trim();
                }
                if (!string.IsNullOrWhiteSpace(passport.GivenCode))
                {
                    passport.GivenBy = passport.GivenBy.Replace(passport.GivenCode, "").Trim();
                }
                if (!string.IsNullOrEmpty(passport.GivenBy))
                {
                    // Cutting out those parts can leave stray commas at either end; for example ",
                    // Dept 5 ," is reduced to "Dept 5".
                    while (passport.GivenBy.StartsWith(","))
                    {
                        passport.GivenBy = passport.GivenBy.Substring(1).Trim();
                    }
                    while (passport.GivenBy.EndsWith(","))
                    {
                        passport.GivenBy = passport.GivenBy.Substring(0, passport.GivenBy.Length - 1).Trim();
                    }
                }
            }
            if (!contactRow.Isdate_birthNull())
            {
                passport.BirthDate = contactRow.date_birth;
            }
            // A null series or number becomes an empty string, while a null birth date leaves
            // BirthDate untouched.
            passport.Serial = contactRow.Ispassport_seriesNull() ? string.Empty : contactRow.passport_series;
            passport.Number = contactRow.Ispassport_numberNull() ? string.Empty : contactRow.passport_number;

            return passport;
        }
    }
}
