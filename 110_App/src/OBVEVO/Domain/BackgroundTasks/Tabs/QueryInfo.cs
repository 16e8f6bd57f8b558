using System.Collections.Generic;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Интересующая информация о фильтре, элментах вкладки, и выбранном вкладочном элементе
    /// </summary>
    /// <typeparam name="TItem">Тип элемента</typeparam>
    /// <typeparam name="TFilter">Тип модели фильтра</typeparam>
    public class QueryInfo<TItem, TFilter> where TFilter : new()
    {
        /// <summary>
        /// Фильтр
        /// </summary>
        public TFilter FilterModel { get; set; } = new TFilter();

        /// <summary>
        /// Кол-во элементов всего в заданном фильтре
        /// - без учёта limit / offset
        /// </summary>
        public long ItemsTotalCount { get; set; }
              
        /// <summary>
        /// Список вкладочных элементов
        /// </summary>
        public List<TItem> TabItems { get; set; }

        /// <summary>
        /// Выбранный вкладочный элемент
        /// </summary>
        public TItem SelectedTabItem { get; set; }
    }
}
