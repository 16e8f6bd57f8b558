/*
 * Extension helpers for preparing report validation: they append validation entries to a list
 * while skipping nulls, parse date strings with a fallback, join text with commas, and classify a
 * report model by its procedure type. The collection overload passes each item through the
 * single-item overload, so nulls inside a sequence are skipped too.
 */
using GARTARO.ReportPreviewPersonal.Models.ValidationReport;
using System;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Controllers
{
    /// <summary>
    /// Расширения для валидации данных отчета перед его отображением
    /// </summary>
    public static class ValidationReportDataExtension
    {
        /// <summary>
        /// Добавление данных валидации в список
        /// </summary>
        public static void AddValidationData(this List<ReportValidationInfo> validations, ReportValidationInfo validationData)
        {
            // A null entry is ignored rather than added.
            if (validationData == null)
                return;

            validations.Add(validationData);
        }

        /// <summary>
        /// Добавление данных валидации в список
        /// </summary>
        public static void AddValidationData(this List<ReportValidationInfo> validations, IEnumerable<ReportValidationInfo> validationData)
        {
            if (validationData == null)
                return;

            // Each item goes through the single-item overload, so null elements are dropped as
            // well.
            foreach (var validation in validationData)
                validations.AddValidationData(validation);
        }

        public static DateTime? GetDateTimeOrDateNow(this string dateStr)
        {
            // Null, empty or unparseable text yields the current local time, so the result is
            // never null despite the nullable type.
            return DateTime.TryParse(dateStr, out var result) ? result : DateTime.Now;
        }

        public static DateTime? GetDateTimeNullable(this string dateStr)
        {
            if (string.IsNullOrEmpty(dateStr))
                return null;

            // Text that TryParse rejects also gives null.
            return DateTime.TryParse(dateStr, out var result) ? result : (DateTime?)null;
        }

        public static string GetTextSeparatedByCommas(this string originalText, string addedText)
        {
            // The separator is added only after existing text: "" plus "a" gives "a", then "a"
            // plus "b" gives "a, b".
            if (originalText.Length > 0)
                originalText += ", ";

            return originalText += addedText;
        }

        public static bool IsRI(this Report.Информация_для_отчета_АУ reportModel)
        {
            // A null model or null procedure type yields false.
            return reportModel?.Тип_процедуры?.ToLower() == "реализация имущества";
        }

        public static bool IsUD(this Report.Информация_для_отчета_АУ reportModel)
        {
            return reportModel?.Тип_процедуры?.ToLower() == "умерший должник";
        }

        public static bool IsRD(this Report.Информация_для_отчета_АУ reportModel)
        {
            return reportModel?.Тип_процедуры?.ToLower() == "реструктуризация долгов";
        }

        public static bool IsRIOrUD(this Report.Информация_для_отчета_АУ reportModel)
        {
            return reportModel.IsRI() || reportModel.IsUD();
        }
    }
}
