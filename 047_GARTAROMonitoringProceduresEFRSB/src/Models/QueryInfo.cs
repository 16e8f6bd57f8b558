using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель запроса
    /// </summary>
    public class QueryInfo
    {
        /// <summary>
        /// Количество записей удовлетворяющим условиям поиска из таблицы
        /// </summary>
        public long ItemsTotalCount { get; set; }
        
        /// <summary>
        /// Работа с коллекцией объектов вкладки
        /// </summary>
        public List<TabItemInfo> TabItems { get; set; }
        
        /// <summary>
        /// Выделенный объект вкладки
        /// </summary>
        public TabItemInfo SelectedTabItem { get; set; }
        
        /// <summary>
        /// Фильтры
        /// </summary>
        public FilterModel FilterModel { get; set; } = new FilterModel();
        
        /// <summary>
        /// Сортировка
        /// </summary>
        public SortModel SortModel { get; set; } = new SortModel();
    }
}
