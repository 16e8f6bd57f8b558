/*
 * Plain data holder for one court message: its date, case book id, room number, court name and
 * file name.
 */
#region using

using System;

#endregion

namespace OBVEVO.DataExchange
{
    public class CourtMessageInfo
    {
        public DateTime Date { get; set; }
        public Guid CaseBookId { get; set; }
        public string RoomNumber { get; set; }
        public string CourtName { get; set; }
        public string FileName { get; set; }
    }

}
