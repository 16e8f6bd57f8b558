/*
 * Wraps a mass-payment repository to read claims, merge grouped claims into one row, sort them for
 * payment, and save a repayment after checking it against each claim's remaining balance. Every
 * operation goes through the repository, which the first constructor builds from the connection
 * and the others receive ready made. Claims returned by the repository are modified in place while
 * merging.
 */
using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.MassPayment;
using System.Linq;
using AmaCore;
using App.Browsing;
using App.Resources;


namespace App.DocumentScanning
{
    /// <summary>
    /// Сервис массовой выплаты
    /// </summary>
    public class MassRepaymentService
    {
        private readonly IDbConnection connection;
        private readonly IMassPaymentService repository;
        private readonly Guid groupId;

        public MassRepaymentService(IDbConnection conn, Guid projectGroupId)
        {
            connection = conn;
            groupId = projectGroupId;
            repository = new MassPaymentRepository(connection);
        }

        public MassRepaymentService(IMassPaymentService massPaymentRepository, IDbConnection conn, Guid projectGroupId)
        {
            connection = conn;
            groupId = projectGroupId;
            repository = massPaymentRepository;
        }

        public MassRepaymentService(IMassPaymentService massPaymentRepository, Guid projectGroupId)
        {
            groupId = projectGroupId;
            repository = massPaymentRepository;
        }

        public decimal GetTotalClaimRest(Guid projectGroupId)
        {
            return repository.GetPaymentTotal(projectGroupId);
        }

        /// <summary>
        /// Получить список требований для выплат
        /// </summary>
        public IEnumerable<MassPaymentClaimInfo> GetSortedMergedClaims(Guid projectGroupId)
        {
            // Claims that share a ClaimGroupId collapse into the first one met. Creditor names are
            // joined with ", ", and the paid amounts (ClaimSum minus ClaimRest) of all members are
            // summed and taken off that first claim's ClaimSum. Example: members with sum 100/rest
            // 60 and sum 100/rest 80 have paid 40 and 20, so the merged row gets a rest of 100 -
            // 60 = 40.
            var claims = repository.GetPaymentClaims(projectGroupId);
            var claimGroupUids = new List<Guid>();
            var result = new List<MassPaymentClaimInfo>();
            foreach (var claim in claims)
            {
                var sCreditors = string.Empty;
                if (claim.ClaimGroupId.HasValue)
                {
                    var guid = claim.ClaimGroupId;
                    // Later members of a group that is already merged are skipped, so each group
                    // appears only once in the result.
                    if (claimGroupUids.FindIndex(uid => uid == guid.Value) != -1)
                    {
                        continue;
                    }
                    claimGroupUids.Add(guid.Value);
                    decimal sClaimRest = 0;
                    foreach (var claimFromGroup in claims.Where(c => c.ClaimGroupId == guid))
                    {
                        if (string.IsNullOrEmpty(sCreditors))
                        {
                            sCreditors = TextUtils.ExpandAbbreviations(claimFromGroup.CreditorName);
                        }
                        else
                        {
                            sCreditors = $"{sCreditors}, {TextUtils.ExpandAbbreviations(claimFromGroup.CreditorName)}";
                        }
                        sClaimRest += claimFromGroup.ClaimSum-claimFromGroup.ClaimRest;
                    }
                    claim.CreditorName = sCreditors;
                    claim.ClaimRest = claim.ClaimSum - sClaimRest;
                }
                else
                {
                    claim.CreditorName = TextUtils.ExpandAbbreviations(claim.CreditorName);
                }
                result.Add(claim);
            }

            // Rows with a rest of 0 or less are dropped. The remaining rows are ordered with
            // current claims first, then by queue, part, claim date, presence of a claim date,
            // date in and creditor name. The result is a deferred query over the list built above.
            return result
                    .Where(p => p.ClaimRest > 0.0M)
                    .OrderByDescending(p => p.IsCurrent)
                    .ThenBy(p => p.ClaimQueue)
                    .ThenBy(p => p.ClaimPart)
                    .ThenBy(p => p.ClaimDateVal)
                    .ThenByDescending(p => !p.ClaimDateVal.HasValue)
                    .ThenBy(p => p.DateInVal)
                    .ThenBy(p => p.CreditorName);
        }

        public void SaveRepayment(MassRepaymentInfo massRepayment, Guid projectGroupId)
        {
            // Only claims that are not excluded and have a positive planned amount are kept, and
            // this filtered list replaces the caller's Claims collection.
            massRepayment.Claims = massRepayment
                .Claims
                .Where(p => !p.DontTakeInMassRepayment && p.WillBeRepaid.HasValue && p.WillBeRepaid.Value > 0.00M)
                .ToList();

            // Every kept claim is checked before ApplyRepayment runs. A single overpayment, for
            // example 60 against a rest of 50, throws, and nothing is passed to the repository.
            foreach (var claim in massRepayment.Claims)
            {
                var repayment = claim.WillBeRepaid ?? 0.00M;
                if ((claim.ClaimRest - repayment) < 0.00M)
                {
                    throw new InvalidOperationException(StringTable.CJm());
                }
            }

            repository.ApplyRepayment(massRepayment, projectGroupId);
        }

        public bool HasRepayment(Guid id)
        {
            return repository.IsPaymentApplied(id,null);
        }
    }
}
