/*
 * Converts DocumentOnInproductionProcedure values to Russian document-type words and back. GetText
 * picks the lowercase or capitalized constant for a value. GetValue lowercases its input and
 * matches it against the lowercase constants only, so text produced by GetText in either form
 * parses back to the same value.
 */
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    public static class DocumentOnInproductionProcedureHelper
    { 
        const string AFOREMENTIONED_TXT = "вышеупомянутое";
        const string AFOREMENTIONED_CAPITAL_TXT = "Вышеупомянутое";
        const string SOLUTION_TXT = "решение";
        const string SOLUTION_CAPITAL_TXT = "Решение";
        const string DEFINITION_TXT = "определение";
        const string DEFINITION_CAPITAL_TXT = "Определение";
        const string RESOLUTION_TXT = "постановление";
        const string RESOLUTION_CAPITAL_TXT = "Постановление";

        /// <summary>
        /// Extension method whose isFirstCharUpper defaults to true, so a bare call returns the
        /// capitalized form. Any enum value outside the four mapped members, such as a number cast
        /// to the enum, throws NotImplementedException.
        /// </summary>
        public static string GetText(this DocumentOnInproductionProcedure val, bool isFirstCharUpper = true)
        {
            switch (val)
            {
                case DocumentOnInproductionProcedure.Aforemention: return isFirstCharUpper ? AFOREMENTIONED_CAPITAL_TXT : AFOREMENTIONED_TXT;
                case DocumentOnInproductionProcedure.Solution: return isFirstCharUpper ? SOLUTION_CAPITAL_TXT : SOLUTION_TXT;
                case DocumentOnInproductionProcedure.Definition: return isFirstCharUpper ? DEFINITION_CAPITAL_TXT : DEFINITION_TXT;
                case DocumentOnInproductionProcedure.Resolution: return isFirstCharUpper ? RESOLUTION_CAPITAL_TXT : RESOLUTION_TXT;
                default: throw new NotImplementedException("Данный тип перечисления DocumentOnInproductionProcedure не реализован!");
            }
        }

        public static DocumentOnInproductionProcedure GetValue(string text)
        {
            if (string.IsNullOrEmpty(text))
                throw new ArgumentNullException("Параметр text не может быть null или string.Empty!");

            // The case labels are only the lowercase constants, so the input is lowered first:
            // "Решение" becomes "решение" and yields Solution. Surrounding spaces are not trimmed,
            // so " решение" falls to the default branch and throws.
            switch (text.ToLower())
            {
                case AFOREMENTIONED_TXT: return DocumentOnInproductionProcedure.Aforemention;
                case SOLUTION_TXT: return DocumentOnInproductionProcedure.Solution;
                case DEFINITION_TXT: return DocumentOnInproductionProcedure.Definition;
                case RESOLUTION_TXT: return DocumentOnInproductionProcedure.Resolution;
                default: throw new NotImplementedException("Нет значения для сопоставления с перечислением DocumentOnInproductionProcedure!");
            }
        }
    }
}
