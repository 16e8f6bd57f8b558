/*
 * Converts DocumentOnInproductionProcedure values to Russian words and back, keeping a lowercase
 * and a capitalised constant for each value. GetText picks a form by flag; GetValue lowercases its
 * input before matching, so either form produced by GetText maps back to the same enum value.
 */
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    public static class DocumentOnInproductionProcedureHelper
    {
        private const string AFOREMENTION_TEXT = "вышеупомянутое";

        private const string AFOREMENTION_TEXT_FIRST_UPPER = "Вышеупомянутое";

        private const string SOLUTION_TEXT = "решение";

        private const string SOLUTION_TEXT_FIRST_UPPER = "Решение";

        private const string DEFINITION_TEXT = "определение";

        private const string DEFINITION_TEXT_FIRST_UPPER = "Определение";

        private const string RESOLUTION_TEXT = "постановление";

        private const string RESOLUTION_TEXT_FIRST_UPPER = "Постановление";


        /// <summary>
        /// Defaults to the capitalised form; any value outside the four handled cases, such as an
        /// integer cast to the enum, throws NotImplementedException.
        /// </summary>
        public static string GetText(this DocumentOnInproductionProcedure val, bool isFirstCharUpper = true)
        {
            switch (val)
            {
                case DocumentOnInproductionProcedure.Aforemention:
                    return isFirstCharUpper ? AFOREMENTION_TEXT_FIRST_UPPER : AFOREMENTION_TEXT;
                case DocumentOnInproductionProcedure.Solution:
                    return isFirstCharUpper ? SOLUTION_TEXT_FIRST_UPPER : SOLUTION_TEXT;
                case DocumentOnInproductionProcedure.Definition:
                    return isFirstCharUpper ? DEFINITION_TEXT_FIRST_UPPER : DEFINITION_TEXT;
                case DocumentOnInproductionProcedure.Resolution:
                    return isFirstCharUpper ? RESOLUTION_TEXT_FIRST_UPPER : RESOLUTION_TEXT;
                default:
                    throw new NotImplementedException("Данный тип перечисления DocumentOnInproductionProcedure не реализован!");
            }
        }
        /// <summary>
        /// Null or empty text throws ArgumentNullException before any matching.
        /// </summary>
        public static DocumentOnInproductionProcedure GetValue(string text)
        {
            if (String.IsNullOrEmpty(text))
            {
                throw new ArgumentNullException("Параметр text не может быть null или string.Empty!");
            }
            // ToLower uses the current culture and makes matching case-insensitive, but no
            // trimming happens: "Решение" becomes "решение" and yields Solution, while " решение"
            // with a leading space reaches the default branch and throws NotImplementedException.
            switch (text.ToLower())
            {
                case AFOREMENTION_TEXT:
                    return DocumentOnInproductionProcedure.Aforemention;
                case SOLUTION_TEXT:
                    return DocumentOnInproductionProcedure.Solution;
                case DEFINITION_TEXT:
                    return DocumentOnInproductionProcedure.Definition;
                case RESOLUTION_TEXT:
                    return DocumentOnInproductionProcedure.Resolution;
                default:
                    throw new NotImplementedException("Нет значения для сопоставления с перечислением DocumentOnInproductionProcedure!");
            }
        }        
    }
}
