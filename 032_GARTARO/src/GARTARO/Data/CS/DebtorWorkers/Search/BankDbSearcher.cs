/*
 * Looks up banks in the database through BankBO and hands back every match at once as a single
 * List, which BankSearch unpacks because a List of Bank is also an IEnumerable of objects.
 */
using GARTARO.Data.CS.DebtorWorkers.BO;
using GARTARO.Data.CS.DebtorWorkers.Models;
using OBVEVO.Data;
using OBVEVO.SharpUtils.AsyncSearch;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class BankDbSearcher : ISearcher
    {
        /// <summary>
        /// This initializer runs before either constructor body, so the overload taking a
        /// connection first builds a BankBO on the global connection and then replaces it.
        /// </summary>
        private BankBO _bankBO = new BankBO(DB.g_Connection);

        public BankDbSearcher()
        {

        }

        public BankDbSearcher(IDbConnection connection)
        {
            _bankBO = new BankBO(connection);
        }

        public void Dispose()
        {
        }

        public IEnumerable Find(dynamic Conditions)
        {

            var matches = GetDbBanks(Conditions.ToString());
            yield return matches;

        }

        private List<Bank> GetDbBanks(string term)
        {
            return _bankBO.FindByTerm(term).ToList();
        }
    }
}
