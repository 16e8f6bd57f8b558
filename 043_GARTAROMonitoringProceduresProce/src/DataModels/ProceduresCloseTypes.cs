namespace GARTARO.MonitoringProcedures.ProcedureList.DataModels {
    /// <summary>
    /// Отношение процедуры к типу "Закрытой" процедуры.
    /// </summary>
    public enum ProceduresCloseTypes : short {
        /// <summary>
        /// Все
        /// </summary>
        All = 0,

        /// <summary>
        /// Только открытые
        /// </summary>
        OnlyOpen = 1,

        /// <summary>
        /// Только закрытые
        /// </summary>
        OnlyClosed = 2,
    }
}
