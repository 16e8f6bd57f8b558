/*
 * Builds claim-group, notification and voting member lists for a creditors' meeting from one
 * MeetingDataSet. Each public query gets the data set through GetCachedData. GetCachedData passes
 * the id's string form and the date to a one-minute SlidingCache, with LoadData on the injected
 * IDataSetLoader as the loader. GetClaimGroups turns claim shares held by other owners into
 * ClaimGroup records carrying the unpaid remainder. GetNotifyMembers lists every creditor with a
 * flag for live claims. GetVoteMembers walks each creditor's claims and emits up to two
 * CreditorMember entries with deposit and non-deposit sums.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using OBVEVO.Domain.CreditorMeetings.Member;
using System.Data;
using OBVEVO.Domain.CreditorMeetings.Claim;
using amod.rsks.seed;
using App.Messages;
using Reports;

namespace App.Criteria
{
    public class MeetingRepository : global::App.Exposure.MeetingQueryBase
    {
        readonly IDataSetLoader<MeetingDataSet> foTableAdapter;

        readonly Guid foId;

        /// <summary>
        /// ClaimKind values tested by the queries. In GetClaimGroups, a group whose parent claim
        /// has neither kind and does not have PrincipalStatus is dropped.
        /// </summary>
        private const byte DepositKind = 1;
        private const byte NotDepositKind = 2;
        /// <summary>
        /// StatusCode value under which sums use PrincipalSum instead of ClaimAmount, and the
        /// unpaid remainder goes to NotDeposit.
        /// </summary>
        private const byte PrincipalStatus = 100;

        private const string foCreditorLabel = "Конкурсный кредитор";
        private const string foEquityHolderLabel = "Участник строительства";

        DateTime? foIsNew;

        public Guid MeetingId
        {
            get
            {
                return this.foId;
            }
        }

        /// <summary>
        /// GetClaimGroups, GetNotifyMembers and GetVoteMembers all read through this cache via
        /// GetCachedData, so they can reuse one loaded data set for the same id.
        /// </summary>
        private SlidingCache<MeetingDataSet> foTableCache = new SlidingCache<MeetingDataSet>(TimeSpan.FromMinutes(1));

        /// <summary>
        /// Status codes that IsDroppedOut treats as dropped out. GetVoteMembers stops reading a
        /// claim's group rows when its status is in this set, and sets isNonAuthorized when it is
        /// not.
        /// </summary>
        private readonly byte[] foStateCode = { 41, 42, 43, 44, 50 };

        public MeetingRepository(IDataSetLoader<MeetingDataSet> _tableAdapter, Guid _id, DateTime? _isNew = null)
        {
            this.foTableAdapter = _tableAdapter;
            this.foId = _id;
            foIsNew = _isNew;
        }

        /// <summary>
        /// Picks the loader over the same connection: ReportDataLoader when useDb2001Connection is
        /// true, otherwise App.Records.DataSetLoader.
        /// </summary>
        public MeetingRepository(System.Data.IDbConnection c, bool useDb2001Connection, Guid _id, DateTime? _isNew = null)
            :this(useDb2001Connection ? (IDataSetLoader<MeetingDataSet>)new global::Addresses.ReportDataLoader(c) : new global::App.Records.DataSetLoader(c), _id, _isNew)
        {
        }

        /// <summary>
        /// Loads for foId, the id given to the constructor, with the date forwarded from the cache
        /// call.
        /// </summary>
        private MeetingDataSet LoadData(DateTime? date)
        {
            return foTableAdapter.Load(foId, date);
        }

        /// <summary>
        /// The key is id.ToString(); the date and LoadData are handed to GetOrAdd with it.
        /// </summary>
        private MeetingDataSet GetCachedData(Guid id, DateTime? date)
        {
            return foTableCache.GetOrAdd(id.ToString(), date, LoadData);
        }

        ///Создает группы кредиторов на основе данных из таблицы "заявки"
        public override IList<ClaimGroup> GetClaimGroups(Guid id, DateTime? isNew = null)
        {
            // Each owner yields at most one ClaimGroup. Groups whose first row fails eligibility,
            // that are fully repaid, or that have a principal parent with any repayment are left
            // out.
            List<ClaimGroup> dataGroupList = new List<ClaimGroup>();

            // Shares for which IsOwn() is false are grouped by OwnerId, so each owner forms one
            // candidate group.
            var claimGroups = GetCachedData(id, isNew).ClaimShares
                .Where(claimWithRelation => !claimWithRelation.IsOwn())
                .GroupBy(v => v.OwnerId)
                .ToList();

            foreach (var claimGroup in claimGroups)
            {
                decimal claimSum = default(decimal);
                decimal creditorClaimSum = default(decimal);

                MeetingDataSet.ClaimRow creditorRowFirst = null;
                var claimIds = new List<System.Guid>();   //выбор идентификаторов в заявках
                foreach (var claimRow in claimGroup)
                {
                    if (creditorRowFirst == null)
                    {
                        // The parent claim of the group's first row decides eligibility and the
                        // sum rule for the whole group. Later rows are summed without re-checking
                        // IsNotVoting or IsSecured.
                        creditorRowFirst = CreditorRelations.GetParentCreditor(claimRow);
                        //пропускаю
                        if (!(creditorRowFirst.StatusCode == PrincipalStatus || creditorRowFirst.ClaimKind == DepositKind || creditorRowFirst.ClaimKind == NotDepositKind))
                        {
                            // Any break here happens on the first row and leaves both sums at
                            // zero, so the check 0 >= 0 below drops the group.
                            break;
                        }
                        if (creditorRowFirst.ClaimKind == NotDepositKind && claimRow.IsNotVoting)
                        {
                            break;
                        }
                        if (creditorRowFirst.ClaimKind == DepositKind)
                        {
                            if (claimRow.IsNotVoting)
                            {
                                break;
                            }
                            if (claimRow.IsSecured)
                            {
                                break;
                            }
                        }
                    }
                    // Claim amounts and repayments both add up over all claims.
                    creditorClaimSum += (creditorRowFirst.StatusCode == PrincipalStatus) ? claimRow.PrincipalSum : claimRow.ClaimAmount;
                    claimSum += claimRow.RepaidSum;

                    // The registry claim of each summed row becomes part of CoCreditorIds.
                    claimIds.Add(CreditorRelations.GetRegistryOfClaim(claimRow).Id);
                }
                // Example: claim amounts 100 and 50 with repaid 30 and 0 give creditorClaimSum 150
                // and claimSum 30, so 120 is required. Total repayments of 150 or more would skip
                // this owner.
                if (claimSum >= creditorClaimSum) continue;


                if (creditorRowFirst.StatusCode == PrincipalStatus && claimSum > decimal.Zero)
                {
                    continue;
                }

                ClaimSum claimRequired = new ClaimSum();
                // These two ifs are independent, so a PrincipalStatus parent of DepositKind fills
                // both NotDeposit and Deposit with the same remainder.
                if (creditorRowFirst.StatusCode == PrincipalStatus || creditorRowFirst.ClaimKind == NotDepositKind)
                {
                    claimRequired.NotDeposit = creditorClaimSum - claimSum;
                }
                if (creditorRowFirst.ClaimKind == DepositKind)
                {
                    claimRequired.Deposit = creditorClaimSum - claimSum;
                }




                ClaimGroup dataGroup = new ClaimGroup
                {
                    Id = claimGroup.Key, 
                    CanVote = true,  
                    IsRegistred = false, 
                    RepresentativeName = StringsRes.NotSpecified, 
                    Document = StringsRes.NotSpecified,
                    ClaimSum = claimRequired,
                    CoCreditorIds = claimIds.ToArray()
                };

                dataGroupList.Add(dataGroup);
            }
            return dataGroupList;
        }

        public override IList<NotifyMember> GetNotifyMembers(Guid id, DateTime? isNew = null)
        {
            List<NotifyMember> memberList = new List<NotifyMember>();
            // OrderByDescending on a bool puts creditors with at least one DepositKind claim
            // first. Being a stable sort, it keeps the loaded order within each half.
            var creditors = GetCachedData(id, isNew).Creditors.OrderByDescending(x => CreditorRelations.GetCreditorRows(x).Any(claim => claim.ClaimKind == DepositKind));
            foreach (MeetingDataSet.CreditorRow creditorRow in creditors)
            {
                // True when at least one claim's status is outside foStateCode. A creditor with no
                // claims gets false, because All is true on an empty sequence.
                bool ownerOf = !CreditorRelations.GetCreditorRows(creditorRow).All(IsDroppedOut);
                memberList.Add(MemberMappingExtensions.CreateNotifyMember(creditorRow, StringsRes.CreditorMemberKind, ownerOf));
            }


            return memberList;
        }

        public override IList<VoteMember> GetVoteMembers(System.Guid id, DateTime? isNew = null)
        {
            List<CreditorMember> ownMemberList = new List<CreditorMember>();
            var creditors = GetCachedData(id, isNew).Creditors;
            foreach (MeetingDataSet.CreditorRow creditorRow in creditors)
            {
                var claimSum = new ClaimSum();
                List<Guid> claimGroupIds = new List<Guid>();
                decimal deposit = default(decimal);
                decimal notDeposit = default(decimal);
                bool isCanVote = false;
                bool isExecutor = false;
                bool isNonAuthorized = false;
                // isExecutor becomes true if any claim lacks PrincipalStatus, and isNonAuthorized
                // becomes true if any claim's status is outside foStateCode; both flags are per
                // creditor.
                foreach (MeetingDataSet.ClaimRow claimRow in CreditorRelations.GetCreditorRows(creditorRow))
                {
                    if (claimRow.StatusCode != PrincipalStatus) isExecutor = true;
                    if (isNonAuthorized != true && foStateCode.Contains(claimRow.StatusCode) == false) isNonAuthorized = true;
                    foreach (var claimGroupRow in CreditorRelations.GetClaimRows(claimRow))
                    {
                        // This is set before the status check, so a creditor whose claims all have
                        // dropped-out statuses still counts as able to vote but gets no ids or
                        // sums from those rows.
                        isCanVote = true;
                        if (foStateCode.Contains(claimRow.StatusCode)) break;
                        if (!claimGroupRow.IsOwn())
                        {
                            // Rows held by another owner only contribute their OwnerId; their
                            // amounts are not summed here.
                            claimGroupIds.Add(claimGroupRow.OwnerId);
                        }
                        else
                        { 
                            if (claimGroupRow.IsNotVoting)
                            {
                                claimSum.NotAllVote = true;
                            }
                            // PrincipalSum is added even for non-voting rows, unlike the
                            // ClaimAmount minus RepaidSum remainders below.
                            if (claimRow.StatusCode == PrincipalStatus)
                            {
                                notDeposit += claimGroupRow.PrincipalSum;
                            }

                            if (claimRow.ClaimKind == NotDepositKind)
                            {
                                if (claimGroupRow.IsNotVoting == false)
                                {
                                    notDeposit += claimGroupRow.ClaimAmount - claimGroupRow.RepaidSum;
                                }
                            }
                            if (claimRow.ClaimKind == DepositKind)
                            {
                                if (!claimGroupRow.IsSecured)
                                {
                                    if (claimGroupRow.IsNotVoting == false)
                                    {
                                        deposit += claimGroupRow.ClaimAmount - claimGroupRow.RepaidSum;
                                    }

                                }
                            }
                        }
                    }
                }
                if (isCanVote == true)
                {
                    // Owners collected from other parties' rows produce a separate entry with an
                    // empty ClaimSum, their ids, and false as the last argument.
                    if (claimGroupIds.Count > 0)
                    {
                        CreditorMember voteMember = MemberMappingExtensions.CreateCreditorMember(creditorRow, isExecutor ? StringsRes.CreditorMemberKind : "Доверитель", isNonAuthorized, new ClaimSum(), claimGroupIds.ToArray(), false);
                        ownMemberList.Add(voteMember);
                    }

                    // The summed entry is added when no claim status lies outside foStateCode or
                    // when a sum is positive, so one creditor can appear twice in the result.
                    if (isNonAuthorized == false || deposit > decimal.Zero || notDeposit > decimal.Zero)
                    {
                        claimSum.Deposit = deposit;
                        claimSum.NotDeposit = notDeposit;
                        CreditorMember creditorMember = MemberMappingExtensions.CreateCreditorMember(creditorRow, isExecutor ? StringsRes.CreditorMemberKind : "Доверитель", isNonAuthorized, claimSum, null, true);
                        ownMemberList.Add(creditorMember);
                    }
                }

            }
            return ownMemberList.ToList<VoteMember>();
        }

        private bool IsDroppedOut(MeetingDataSet.ClaimRow claim)
        {
            return foStateCode.Contains(claim.StatusCode);
        }
    }
}
