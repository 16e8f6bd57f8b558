/*
 * Builds the member lists for a creditors' or builders' meeting from one CreditorMemberDS data
 * set. The DAO loads the set for the proceeding id and a date, and it is cached per meeting id and
 * date with a one-minute sliding expiry, so the three queries made in a row share one load.
 * GetGroupVoteMembers turns claims that carry a group id into ClaimGroup records.
 * GetNotificationMembers and GetVoteMembers walk the contacts and the registry and claim rows
 * linked to them. They use the queue and part codes to decide who may vote and which amounts count
 * as deposit or non-deposit sums.
 */
using GARTARO.CreditorMeetings.Core.Interfaces;
using GARTARO.CreditorMeetings.Data;
using GARTARO.CreditorMeetings.Data.DataSet;
using GARTARO.CreditorMeetings.Data.Interfaces;
using GARTARO.CreditorMeetings.Data.Utils;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.CreditorMeetings.Core
{
    /// <summary>
    /// The DAO picked in the constructor decides which members the cached data set holds; the claim
    /// rules below are the same for both kinds of meeting.
    /// </summary>
    public class CreditorMeetingController : MeetingControllerBase
    {
        private readonly IMeetingMemberDAO<CreditorMemberDS> _memberDAO;
        private readonly Guid _manprocId;
        public Guid ManprocId { get => _manprocId; }

        /// <summary>
        /// Each controller has its own cache instance, so two controllers never share loaded data
        /// sets, even for the same meeting.
        /// </summary>
        private MeetingCache<CreditorMemberDS> _memberCache = new MeetingCache<CreditorMemberDS>(TimeSpan.FromMinutes(1));

        /// <summary>
        /// Values of registry.part: 1 marks the deposit share of a claim and 2 the non-deposit
        /// share.
        /// </summary>
        private const Byte DEPOSIT_PART = 1;
        private const Byte NON_DEPOSIT_PART = 2;
        // очередь требований участников строительства
        private const Byte BUILDER_QUEUE = 100;

        // статус для заголовка
        private const String CREDITOR_STATUS = "Конкурсный кредитор";
        private const String BUILDER_STATUS = "Участник строительства";

        private DateTime? _meetingDate;

        // очереди, требования которых не дают права голоса
        private readonly Byte[] NON_VOTE_QUEUES = { 41, 42, 43, 44, 50 };

        public CreditorMeetingController(IMeetingMemberDAO<CreditorMemberDS> memberDAO, Guid manprocId, DateTime? meetingDate = null)
        {
            this._memberDAO = memberDAO;
            this._manprocId = manprocId;
            this._meetingDate = meetingDate;
        }

        /// <summary>
        /// The form the program and MeetingFactory use: the flag picks the members of a builder debtor's meetings.
        /// </summary>
        public CreditorMeetingController(IDbConnection conn, bool isBuilding, Guid manprocId, DateTime? meetingDate = null)
            : this(isBuilding ? new BuildingMeetingMemberDAO(conn) : new CreditorMeetingMemberDAO(conn), manprocId, meetingDate)
        {
        }

        /// <summary>
        /// Only the proceeding id and the date reach the DAO; the meeting id plays a part only in
        /// the cache key.
        /// </summary>
        private CreditorMemberDS FillMethod(DateTime? date)
        {
            return _memberDAO.GetMembers(_manprocId, date);
        }

        // O - запрашиваем DS из кэша
        private CreditorMemberDS GetFromCacheByMeetingId(Guid meetingId, DateTime? date)
        {
            // The cache key holds the meeting id and the date, so each date gets its own data set.
            return (CreditorMemberDS)this._memberCache.GetOrCreate(meetingId.ToString() + "|" + (date.HasValue ? date.Value.Ticks.ToString() : ""), date, FillMethod);
        }

        //S - выборка групповых требований
        public override IList<ClaimGroup> GetGroupVoteMembers(Guid meetingId, DateTime? date = null)
        {
            List<ClaimGroup> list = new List<ClaimGroup>();
            // Claims with no group id are left out here, and the rest are grouped by their group
            // id, one ClaimGroup candidate per group.
            foreach (var groupClaim in GetFromCacheByMeetingId(meetingId, date).CreditorClaim.Where(t => !t.Isclaim_group_idNull()).GroupBy(t => t.claim_group_id))
            {
                decimal sum_paid = 0;
                decimal claim_sum = 0;
                CreditorMemberDS.CreditorRegistryRow registry = null;
                List<Guid> cocreditorsList = new List<Guid>();
                foreach (CreditorMemberDS.CreditorClaimRow row in groupClaim)
                {
                    //реестр берем по первому требованию группы
                    if (registry == null)
                    {
                        // The registry of the first row stands for the whole group. If it fails a
                        // check, the loop ends with claim_sum and sum_paid both at 0, and the test
                        // at the end of the loop drops the group.
                        registry = CreditorMemberRelationsHelper.GetRegistry(row);
                        //проверки по очередности и признакам голосования
                        if (registry.queue != BUILDER_QUEUE && registry.part != NON_DEPOSIT_PART && registry.part != DEPOSIT_PART)
                            break;
                        if (registry.part == NON_DEPOSIT_PART && row.claim_is_note_vote)
                            break;
                        if (registry.part == DEPOSIT_PART && (row.claim_is_note_vote || row._is_non_voting_comittment))
                            break;
                    }
                    //для очереди строительства вместо claim_sum - building_sum
                    claim_sum = registry.queue == BUILDER_QUEUE ? row.building_sum : row.claim_sum;
                    //суммируем все оплаты, добавляем созаявителя требования
                    sum_paid += row._sum_paid;
                    cocreditorsList.Add(CreditorMemberRelationsHelper.GetCreditor(row).contact_id);
                }
                // A group is kept only while its payments are below its claim sum, and a
                // builder-queue group only while nothing has been paid. Example: claim 1000 and
                // paid 300 gives 700 for a part-2 group, but a builder-queue group with the same
                // numbers is dropped.
                if (!(sum_paid >= claim_sum) && (registry.queue != BUILDER_QUEUE || sum_paid <= 0))
                {
                    var retail_part = new ClaimSum();
                    // A builder-queue registry whose part is 1 meets both tests, so it sets both
                    // Deposit and NotDeposit.
                    if (registry.queue == BUILDER_QUEUE || registry.part == NON_DEPOSIT_PART)
                        retail_part.NotDeposit = claim_sum - sum_paid;
                    if (registry.part == DEPOSIT_PART)
                        retail_part.Deposit = claim_sum - sum_paid;

                    var group = new ClaimGroup()
                    {
                        Id = groupClaim.Key,
                        CanVote = true,
                        IsRegistred = false,
                        RepresentativeName = "",
                        Document = "",
                        ClaimSum = retail_part,
                        CoCreditorIds = cocreditorsList.ToArray()
                    };
                    list.Add(group);
                }
            }
            return list;
        }

        // S - выборка уведомляемых членов собрания
        public override IList<NotifyMember> GetNotificationMembers(Guid meetingId, DateTime? date = null)
        {
            List<NotifyMember> list = new List<NotifyMember>();

            // Contacts with at least one part-1 registry come first, because OrderByDescending on
            // a bool puts true before false.
            foreach (CreditorMemberDS.ContactRow row in GetFromCacheByMeetingId(meetingId, date).Contact.OrderByDescending(t => CreditorMemberRelationsHelper.GetLinkedCreditorRegistry(t).Any(r => r.part == DEPOSIT_PART)))
            {
                // The member is ticked when at least one linked registry lies outside the
                // non-voting queues; a contact with no linked registry is never ticked, since All
                // on an empty set is true.
                var isChecked = !CreditorMemberRelationsHelper.GetLinkedCreditorRegistry(row).All(t => NON_VOTE_QUEUES.Contains(t.queue));
                // Every notified member gets the creditor status, whatever queues they are in.
                list.Add(CreditorMeetingMemberMapping.ConstructNotifyMember(row, CREDITOR_STATUS, isChecked));
            }

            return list;
        }

        // S - выборка голосующих членов собрания
        public override IList<VoteMember> GetVoteMembers(Guid meetingId, DateTime? date = null)
        {
            List<CreditorMember> list = new List<CreditorMember>();
            foreach (CreditorMemberDS.ContactRow row in GetFromCacheByMeetingId(meetingId, date).Contact)
            {
                var claimSum = new ClaimSum();
                List<Guid> groupClaimIds = new List<Guid>();
                Decimal deposit = 0;
                Decimal nonDeposit = 0;
                bool hasClaim = false;
                bool hasCreditor = false;
                bool hasNonVote = false;
                // Flags and sums are gathered over every registry of the contact before any record
                // is built.
                foreach (CreditorMemberDS.CreditorRegistryRow registry in CreditorMemberRelationsHelper.GetLinkedCreditorRegistry(row))
                {
              if (registry.queue != BUILDER_QUEUE) {
                hasCreditor = true;
              }
              // если был хотя бы 1 реестр из голосующей очереди
              if (!hasNonVote && !NON_VOTE_QUEUES.Contains(registry.queue))
              {
                // Despite its name, this flag turns true when a registry in a voting queue is
                // found, and it is passed on as the member's right to vote.
                hasNonVote = true;
              }

              foreach (CreditorMemberDS.CreditorClaimRow claimRow in CreditorMemberRelationsHelper.GetLinkedClaims(registry))
              {
                // The flag is set before the non-voting check, so claims in non-voting queues
                // still count as claims and keep the contact in the list.
                hasClaim = true;
                // требования неголосующих очередей не суммируются
                if (NON_VOTE_QUEUES.Contains(registry.queue))
                  break;

                //собираем групповые требования
                if (!claimRow.Isclaim_group_idNull())
                {
                  // Grouped claims add nothing to this contact's own sums; their amounts appear in
                  // GetGroupVoteMembers.
                  groupClaimIds.Add(claimRow.claim_group_id);
                }
                else
                {
                  if (claimRow.claim_is_note_vote)
                    claimSum.NotAllVote = true;
                  //1. строительство
                  if (registry.queue == BUILDER_QUEUE)
                    nonDeposit += claimRow.building_sum;

                  //2. part=2 и требование голосующее
                  if (registry.part == NON_DEPOSIT_PART && (!claimRow.claim_is_note_vote))
                    nonDeposit += claimRow.claim_sum - claimRow._sum_paid;

                  //3. part=1, требование голосующее и не по неголосующим обязательствам
                  if ((registry.part == DEPOSIT_PART) && (!claimRow._is_non_voting_comittment) && (!claimRow.claim_is_note_vote))
                    deposit += claimRow.claim_sum - claimRow._sum_paid;
                }
              }
                }
        // если не было требований, то член собрания не добавляется
        if (!hasClaim) continue;
        //mapping
        //если есть хоть одно групповое требование, то формируем запись с ними
        if (groupClaimIds.Count > 0)
                {
                    // Group claims get their own record with an empty ClaimSum and not ticked, so
                    // one contact can appear twice: once for its groups and once for its own sums.
                    var newGroupRow = CreditorMeetingMemberMapping.ConstructCreditorMemberModel(row, hasCreditor ? CREDITOR_STATUS : BUILDER_STATUS, hasNonVote, new ClaimSum(), groupClaimIds.ToArray(), false);
                    list.Add(newGroupRow);
                }
                // The sums record is also added when no registry is in a voting queue. Example: a
                // contact with claims only in queue 50 gets zero sums and cannot vote.
                if (!hasNonVote || deposit > 0 || nonDeposit > 0)
                {
                    claimSum.Deposit = deposit;
                    claimSum.NotDeposit = nonDeposit;
                    var memb = CreditorMeetingMemberMapping.ConstructCreditorMemberModel(row, hasCreditor ? CREDITOR_STATUS : BUILDER_STATUS, hasNonVote, claimSum, null, true);
                    list.Add(memb);
                }
            }

            return list.ToList<VoteMember>();
        }
    }
}
