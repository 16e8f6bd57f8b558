/*
 * Reads a meeting id and a date from a parameter dictionary and looks up the first matching
 * creditor meeting and its procedure. GetValue returns the members JSON for that procedure and
 * date, using the variant with claims when the procedure has a default debtor.
 */
namespace App.Import
{
	using System;
	using System.Collections.Generic;
	using System.Collections;
	using DataSync;
	using App.Appointments;
	using App.Resources;
	using AppointmentSync;
	using DataAccess;

	public class ParameterizedReport: IValueBox
	{
		private readonly System.DateTime meetingDate;
		private readonly Guid procedureId;
		private readonly DataSync.t.CreditorMeetingRow meeting;
		private readonly CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure;

		public ParameterizedReport(IDictionary<string, string> parameters)
		{
			try
			{
				var meetings = BulletinRepository.FetchByMeeting(new System.Guid(parameters[StringTable.cVk()]));

				if (meetings.A[0] != null)
				{
					meeting = meetings.A[0];
				}

				if (meeting != null)
				{
					procedureId = meeting.a;
					procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];
				}

				// An unparsable date falls back to the meeting's B value when a meeting was found
				// and its n() is false, otherwise to the current time.
				if (!System.DateTime.TryParse(parameters[StringTable.dhr()], out meetingDate))
				{
					if ((meeting != null) && (! meeting.n()))
						meetingDate = meeting.B;
					else
						meetingDate = DateTime.Now;
				}

			}
			catch(Exception ex)
			{
				// Any failure, such as a missing key or a malformed GUID, is rethrown with the
				// original kept as inner exception.
				throw new Exception(StringTable.dhS(), ex);
			}
		}

		public object GetValue()
		{
			return new Wrapper<string>(BuildMembersJson(procedureId, meetingDate));
		}

		private string BuildMembersJson(System.Guid procedureId, System.DateTime date)
		{
			if (DebtorRepository.HasDefaultDebtor(procedure.B, null))
				return MeetingDataExport.GetNotifyMembersWithClaimsJson(procedureId, date);
			else
				return MeetingDataExport.GetNotifyMembersJson(procedureId, date);
		}
	}
}
