namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    /// <summary>
    /// Раздел "Реестр требований кредиторов: &lt;Фонд&gt;" - фильтр
    /// </summary>
    public enum CreditorsDemandRegisteredFilterType
    {
        /// <summary>
        /// Все
        /// </summary>
        None,

        /// <summary>
        /// Не опубликовано в КдО
        /// </summary>
        NotPublished,

        /// <summary>
        /// Опубликовано в КдО
        /// </summary>
        Published,

        /// <summary>
        /// Не включено во 2 выпуск ЭПВ
        /// </summary>
        NotIncluded
    }
}
