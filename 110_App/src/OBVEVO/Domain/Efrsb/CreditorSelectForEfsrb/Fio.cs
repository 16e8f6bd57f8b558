/*
 * Builds display forms of a person's name from separate last, first and middle name parts.
 * ShortName and FullName are recomputed from the current parts on every read, and ContactInfo uses
 * them as fallbacks.
 */
using System;
using System.Text;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    public class Fio
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        public string LastName { get; set; }
        /// <summary>
        /// имя
        /// </summary>
        public string FirstName { get; set; }
        /// <summary>
        /// отчество
        /// </summary>
        public string MiddleName { get; set; }

        public string ShortName { get => GetShortName(); }

        public string FullName { get => GetFullName(); }

        /// <summary>
        /// Gives the trimmed last name plus first-letter initials: LastName "Ivanov", FirstName "
        /// Petr" and MiddleName "Sergeevich" give "Ivanov P. S.". A first or middle name that is
        /// only whitespace is skipped.
        /// </summary>
        public string GetShortName()
        {
            StringBuilder result = new StringBuilder();

            if (!string.IsNullOrEmpty(LastName))
            {
                result.AppendFormat($"{LastName?.Trim()}");
            }
            if (!string.IsNullOrWhiteSpace(FirstName))
            {
                result.Append($" {FirstName.Trim().Substring(0, 1)}.");
            }
            if (!string.IsNullOrWhiteSpace(MiddleName))
            {
                result.Append($" {MiddleName.Trim().Substring(0, 1)}.");
            }

            return result.ToString();
        }

        /// <summary>
        /// Joins the trimmed parts with single spaces. Unlike GetShortName, only null or empty
        /// parts are skipped.
        /// </summary>
        public string GetFullName()
        {
            StringBuilder result = new StringBuilder();
            if (!string.IsNullOrEmpty(LastName))
            {
                result.AppendFormat($"{LastName?.Trim()}");
            }
            if (!string.IsNullOrEmpty(FirstName))
            {
                result.Append($" {FirstName.Trim()}");
            }
            if (!string.IsNullOrEmpty(MiddleName))
            {
                result.Append($" {MiddleName.Trim()}");
            }
            return result.ToString();
        }
    }
}
