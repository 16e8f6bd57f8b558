using GARTARO.MonitoringProcedures.Seed.Models;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель фильтра
    /// </summary>
    public class FilterModel : BaseFilterModel
    {
        /// <summary>
        /// Поиск по строке 'Сокращенное наименование должника, процедура'
        /// </summary>
        public string ProcedureFilter { get; set; }
        
        /// <summary>
        /// Фильтр публикаций
        /// </summary>
        public PublicationFilterType PublicationFilter { get; set; }
    }
}
