using System.Collections.Generic;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;

namespace GARTARO.Debtor.Seed.Interfaces
{
    public interface IRelativePropsBridge
    {
        /// <summary>
        /// Открытие формы редактирования адреса
        /// </summary>
        /// <param name="model">Модель адреса</param>
        Address EditAddress(Address model);

        /// <summary>
        /// Получить поисковую строку для estates-search-input
        /// </summary>
        string GetSearchOptions();

        /// <summary>
        /// The optional code narrows the query; null means no such filter.
        /// </summary>
        IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null);
    }
}
