/*
 * Holds the fixed document display names, formats a short personal name from its parts, and
 * deep-copies objects by a JSON round trip.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace qualavik.obledor.Helpers
{
    internal static class StringHelper
    {
        internal const string COURT_DOC_NAME = "Судебный_акт";
        internal const string AGREEMENT_DOC_NAME = "Заявление_на_счет_РД";

        /// <summary>
        /// A blank surname or first name throws ArgumentException, while a blank middle name is
        /// simply omitted. For example, ("Petrov", "Ivan", "Sergeevich") gives "Petrov I. S.", and
        /// ("Petrov", "Ivan", "") gives "Petrov I."; the surname is not trimmed.
        /// </summary>
        internal static string GetShortName(string lastName, string firstName, string middleName)
        {
            var result = new List<string>();
            if (string.IsNullOrWhiteSpace(lastName))
                throw new ArgumentException("Фамилия обязательна для заполнения!", nameof(lastName));
            result.Add(lastName);
            if (string.IsNullOrWhiteSpace(firstName))
                throw new ArgumentException("Имя обязательно для заполнения!", nameof(firstName));
            result.Add($"{firstName.Trim().Substring(0, 1)}.");
            if (!string.IsNullOrWhiteSpace(middleName))
                result.Add($"{middleName.Trim().Substring(0, 1)}.");
            return string.Join(" ", result);
        }

        /// <summary>
        /// A null input yields a new empty T. Only the members Json.NET serializes by default are
        /// carried into the copy.
        /// </summary>
        internal static T Copy<T>(this T model) where T : class, new()
        {
            if (model == null)
                return new T();
            return JsonConvert.DeserializeObject<T>(JsonConvert.SerializeObject(model));
        }
    }
}
