using System;
using GARTARO.Domain;

namespace GARTARO.Data.CS.MassPayment.Model
{
    /// <summary>
    /// An accounting group (Account row) of a procedure, as the mass repayment looks for the one the
    /// repayments are spent from (MassPaymentDao.GetAccountGroups).
    /// </summary>
    public class AccountGroup
    {
        public Guid AccountGroupId { get; set; }

        public Guid ManProcId { get; set; }

        public string Name { get; set; }

        public AccountingGroupsEnum AccountType { get; set; }
    }
}
