using System;

// ReSharper disable once CheckNamespace
namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Параметры запроса данных по РКУ и должникам
    /// </summary>
    public class QueryManagerProcedure
    {
        /// <summary>
        /// ID арбитражного управляющего
        /// </summary>
        private Guid? _searchManId;

        /// <summary>
        /// Текст для поиска
        /// </summary>
        private string _queryText;

        /// <summary>
        /// ID арбитражного управляющего
        /// </summary>
        public Guid? ManagerId
        {
            // Nullable, so that "not set" can be told apart from Guid.Empty.
            get => _searchManId; 
            set => _searchManId = value;
        }

        /// <summary>
        /// Текст для поиска
        /// </summary>
        public string QueryText
        {
            // Plain search text with no parsing in this class.
            get => _queryText; 
            set => _queryText = value;
        }
    }
}
