using System;
using System.Collections.Generic;
using System.Globalization;

// ReSharper disable once CheckNamespace
namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Параметры запроса кредитора
    /// </summary>
    public class QueryCreditorClaim
    {
        /// <summary>
        /// Фильтр по РКУ
        /// </summary>
        private ManagerProcedureInfo _managerProcedureInfo;

        /// <summary>
        /// Текст для поиска
        /// </summary>
        private string _queryText;

        /// <summary>
        /// Идентификаторы исключений
        /// </summary>
        private IEnumerable<Guid> _excludeClaimIds;

        /// <summary>
        /// Фильтр по РКУ
        /// </summary>
        public ManagerProcedureInfo ManagerProcedureInfo
        {
            // May be null, since no default is assigned.
            get => _managerProcedureInfo; 
            set => _managerProcedureInfo = value;
        }

        /// <summary>
        /// Текст для поиска
        /// </summary>
        public string QueryText
        {
            // DateQuery reads this text as a date only when it exactly matches a two-digit day, a
            // two-digit month and a four-digit year separated by dots, in the current culture.
            // Text such as "5.3.2021" yields null.
            get => _queryText; 
            set => _queryText = value;
        }

        /// <summary>
        /// Идентификаторы исключений
        /// </summary>
        public IEnumerable<Guid> ExcludeClaimIds
        {
            // May be null, since nothing here gives it a default value.
            get => _excludeClaimIds; 
            set => _excludeClaimIds = value;
        }

        /// <summary>
        /// Получить искомую дату из фильра по никальному тексту
        /// </summary>
        public DateTime? DateQuery =>
            !string.IsNullOrEmpty(QueryText) 
            && DateTime.TryParseExact(QueryText, 
                "dd.MM.yyyy", 
                CultureInfo.CurrentCulture,
                DateTimeStyles.None, 
                out var queryDate)
                ? (DateTime?)queryDate
                : null;
    }
}
