/*
 * Chooses a meeting controller from a MeetingType, handing it the connection, proceeding id and
 * meeting date given to the factory. Creditors and Builders both get a CreditorMeetingController,
 * differing only in its flag, and other kinds throw.
 */
using GARTARO.CreditorMeetings.Core.Interfaces;
using System;
using System.Data;

namespace GARTARO.CreditorMeetings.Core
{
  public class MeetingFactory
  {
    private DateTime _meetingDate;
    private Guid _manProcId;
    private IDbConnection _conn;

    public MeetingFactory(IDbConnection conn, Guid manprocId, DateTime? meetingDate = default(DateTime?))
    {
      this._conn = conn;
      this._manProcId = manprocId;
      // A null date becomes DateTime.MinValue here, so controllers made by this factory always
      // receive a date value.
      this._meetingDate = meetingDate.GetValueOrDefault();
    }

    public IMeetingController CreateMeetingController(MeetingType meetingType)
    {
      switch (meetingType)
      {
        case MeetingType.Creditors:
          return new CreditorMeetingController(_conn, false, _manProcId, _meetingDate);
        case MeetingType.Builders:
          return new CreditorMeetingController(_conn, true, _manProcId, _meetingDate);
        case MeetingType.Committee:
          throw new NotImplementedException();
        case MeetingType.Worker:
          throw new NotImplementedException();
        case MeetingType.Developers:
          throw new NotImplementedException();
        default:
          // Reached only for a value cast to MeetingType that matches none of its named members.
          throw new Exception("Неизвестный тип собрания");
      }
    }
  }
}
