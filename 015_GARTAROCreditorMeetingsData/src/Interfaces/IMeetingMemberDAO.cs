using System;

namespace GARTARO.CreditorMeetings.Data.Interfaces
{
    /// <summary>
    /// Loads the members of a meeting of the procedure (creditors, their registry entries and claims) into a data set of type T.
    /// </summary>
    public interface IMeetingMemberDAO<T>
    {
        T GetMembers(Guid manprocId, DateTime? meetingDate = null);
    }
}
