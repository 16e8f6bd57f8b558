/*
 * Plain data holder for one court message: date, room, court name, case book id and file name.
 */
using System;

namespace OBVEVO.CaseBook
{
    public class CourtMessageInfo
    {
        public DateTime Date { get; set; }
        public string RoomNumber { get; set; }
        public string CourtName { get; set; }
        public Guid CaseBookId { get; set; }
        public string FileName { get; set; }
    }
}
