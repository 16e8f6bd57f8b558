namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    /// <summary>
    /// Раздел "Требования кредиторов, получаемые УК: &lt;Фонд&gt;" - фильтр
    /// </summary>
    public enum ReceivingCreditorDemandFilterType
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
        Published
    }
}
