/*
 * Wraps the mass-payment data-access object. Sums and the builder check pass straight through. Raw
 * claims become a list in which each claim group appears once, with joined creditor names and a
 * pooled rest. Repayment amounts are checked before they are handed to the DAO for saving. Every
 * read and write goes through the dao field, which the constructors either build from a connection
 * or take as given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using OBVEVO.Common;
using OBVEVO.Domain.MassPayment;

namespace GARTARO.Data.CS
{
    public class MassPaymentBO
    {
        private readonly System.Data.IDbConnection _connection;
        private readonly IMassPaymentDAO dao;
        private readonly Guid _manProcId;

        /// <summary>
        /// Builds the concrete DAO on the given connection; the last constructor takes an injected
        /// DAO and leaves _connection unset.
        /// </summary>
        public MassPaymentBO(System.Data.IDbConnection connection, System.Guid manProcId)
        {
            _connection = connection;
            _manProcId = manProcId;
            dao = new GARTARO.Data.CS.MassPaymentDao(_connection);
        }

        public MassPaymentBO(IMassPaymentDAO dao, System.Data.IDbConnection connection, System.Guid manProcId)
        {
            _connection = connection;
            _manProcId = manProcId;
            this.dao = dao;
        }

        public MassPaymentBO(IMassPaymentDAO dao, System.Guid manProcId)
        {
            _manProcId = manProcId;
            this.dao = dao;
        }

        public decimal GetUnPaidClaimSum(Guid manprocId)
        {
            return dao.GetTotalUnpaidClaimSum(manprocId);
        }

        public IEnumerable<MassPaymentClaimInfo> GetClaimsByCreditors(Guid manprocId)
        {
            var items = dao.GetClaims(manprocId);

            // Group ids already emitted, so each group contributes only its first claim to the
            // result.
            var groups = new List<Guid>();

            var resultItems = new List<MassPaymentClaimInfo>();
            foreach (var item in items)
            {
                string creditorNames = string.Empty;
                if (item.ClaimGroupId != null)
                {
                    var groupId = item.ClaimGroupId;
                    if (groups.FindIndex(g => g == groupId) != -1)
                        continue;
                    groups.Add(groupId.Value);
                    decimal sum = 0;
                    // Example: two grouped claims with sums 1000 and 1000 and rests 600 and 900
                    // give sum = 400 + 100 = 500 repaid, and names joined as "A, B".
                    foreach (var groupItem in items.Where(g => g.ClaimGroupId == groupId))
                    {
                        if (string.IsNullOrEmpty(creditorNames))
                            creditorNames = StringUtils.GetOrganizationShortName(groupItem.CreditorName);
                        else
                            creditorNames = string.Format("{0}, {1}", creditorNames, StringUtils.GetOrganizationShortName(groupItem.CreditorName));
                        sum += groupItem.ClaimSum - groupItem.ClaimRest;
                    }
                    item.CreditorName = creditorNames;
                    // The kept claim's rest becomes its own ClaimSum minus everything repaid
                    // across the group: 1000 - 500 = 500 in the example above.
                    item.ClaimRest = item.ClaimSum - sum;
                }
                else
                {
                    item.CreditorName = StringUtils.GetOrganizationShortName(item.CreditorName);
                }
                resultItems.Add(item);
            }

            // Rows with a rest of zero or less are dropped; the others sort by IsCurrent
            // descending, then queue, part, claim date, entry date and creditor name.
            return resultItems.Where(r => r.ClaimRest > 0M).OrderByDescending(r => r.IsCurrent)
                .ThenBy(r => r.ClaimQueue)
                .ThenBy(r => r.ClaimPart)
                .ThenBy(r => r.ClaimDateVal)
                .ThenByDescending(r => r.ClaimDateVal == null)
                .ThenBy(r => r.DateInVal)
                .ThenBy(r => r.CreditorName);
        }

        public void AddClaimPayments(MassRepaymentInfo massRepaymentInfo, Guid manprocId)
        {
            // Replaces the caller's Claims list with only the included claims that have a positive
            // amount, so excluded claims are neither checked nor saved.
            massRepaymentInfo.Claims = massRepaymentInfo.Claims
                                        .Where(i => !i.DontTakeInMassRepayment && i.WillBeRepaid.HasValue 
                                        && i.WillBeRepaid.Value > 0M).ToList();
            foreach (var claim in massRepaymentInfo.Claims)
            {
                var willBeRepaid = claim.WillBeRepaid ?? 0M;

                // An amount above the rest aborts the whole batch before the DAO is called: a rest
                // of 100 with 150 to repay gives -50 and throws, while exactly 100 passes.
                if (claim.ClaimRest - willBeRepaid < 0)
                    throw new InvalidOperationException("Сумма погашения по требованию не может быть больше чем сумма, которую требуется погасить");
            }
            dao.AddClaimPayments(massRepaymentInfo, manprocId);
        }

        public bool IsBuilder(Guid manprocId)
        {
            return dao.IsBuilder(manprocId);
        }
    }
}
