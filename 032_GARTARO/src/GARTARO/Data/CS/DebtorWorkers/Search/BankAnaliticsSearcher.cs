/*
 * Searches the external analytics contact API for banks and yields each found contact as its own
 * AnalyticsBank, so BankSearch receives them one at a time.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using OBVEVO.Analytics.API;
using OBVEVO.SharpUtils.AsyncSearch;
using System.Collections;
using System.Collections.Generic;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class BankAnaliticsSearcher : ISearcher
    {
        public void Dispose()
        {
        }

        /// <summary>
        /// This is an iterator, so the API call runs only when enumeration starts, with Conditions
        /// turned into a string as the search term.
        /// </summary>
        public IEnumerable Find(dynamic Conditions)
        {
            var analyticsClient = ContactAPI.Instance;
            var contacts = analyticsClient.SearchContragents(Conditions.ToString(), new SearchOptions()
            {
                KPP = "1",
                Street = "0",
                City = "0",
                Region = "0",
                Category = "bank"
            });

            foreach (var contact in contacts)
            {
                var match = new AnalyticsBank(contact);
                yield return match;
            }
        }
    }
}
