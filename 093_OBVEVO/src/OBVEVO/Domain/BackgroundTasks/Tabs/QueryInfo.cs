using System.Collections.Generic;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Модель данных с вкладками журнала.
    /// </summary> 
    public class QueryInfo<TItem, TFilter> where TFilter: new()
    {
        /// <summary>
        /// Общее кол-во записей.
        /// </summary>
        public long ItemsTotalCount { get; set; }

        /// <summary>
        /// Возвращает данные по фильтру.
        /// </summary>
        public List<TItem> TabItems { get; set; }

        /// <summary>
        /// Возвращает выбранной задачи.
        /// </summary>
        public TItem SelectedTabItem { get; set; }

        /// <summary>
        /// Фильтр вкладки.
        /// </summary>
        public TFilter FilterModel { get; set; }

        /// <summary>
        /// Обязательно заполняем FilterModel.
        /// </summary>
        public QueryInfo()
        {
            // The constructor fills FilterModel, so callers can set Limit or Offset without a null
            // check; the new() constraint is what allows this.
            FilterModel = new TFilter();
        }
    }
}
