/*
 * Finds banks by a search string from two sources, the local database through BankBO and a remote
 * client whose address comes from settings. It hands them to BaseSearcher as one sequence, with
 * local results first.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using GARTARO.Data.CS.DebtorWorkers.BO;
using GARTARO.Data.CS.DebtorWorkers.Models;
using gartaro.valvinia.rbnk;
using OBVEVO.Common;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class BankSearcher : BaseSearcher<string, Bank, BankResultArgs>
    {
        private BankBO _bankBO;
        private Client _client = new Client(OBVEVO.Common.Settings.Instance.RbnkLink);

        public BankSearcher(IDbConnection connection)
        {
            _bankBO = new BankBO(connection);
        }

        /// <summary>
        /// Checks the token before and after building the sequence and returns null if it was
        /// cancelled; a token cancelled before the task starts leaves the task canceled instead.
        /// </summary>
        public override Task<IEnumerable<Bank>> StartSearch(string term)
        {
            var cToken = _canceller.Token;
            return Task.Run(() =>
            {
                if (cToken.IsCancellationRequested)
                    return null;
                var results = SearchBanks(term);
                if (cToken.IsCancellationRequested)
                    return null;
                return results;
            }, cToken);
        }

        /// <summary>
        /// An iterator: nothing is queried until the caller enumerates it, and the remote search
        /// starts only after all local results have been read.
        /// </summary>
        private IEnumerable<Bank> SearchBanks(string term)
        {
            foreach (var bank in _bankBO.FindByTerm(term))
            {
                yield return bank;
            }

            foreach (var rbnkBank in _client.Найти_банки_по_строке_поиска(term).Select(t => MapRbnkToBank(t)))
            {
                yield return rbnkBank;
            }
        }

        /// <summary>
        /// Copies the remote record field by field into an RbnkBank; Region takes the record's
        /// Адрес value.
        /// </summary>
        private RbnkBank MapRbnkToBank(Кредитная_организация rbnkBank)
        {
            return new RbnkBank()
            {
                Name = rbnkBank.Наименование,
                BIK = rbnkBank.БИК,
                CorrespondentAccount = rbnkBank.Корреспондентский_счет,
                INN = rbnkBank.ИНН,
                OGRN = rbnkBank.ОГРН,
                KPP = rbnkBank.КПП,
                Region = rbnkBank.Адрес
            };
        }
    }
}
