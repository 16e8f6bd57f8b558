/*
 * A reply carrying the letter's integer id, an OK flag and a message.
 */
using System;

namespace OBVEVO.Domain.Mail.RPSS
{
    public class SendLetterResponse
    {
        public Int32 LetterId { get; set; }
        public Boolean IsOK { get; set; }
        public string Message { get; set; }
    }
}
