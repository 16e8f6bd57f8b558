using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.CreditorMeetings;

namespace GARTARO.CreditorMeetings.Data.Interfaces
{
    /// <summary>
    /// Creditors' representatives at meetings (table AssemblyRepresentative).
    /// </summary>
    public interface ICreditorRepresentativeDAO
    {
        Guid Create(CreditorRepresentative cr, IDbTransaction tr);
        IList<CreditorRepresentative> GetByDebtorIdByCreditorContactId(Guid debtorId, Guid creditorContactId);
        bool UpdateRepresentative(CreditorRepresentative cr, IDbTransaction tr);
        bool DeleteRepresentativeById(Guid representativeId, IDbTransaction tr);
    }
}
