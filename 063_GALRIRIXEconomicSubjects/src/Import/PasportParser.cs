namespace GALRIRIX.Economic.Subjects.Import
{
    using System.Text.RegularExpressions;

    /// <summary>
    /// Представляет парсер сырых данных для корректного разделения информации о паспорте.
    /// </summary>
    public class PasportParser
    {
        /// <summary>
        /// Серия паспорта.
        /// </summary>
        /// <param name="txt">Сырой текст.</param>
        /// <returns>Возвращает серию паспорта.</returns>
        public static Match Series(string txt)
        {
            // Matches the first four digits in a row, which may be written as two two-digit
            // groups separated by a space.
            return Regex.Match(txt, @"(\d{2} ?\d{2})");
        }

        /// <summary>
        /// Номер паспорта.
        /// </summary>
        /// <param name="txt">Сырой текст.</param>
        /// <returns>Возвращает номер паспорта.</returns>
        public static Match Number(string txt)
        {
            // Takes the first six digits that end a run of digits, so digits written together,
            // as in "4510123456", give "123456". If nothing matches, Success is false.
            return Regex.Match(txt, @"(\d{6})(?!\d)");
        }

        /// <summary>
        /// Кем выдан.
        /// </summary>
        /// <param name="txt">Сырой текст.</param>
        /// <returns>Возвращает "кем выдан" паспорта.</returns>
        public static Match WhoIssued(string txt)
        {
            // Runs from "выдан" in any case to the end of that line, because . does not cross a
            // newline.
            return Regex.Match(txt, @"(выдан.*)", RegexOptions.IgnoreCase);
        }
    }
}
