/*
 * Abstract base for meeting controllers: it binds the three IMeetingController queries for group,
 * notified and voting members to abstract methods that subclasses supply.
 */
using GARTARO.CreditorMeetings.Core.Interfaces;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;

namespace GARTARO.CreditorMeetings.Core
{
  public abstract class MeetingControllerBase : IMeetingController
  {
    public abstract IList<ClaimGroup> GetGroupVoteMembers(Guid meetingId, DateTime? date = default(DateTime?));
    public abstract IList<NotifyMember> GetNotificationMembers(Guid meetingId, DateTime? date = default(DateTime?));
    public abstract IList<VoteMember> GetVoteMembers(Guid meetingId, DateTime? date = default(DateTime?));
  }
}
