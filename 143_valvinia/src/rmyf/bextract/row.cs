using System.Text;

namespace valvinia.rmyf.bextract
{
    /// <summary>
    /// Row_brief_info для формата передачи данных (несовместим, упрощён до плоского вида)
    /// </summary>
    public class row
    {
        public string id_BExtract;
        public string Должник;
        public string С_даты;
        public string По_дату;

        public string Номер_счёта;

        /// <summary>
        /// Prefers the text body; falls back to decoding the bytes as UTF-8, and gives null if both
        /// are null.
        /// </summary>
        public static string текст_выписки(dynamic row)
            => (row.Body)
            ??
            (row.Body_bytes != null ? Encoding.UTF8.GetString(row.Body_bytes) : null);

    }
}
