namespace GARTARO.MonitoringProcedures.Main.Models
{
    /// <summary>
    /// Модель представления вкладки формы.
    /// </summary>
    class TabVM
    {
        /// <summary>
        /// Property names are lowercase because the JSON sent to the page uses them as keys.
        /// </summary>
        public string title { get; set; }
        public string frameName { get; set; }
        public string src { get; set; }
    }
}
