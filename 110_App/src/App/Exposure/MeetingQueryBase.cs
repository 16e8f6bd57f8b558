using App.Messages;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;

namespace App.Exposure
{
    /// <summary>
    /// Common base for meeting data sources. Each member takes the case id and an optional start
    /// date.
    /// </summary>
    public abstract class MeetingQueryBase : IMemberQueryService
    {
        // Метод для получения список групп голосования по объекту дела о банкротстве
        public abstract IList<ClaimGroup> GetClaimGroups(Guid manProcId, DateTime? StartDate = null);

        // Метод для получения списка заинтересованных лиц по объекту дела о банкротстве
        public abstract IList<NotifyMember> GetNotifyMembers(Guid manProcId, DateTime? StartDate = null);

        // Метод для получения списка голосов голосования по объекту дела о банкротстве
        public abstract IList<VoteMember> GetVoteMembers(Guid manProcId, DateTime? StartDate = null);
    }
}
