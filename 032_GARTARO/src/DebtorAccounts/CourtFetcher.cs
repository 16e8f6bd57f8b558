/*
 * Fetches court records changed since a given timestamp from a remote client built from a URL, and
 * maps each record to a Court with CourtMapper. A null reply from the client gives an empty
 * sequence, not null.
 */
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.CourtContact.Mapping;
using GARTARO.Data.CS.CourtContact.Model;

namespace DebtorAccounts
{
    class CourtFetcher
    {
        readonly gartaro.valvinia.rras.Client client;

        public CourtFetcher(string url)
        {
            this.client = new gartaro.valvinia.rras.Client(url);
        }

        public IEnumerable<Court> GetCourts(int timestamp)
        {
            gartaro.valvinia.rras.Арбитражный_суд[] changes = this.client.Загрузить_изменения_арбитражных_судов(timestamp, 200);
            if (changes != null)
            {
                // Select is lazy, so CourtMapper.Map runs only when the caller enumerates the
                // result, and runs again on each enumeration.
                return changes.Select(CourtMapper.Map);
            }
            return Enumerable.Empty<Court>();
        }
    }
}
