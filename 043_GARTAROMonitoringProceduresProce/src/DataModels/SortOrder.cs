namespace GARTARO.MonitoringProcedures.ProcedureList.DataModels {

    /// <summary>
    /// For sorting
    /// </summary>
    public enum SortOrder {
        /// <summary>
        /// First member, so default value zero means no sorting is applied.
        /// </summary>
        None,
        Ascending,
        Descending
    }
}
