using System;
using System.Collections.Generic;
using System.Globalization;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Запрос для создания сообщений, критерии выбора кредиторов
    /// </summary>
    public class QueryCreditorClaim
    {
        /// <summary>
        /// выбранная процедура
        /// </summary>
        public ManagerProcedureInfo ManagerProcedureInfo { get; set; }

        /// <summary>
        /// строка запроса
        /// </summary>
        public string QueryText { get; set; }

        /// <summary>
        /// дата запроса (null если строка не является датой)
        /// </summary>
        public DateTime? DateQuery
        {
            // Only exact dd.MM.yyyy is accepted, for example "05.03.2021", while "5.3.2021" gives
            // null. Separators are parsed using the current culture. The value is recomputed on
            // every read.
            get =>
                !string.IsNullOrEmpty(QueryText)
                && DateTime.TryParseExact(QueryText, "dd.MM.yyyy", CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, out DateTime date)
                    ? (DateTime?)date
                    : null;
        }
        /// <summary>
        /// идентификаторы требований которые необходимо исключить (идентификаторы групп)
        /// </summary>
        public IEnumerable<Guid> ExcludeClaimIds { get; set; }
    }
}
