using System;
using System.Collections.Generic;
using OBVEVO.Domain.CreditorMeetings;

namespace GARTARO.CreditorMeetings.Core.Interfaces
{
    /// <summary>
    /// Creditors' representatives as the meeting pages of the program register, list, change and remove them.
    /// </summary>
    public interface ICreditorRepresentativeController
    {
        CreditorRepresentativeRegister CreateRepresentative(CreditorRepresentativeRegister representative, Guid debtorId, Guid manProcId);
        IList<CreditorRepresentative> GetByDebtorIdByCreditorContactId(Guid debtorId, Guid creditorContactId);
        bool UpdateRepresentative(CreditorRepresentative cr);
        bool DeleteRepresentativeById(Guid representativeId);
    }
}
