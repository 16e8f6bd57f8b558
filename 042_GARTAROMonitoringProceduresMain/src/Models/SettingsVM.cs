namespace GARTARO.MonitoringProcedures.Main.Models
{
    /// <summary>
    /// Настройки формы мониторинга процедур.
    /// </summary>
    class SettingsVM
    {
        /// <summary>
        /// Константы
        /// </summary>
        public const string ALL = "all";
        /// <summary>
        /// These strings are the exact values exchanged with the page in showProcedures; changing
        /// one requires changing the page too.
        /// </summary>
        public const string ONLY_OPEN = "onlyOpen";
        public const string ONLY_CLOSED = "onlyClosed";

        /// <summary>
        /// Идентификатор арбитражного управляющего, по которому нужно фильтровать данные.
        /// </summary>
        public System.Guid? filterManagerId { get; set; }
        /// <summary>
        /// Идентификатор типа процедуры, по которому нужно фильтровать данные.
        /// </summary>
        public System.Guid? filterProcedureTypeId { get; set; }
        /// <summary>
        /// Процедуры, отображаемые в модуле.
        /// </summary>
        public string showProcedures { get; set; }
        /// <summary>
        /// Saved through the bridge on every settings update, even when unchanged.
        /// </summary>
        public string tabsPosition { get; set; }
    }
}
