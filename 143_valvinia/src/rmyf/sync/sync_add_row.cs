namespace valvinia.rmyf.sync
{
    /// <summary>
    /// Row_brief_info для формата передачи данных (несовместим, упрощён до плоского вида)
    /// </summary>
    public class row : valvinia.rmyf.bextract.row
    {
        /// <summary>
        /// Times are kept as strings in this flat transfer format, not parsed.
        /// </summary>
        public string TimeRequested;
        public string TimeReceived;
        public string TimeMarkedAsReceived;
        public string id_External;  // id из ФНП, по которому запрашивалась выписка
    }

    /// <summary>
    /// У row_ordered нет обязательного id_Extract
    /// </summary>
    public class row_ordered : row
    {
        /// <summary>
        /// Set only when ordering failed; otherwise id_External holds the order id.
        /// </summary>
        public string Ошибка; // если не получилось заказать - здесь причина
    }

    public class Response : valvinia.bend.Response
    {
        /// <summary>
        /// HTTP status as reported with the reply, kept next to the base response fields.
        /// </summary>
        public int httpcode; // http-код
        public string messageId; // messageId
    }
}
