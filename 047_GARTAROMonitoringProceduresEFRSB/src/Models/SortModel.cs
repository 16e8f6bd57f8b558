using GARTARO.MonitoringProcedures.Seed.Enums;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель сортировки
    /// </summary>
    public class SortModel
    {
        /// <summary>
        /// Сортировка по полю процедура
        /// </summary>
        public SortOrder ProcedureSort { get; set; }

        /// <summary>
        /// Сортировка по полю дата введения
        /// </summary>
        public SortOrder DateOfIntroductionSort { get; set; }

        /// <summary>
        /// Сортировка по полю публикации
        /// </summary>
        public SortOrder PublicationSort { get; set; }
    }
}
