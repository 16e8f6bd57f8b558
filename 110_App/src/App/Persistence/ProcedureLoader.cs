/*
 * Loads a court procedure and its debtor from CourtRepository and joins them into one object. The
 * debtor is fetched by result.ManagerId() and the procedure by result.Id(), and the debtor is
 * attached to the procedure's Debtor property before it is returned. No transaction is passed to
 * either lookup.
 */
using System;
using System.Data;
using App.Dialogs2;
using Dialogs;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;

namespace App.Persistence
{
    public class ProcedureLoader : DbServiceBase
    {
        readonly CourtRepository courtRepository;

        public ProcedureLoader(IDbConnection connection)
            : base(connection)
        {
            courtRepository = new CourtRepository(connection);
        }

        public CourtProcedureInfo LoadProcedure(ProcedureResult result)
        {
            try
            {
                // Получить данные должника
                CourtDebtorInfo courtDebtorInfo = courtRepository.GetCourtDebtor(result.ManagerId());
                // Получить данные дела о банкроте
                CourtProcedureInfo courtProcedureInfo = courtRepository.GetCourtProcedure(result.Id());
                courtProcedureInfo.Debtor = courtDebtorInfo;
                return courtProcedureInfo;
            }
            catch (Exception x)
            {
                throw x;
            }
        }
    }
}
