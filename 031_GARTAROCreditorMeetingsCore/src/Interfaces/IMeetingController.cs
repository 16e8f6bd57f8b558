using System;
using System.Collections.Generic;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace GARTARO.CreditorMeetings.Core.Interfaces
{
    /// <summary>
    /// Members of one meeting: whom to notify, who votes, and the claims that vote as one group.
    /// </summary>
    public interface IMeetingController
    {
        IList<ClaimGroup> GetGroupVoteMembers(Guid meetingId, DateTime? date = null);
        IList<NotifyMember> GetNotificationMembers(Guid meetingId, DateTime? date = null);
        IList<VoteMember> GetVoteMembers(Guid meetingId, DateTime? date = null);
    }
}
