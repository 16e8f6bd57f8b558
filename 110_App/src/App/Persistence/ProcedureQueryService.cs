/*
 * Lookups against CourtRepository that wrap repository failures in an exception with a fixed
 * message, keeping the original as the inner exception. FindProcedureId passes its two keys
 * straight to the repository. HasAnyLink counts matches for the name and for the full name, each
 * paired with the same INN, and returns true if either count is non-zero.
 */
using System;
using System.Data;
using App.Dialogs2;

namespace App.Persistence
{
    public sealed class ProcedureQueryService : DbServiceBase
    {
        readonly CourtRepository courtRepository;

        public ProcedureQueryService(IDbConnection connection)
            : base(connection)
        {
            courtRepository = new CourtRepository(connection);
        }

        public Guid FindProcedureId(string firstKey, string secondKey)
        {
            try
            {
                return courtRepository.FindIdByKeys(firstKey, secondKey);
            }
            catch (Exception x)
            {
                throw new Exception("Невозможно получить код должника", x);
            }
        }

        public bool HasAnyLink(string name, string fullName, string inn)
        {
            try
            {
                bool flag = false;
                int num1 = courtRepository.CountMatches(name, inn);
                int num2 = courtRepository.CountMatches(fullName, inn);
                if (num1 == 0 & num2 == 0)
                    return flag;
                return true;
            }
            catch (Exception x)
            {
                throw new Exception("Невозможно получить информацию", x);
            }
        }
    }
}
