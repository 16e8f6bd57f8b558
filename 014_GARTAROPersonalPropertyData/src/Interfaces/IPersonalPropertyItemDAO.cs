using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace GARTARO.PersonalProperty.Data.Interfaces
{
    /// <summary>
    /// Personal property items of a procedure (table ItemList, is_personal rows), as the core controllers use them.
    /// </summary>
    public interface IPersonalPropertyItemDAO
    {
        Guid Create(PersonalPropertyItem item, IDbTransaction tr, bool inMortgagee = false);
        IList<PersonalPropertyItem> GetByManProcId(Guid manProcId);
        IList<AccountItem> GetDebtorAccountsByManprocId(Guid manprocId);
        IList<PersonalPropertyItem> GetLivingWageByManProcId(Guid manProcId);
        int GetMaxItemNumber(Guid manProcId);
        bool Update(PersonalPropertyItem item, IDbTransaction tr, bool inMortgagee = false);
        void Delete(Guid itemId, IDbTransaction tr);
        void DeleteAllLinkedWithCreditorClaimByItemId(Guid itemId, IDbTransaction tr);
    }
}
