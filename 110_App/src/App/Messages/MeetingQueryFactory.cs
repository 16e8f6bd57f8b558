/*
 * Builds the member query service for one procedure and start date over a given connection,
 * choosing the implementation by result code.
 */
using App.Criteria;
using System;
using System.Data;

namespace App.Messages
{
    public class MeetingQueryFactory
    {
        private DateTime _StartDate;
        private Guid _manProcId;
        private IDbConnection _connection;

        public MeetingQueryFactory(IDbConnection connection, Guid manProcId, DateTime? StartDate = null)
        {
            _connection = connection;
            _manProcId = manProcId;
            // A missing start date becomes default(DateTime), so the repository always receives a
            // non-null date.
            _StartDate = StartDate.GetValueOrDefault();
        }

        public IMemberQueryService CreateQuery(ResultCode code)
        {
            switch (code)
            {
                case ResultCode.Success:
                case ResultCode.SuccessLegacy:
                    // Both success codes produce a MeetingRepository; the boolean flag is true
                    // only for SuccessLegacy.
                    return new MeetingRepository(_connection, code == ResultCode.SuccessLegacy, _manProcId, _StartDate);
                // Any other code throws.
                default:
                    throw new Exception("Неподдерживаемый вариант получения данных");
            }
        }
    }
}
