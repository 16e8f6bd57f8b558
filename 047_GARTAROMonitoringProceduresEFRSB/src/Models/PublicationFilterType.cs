namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Тип демонстрируемых публикаций
    /// </summary>
    public enum PublicationFilterType
    {
        /// <summary>
        /// No filter on publication state; it is the default value of the enum.
        /// </summary>
        None, 
        /// <summary>
        /// Не опубликованные
        /// </summary>
        NotPublished,

        /// <summary>
        /// Опубликованные
        /// </summary>
        Published
    }
}
