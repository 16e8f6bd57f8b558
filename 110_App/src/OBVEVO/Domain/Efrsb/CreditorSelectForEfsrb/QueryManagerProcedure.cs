using System;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Запрос для выбора процедур арбитражного управляющего
    /// </summary>
    public class QueryManagerProcedure
    {
        /// <summary>
        /// идентификатор арбитражного управляющего
        /// </summary>
        public Guid? ManagerId { get; set; }

        /// <summary>
        /// строка запроса
        /// </summary>
        public string QueryText { get; set; }
    }
}
