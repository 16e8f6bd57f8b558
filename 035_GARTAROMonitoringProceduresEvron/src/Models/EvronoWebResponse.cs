namespace GARTARO.MonitoringProcedures.Evrono.Models
{
    /// <summary>
    /// Ответ модуля "Мониторинг процедур" на запрос страницы АБЭДО.
    /// </summary>
    internal class EvronoWebResponse
    {
        /// <summary>
        /// Not copied into the web response; only the HTTP fields below reach the page.
        /// </summary>
        public bool Success { get; set; }
        public int StatusCode { get; set; }
        public string StatusText { get; set; }
        public string ContentType { get; set; }
        public string Content { get; set; }
        public string ContentDisposition { get; set; }
    }
}
