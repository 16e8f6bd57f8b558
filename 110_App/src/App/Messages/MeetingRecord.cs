/*
 * Holds one meeting's number, code, title, description, remarks, creation time, optional closing
 * time and its member.
 */
using System;

namespace App.Messages
{
    public class MeetingRecord
    {
        /// <summary>
        /// Member starts as an empty MemberRecord, so it is non-null unless a caller assigns null.
        /// </summary>
        public MeetingRecord()
        {
            Member = new MemberRecord();
        }

        public int Number { get; set; }

        public MemberRecord Member { get; set; }

        public string Code { get; set; }

        public DateTime CreatedAt { get; set; }

        public DateTime? ClosedAt { get; set; }

        public string Title { get; set; }

        public string Description { get; set; }

        public string Remarks { get; set; }
    }
}
