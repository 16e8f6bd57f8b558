using System;

namespace DataAccess
{
    /// <summary>
    /// Параметры фильтра списка процедур имеющих право на объявления неактивными.
    /// </summary>
    internal class ProcedureListQuery
    {
        /// <summary>
        /// Смещение вьюхи.
        /// </summary>
        public int Offset { get; set; }

        /// <summary>
        /// Количество строчек в одной странице.
        /// </summary>
        public int Limit { get; set; }

        /// <summary>
        /// Id управляющего для поиска по его процедурам. 
        /// </summary>
        public Guid? ManagerId { get; set; }

        /// <summary>
        /// Сортировка наименования процедуры.
        /// </summary>
        public global::AccountCreation.SortDirection SortProcedureName { get; set; }

        /// <summary>
        /// Сортировка даты начала дела о банкротстве.
        /// </summary>
        public global::AccountCreation.SortDirection SortProcedureStartDate { get; set; }

        /// <summary>
        /// Сортировка даты закрытия дела АМР.
        /// </summary>
        public global::AccountCreation.SortDirection SortAmaProcedureCloseDate { get; set; }

        /// <summary>
        /// Сортировка даты перехода на учет АМР.
        /// </summary>
        public global::AccountCreation.SortDirection SortAmaProcedureSwitchDate { get; set; }
    }
}
